''' <summary>
''' The data set of the full-text search (Volltextsuche): hit lists of addresses, case files and both together.
''' Typed tables with string columns, in the column order the grids show.
''' </summary>
<Serializable()> Partial Public Class STMdataset
    Inherits DataSet

    ''' <summary>
    ''' Tables are added in this order, so Tables(0) is AdressenTab, Tables(1) Aktentab and
    ''' Tables(2) VolltextTab; the set's name STMdataset is also its root element when written as
    ''' XML.
    ''' </summary>
    Public Sub New()
        MyBase.New("STMdataset")
        Tables.Add(New AdressenTabDataTable())
        Tables.Add(New AktentabDataTable())
        Tables.Add(New VolltextTabDataTable())
    End Sub

    ''' <summary>
    ''' Thirteen string columns whose order is fixed here: Telefon2 lies between Telefon and
    ''' Mobilnummer and K, K1, K2 come last, whatever order the row properties are declared in.
    ''' </summary>
    Public Class AdressenTabDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("AdressenTab")
            Columns.Add("Adressnr", GetType(String))
            Columns.Add("Nachname", GetType(String))
            Columns.Add("Vorname", GetType(String))
            Columns.Add("Straße", GetType(String))
            Columns.Add("PLZ", GetType(String))
            Columns.Add("Ort", GetType(String))
            Columns.Add("Telefon", GetType(String))
            Columns.Add("Telefon2", GetType(String))
            Columns.Add("Mobilnummer", GetType(String))
            Columns.Add("Adresszusatz", GetType(String))
            Columns.Add("K", GetType(String))
            Columns.Add("K1", GetType(String))
            Columns.Add("K2", GetType(String))
        End Sub

        ''' <summary>
        ''' The DirectCast succeeds because every row of this table is created through
        ''' NewRowFromBuilder; an index outside 0..Count-1 throws IndexOutOfRangeException from
        ''' Rows.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As AdressenTabRow
            Get
                Return DirectCast(Rows(index), AdressenTabRow)
            End Get
        End Property

        ''' <summary>
        ''' Counts every entry in Rows, which includes rows marked deleted until AcceptChanges
        ''' removes them.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The new row is detached until AddAdressenTabRow, and all its columns are DBNull, so
        ''' every getter returns an empty string.
        ''' </summary>
        Public Function NewAdressenTabRow() As AdressenTabRow
            Return DirectCast(NewRow(), AdressenTabRow)
        End Function

        ''' <summary>
        ''' Adding a row that already belongs to this or another table throws ArgumentException.
        ''' </summary>
        Public Sub AddAdressenTabRow(row As AdressenTabRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Rows.Remove takes the row out at once instead of marking it deleted, so GetChanges no
        ''' longer sees it.
        ''' </summary>
        Public Sub RemoveAdressenTabRow(row As AdressenTabRow)
            Rows.Remove(row)
        End Sub

        ''' <summary>
        ''' Makes NewRow create an AdressenTabRow; without this override NewRow would return a plain
        ''' DataRow and the DirectCasts in Item and NewAdressenTabRow would throw.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New AdressenTabRow(builder)
        End Function

        ''' <summary>
        ''' Reports the row class to the DataTable base so its typed handling of rows matches
        ''' NewRowFromBuilder.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(AdressenTabRow)
        End Function
    End Class

    ''' <summary>
    ''' The Friend constructor takes a DataRowBuilder, so code outside this assembly obtains rows
    ''' only through NewAdressenTabRow.
    ''' </summary>
    Public Class AdressenTabRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Adressnr As String
            Get
                ' A DBNull column reads as String.Empty, so the getter cannot tell an unset value
                ' from an empty one; every getter of the three row classes works this way.
                Return If(IsNull("Adressnr"), String.Empty, CStr(Me("Adressnr")))
            End Get
            Set(value As String)
                ' Because the column is typed String, the getter's CStr receives a String whenever
                ' the value is not DBNull.
                Me("Adressnr") = value
            End Set
        End Property

        Public Property Nachname As String
            Get
                Return If(IsNull("Nachname"), String.Empty, CStr(Me("Nachname")))
            End Get
            Set(value As String)
                Me("Nachname") = value
            End Set
        End Property

        Public Property Vorname As String
            Get
                Return If(IsNull("Vorname"), String.Empty, CStr(Me("Vorname")))
            End Get
            Set(value As String)
                Me("Vorname") = value
            End Set
        End Property

        Public Property Straße As String
            Get
                Return If(IsNull("Straße"), String.Empty, CStr(Me("Straße")))
            End Get
            Set(value As String)
                Me("Straße") = value
            End Set
        End Property

        Public Property PLZ As String
            Get
                Return If(IsNull("PLZ"), String.Empty, CStr(Me("PLZ")))
            End Get
            Set(value As String)
                Me("PLZ") = value
            End Set
        End Property

        Public Property Ort As String
            Get
                Return If(IsNull("Ort"), String.Empty, CStr(Me("Ort")))
            End Get
            Set(value As String)
                Me("Ort") = value
            End Set
        End Property

        Public Property Telefon As String
            Get
                Return If(IsNull("Telefon"), String.Empty, CStr(Me("Telefon")))
            End Get
            Set(value As String)
                Me("Telefon") = value
            End Set
        End Property

        Public Property Mobilnummer As String
            Get
                Return If(IsNull("Mobilnummer"), String.Empty, CStr(Me("Mobilnummer")))
            End Get
            Set(value As String)
                Me("Mobilnummer") = value
            End Set
        End Property

        Public Property Adresszusatz As String
            Get
                Return If(IsNull("Adresszusatz"), String.Empty, CStr(Me("Adresszusatz")))
            End Get
            Set(value As String)
                Me("Adresszusatz") = value
            End Set
        End Property

        Public Property K As String
            Get
                Return If(IsNull("K"), String.Empty, CStr(Me("K")))
            End Get
            Set(value As String)
                Me("K") = value
            End Set
        End Property
        ''' <summary>
        ''' Declared after K although its column follows Telefon; column order comes from the
        ''' table's constructor, not from these declarations.
        ''' </summary>
        Public Property Telefon2 As String
            Get
                Return If(IsNull("Telefon2"), String.Empty, CStr(Me("Telefon2")))
            End Get
            Set(value As String)
                Me("Telefon2") = value
            End Set
        End Property
        Public Property K1 As String
            Get
                Return If(IsNull("K1"), String.Empty, CStr(Me("K1")))
            End Get
            Set(value As String)
                Me("K1") = value
            End Set
        End Property
        Public Property K2 As String
            Get
                Return If(IsNull("K2"), String.Empty, CStr(Me("K2")))
            End Get
            Set(value As String)
                Me("K2") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Nine string columns in constructor order; the row class reaches Akten-SB through _Akten_SB,
    ''' because a hyphen cannot stand in a property name.
    ''' </summary>
    Public Class AktentabDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Aktentab")
            Columns.Add("Fundstelle", GetType(String))
            Columns.Add("Aktennummer", GetType(String))
            Columns.Add("Aktenkurzbezeichnung", GetType(String))
            Columns.Add("Aktenbezeichnung", GetType(String))
            Columns.Add("Akten-SB", GetType(String))
            Columns.Add("Referat", GetType(String))
            Columns.Add("Ablagenummer", GetType(String))
            Columns.Add("Aktenstandort", GetType(String))
            Columns.Add("Sortaktennummer", GetType(String))
        End Sub

        ''' <summary>
        ''' The cast relies on NewRowFromBuilder creating AktentabRow, as in AdressenTabDataTable.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As AktentabRow
            Get
                Return DirectCast(Rows(index), AktentabRow)
            End Get
        End Property

        ''' <summary>
        ''' Rows marked deleted are counted until AcceptChanges removes them.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The row is detached with all columns DBNull until set; it joins the table only through
        ''' AddAktentabRow.
        ''' </summary>
        Public Function NewAktentabRow() As AktentabRow
            Return DirectCast(NewRow(), AktentabRow)
        End Function

        Public Sub AddAktentabRow(row As AktentabRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Drops the row at once, like RemoveAdressenTabRow, leaving nothing for GetChanges.
        ''' </summary>
        Public Sub RemoveAktentabRow(row As AktentabRow)
            Rows.Remove(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New AktentabRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(AktentabRow)
        End Function
    End Class

    Public Class AktentabRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Fundstelle As String
            Get
                Return If(IsNull("Fundstelle"), String.Empty, CStr(Me("Fundstelle")))
            End Get
            Set(value As String)
                Me("Fundstelle") = value
            End Set
        End Property

        Public Property Aktennummer As String
            Get
                Return If(IsNull("Aktennummer"), String.Empty, CStr(Me("Aktennummer")))
            End Get
            Set(value As String)
                Me("Aktennummer") = value
            End Set
        End Property

        Public Property Aktenkurzbezeichnung As String
            Get
                Return If(IsNull("Aktenkurzbezeichnung"), String.Empty, CStr(Me("Aktenkurzbezeichnung")))
            End Get
            Set(value As String)
                Me("Aktenkurzbezeichnung") = value
            End Set
        End Property

        Public Property Aktenbezeichnung As String
            Get
                Return If(IsNull("Aktenbezeichnung"), String.Empty, CStr(Me("Aktenbezeichnung")))
            End Get
            Set(value As String)
                Me("Aktenbezeichnung") = value
            End Set
        End Property

        ''' <summary>
        ''' Getter and setter address the column by its text "Akten-SB", so renaming the column
        ''' means changing both strings.
        ''' </summary>
        Public Property _Akten_SB As String
            Get
                Return If(IsNull("Akten-SB"), String.Empty, CStr(Me("Akten-SB")))
            End Get
            Set(value As String)
                Me("Akten-SB") = value
            End Set
        End Property

        Public Property Referat As String
            Get
                Return If(IsNull("Referat"), String.Empty, CStr(Me("Referat")))
            End Get
            Set(value As String)
                Me("Referat") = value
            End Set
        End Property

        Public Property Ablagenummer As String
            Get
                Return If(IsNull("Ablagenummer"), String.Empty, CStr(Me("Ablagenummer")))
            End Get
            Set(value As String)
                Me("Ablagenummer") = value
            End Set
        End Property

        Public Property Aktenstandort As String
            Get
                Return If(IsNull("Aktenstandort"), String.Empty, CStr(Me("Aktenstandort")))
            End Get
            Set(value As String)
                Me("Aktenstandort") = value
            End Set
        End Property

        ''' <summary>
        ''' The column holds text, so sorting on it compares strings: "10" sorts before "9".
        ''' </summary>
        Public Property Sortaktennummer As String
            Get
                Return If(IsNull("Sortaktennummer"), String.Empty, CStr(Me("Sortaktennummer")))
            End Get
            Set(value As String)
                Me("Sortaktennummer") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Three string columns for hits of both kinds: Akten-/Adressnummer holds either a case file
    ''' number or an address number, and Kurzbezeichnung/Name the matching short name or name.
    ''' </summary>
    Public Class VolltextTabDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("VolltextTab")
            Columns.Add("Fundstelle", GetType(String))
            Columns.Add("Akten-/Adressnummer", GetType(String))
            Columns.Add("Kurzbezeichnung/Name", GetType(String))
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As VolltextTabRow
            Get
                Return DirectCast(Rows(index), VolltextTabRow)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public Function NewVolltextTabRow() As VolltextTabRow
            Return DirectCast(NewRow(), VolltextTabRow)
        End Function

        Public Sub AddVolltextTabRow(row As VolltextTabRow)
            Rows.Add(row)
        End Sub

        Public Sub RemoveVolltextTabRow(row As VolltextTabRow)
            Rows.Remove(row)
        End Sub

        ''' <summary>
        ''' Without this override NewRow would return a plain DataRow and the casts in Item and
        ''' NewVolltextTabRow would throw.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New VolltextTabRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(VolltextTabRow)
        End Function
    End Class

    Public Class VolltextTabRow
        Inherits DataRow

        ''' <summary>
        ''' Built only through VolltextTabDataTable.NewRowFromBuilder; obtain rows with
        ''' NewVolltextTabRow.
        ''' </summary>
        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Fundstelle As String
            Get
                Return If(IsNull("Fundstelle"), String.Empty, CStr(Me("Fundstelle")))
            End Get
            Set(value As String)
                Me("Fundstelle") = value
            End Set
        End Property

        ''' <summary>
        ''' The hyphen and the slash of "Akten-/Adressnummer" cannot stand in a property name, so
        ''' the property spells them as underscores while the column keeps both signs.
        ''' </summary>
        Public Property _Akten__Adressnummer As String
            Get
                Return If(IsNull("Akten-/Adressnummer"), String.Empty, CStr(Me("Akten-/Adressnummer")))
            End Get
            Set(value As String)
                Me("Akten-/Adressnummer") = value
            End Set
        End Property

        ''' <summary>
        ''' The slash of "Kurzbezeichnung/Name" becomes an underscore in the property name only.
        ''' </summary>
        Public Property _Kurzbezeichnung_Name As String
            Get
                Return If(IsNull("Kurzbezeichnung/Name"), String.Empty, CStr(Me("Kurzbezeichnung/Name")))
            End Get
            Set(value As String)
                Me("Kurzbezeichnung/Name") = value
            End Set
        End Property
    End Class

End Class
