Option Strict Off
Option Explicit On

Partial Public Class FibuDataset
    Inherits Global.System.Data.DataSet
    
    Partial Public Class JournalTabDataTable
        Inherits Global.System.Data.TypedTableBase(Of JournalTabRow)
        
        Private columnFiko As Global.System.Data.DataColumn
        
        Private columnBeleg As Global.System.Data.DataColumn
        
        Private columnDatum As Global.System.Data.DataColumn
        
        Private columnAktennummer As Global.System.Data.DataColumn
        
        Private columnBuchtext As Global.System.Data.DataColumn
        
        Private columnAusgabebrutto As Global.System.Data.DataColumn
        
        Private columnEinnahmeBrutto As Global.System.Data.DataColumn
        
        Private columnAusgabenetto As Global.System.Data.DataColumn
        
        Private columnEinnahmenetto As Global.System.Data.DataColumn
        
        Private columnSako As Global.System.Data.DataColumn
        
        Private columnSB As Global.System.Data.DataColumn
        
        Private columnMwStSatz As Global.System.Data.DataColumn
        
        Private columnMwStBetrag As Global.System.Data.DataColumn
        
        Private columnDiktatzeichen As Global.System.Data.DataColumn
        
        Private columnbSoziengebucht As Global.System.Data.DataColumn
        
        Private columnAuszugbetrag As Global.System.Data.DataColumn
        
        Private columnsMwStKennzeichen As Global.System.Data.DataColumn
        
        Private columnHabenSoll As Global.System.Data.DataColumn
        
        Private columnsKostenstelle As Global.System.Data.DataColumn
        
        Private columnBetragbrutto As Global.System.Data.DataColumn
        
        Private columnBetragnetto As Global.System.Data.DataColumn
        
        Private columnAktKurzBez As Global.System.Data.DataColumn
        
        Private columnsBetreffMandant As Global.System.Data.DataColumn
        
        Private columnsBetreffGegner As Global.System.Data.DataColumn
        
        Private columnsBetreffRSV As Global.System.Data.DataColumn
        
        Private columnSortAkte As Global.System.Data.DataColumn
        
        Private columnAuszugnummer As Global.System.Data.DataColumn
        
        Private columnBlattnummer As Global.System.Data.DataColumn
        
        Private columnsortAsc As Global.System.Data.DataColumn
        
        Private columnsortDesc As Global.System.Data.DataColumn
        
        Private columnID As Global.System.Data.DataColumn
        
        Private columndmwstsatz As Global.System.Data.DataColumn
        
        Private columnBuchungstext_sicher As Global.System.Data.DataColumn
        
        Private columnsSozien As Global.System.Data.DataColumn
        
        Private columnsJahrgang As Global.System.Data.DataColumn
        
        Private columnPoolpath As Global.System.Data.DataColumn
        
        Private columnAktenkennzeichen As Global.System.Data.DataColumn
        
        Private columnZM As Global.System.Data.DataColumn
        
        Private columnAktenkontoGuid As Global.System.Data.DataColumn
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Event JournalTabRowDeleted As JournalTabRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Overloads Sub AddJournalTabRow(ByVal row As JournalTabRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Overloads Function AddJournalTabRow( _
                    ByVal Fiko As String,  _
                    ByVal Beleg As String,  _
                    ByVal Datum As Date,  _
                    ByVal Aktennummer As String,  _
                    ByVal Buchtext As String,  _
                    ByVal Ausgabebrutto As Decimal,  _
                    ByVal EinnahmeBrutto As Decimal,  _
                    ByVal Ausgabenetto As Decimal,  _
                    ByVal Einnahmenetto As Decimal,  _
                    ByVal Sako As String,  _
                    ByVal SB As String,  _
                    ByVal MwStSatz As String,  _
                    ByVal MwStBetrag As Decimal,  _
                    ByVal Diktatzeichen As String,  _
                    ByVal bSoziengebucht As Boolean,  _
                    ByVal Auszugbetrag As String,  _
                    ByVal sMwStKennzeichen As String,  _
                    ByVal HabenSoll As String,  _
                    ByVal sKostenstelle As String,  _
                    ByVal Betragbrutto As Decimal,  _
                    ByVal Betragnetto As Decimal,  _
                    ByVal AktKurzBez As String,  _
                    ByVal sBetreffMandant As String,  _
                    ByVal sBetreffGegner As String,  _
                    ByVal sBetreffRSV As String,  _
                    ByVal SortAkte As Double,  _
                    ByVal Auszugnummer As Integer,  _
                    ByVal Blattnummer As Integer,  _
                    ByVal sortAsc As String,  _
                    ByVal sortDesc As String,  _
                    ByVal ID As Integer,  _
                    ByVal dmwstsatz As Decimal,  _
                    ByVal Buchungstext_sicher As String,  _
                    ByVal sSozien As String,  _
                    ByVal sJahrgang As String,  _
                    ByVal Poolpath As String,  _
                    ByVal Aktenkennzeichen As String,  _
                    ByVal ZM As String,  _
                    ByVal AktenkontoGuid As String) As JournalTabRow
            Dim rowJournalTabRow As JournalTabRow = CType(Me.NewRow,JournalTabRow)
            Dim columnValuesArray() As Object = New Object() {Fiko, Beleg, Datum, Aktennummer, Buchtext, Ausgabebrutto, EinnahmeBrutto, Ausgabenetto, Einnahmenetto, Sako, SB, MwStSatz, MwStBetrag, Diktatzeichen, bSoziengebucht, Auszugbetrag, sMwStKennzeichen, HabenSoll, sKostenstelle, Betragbrutto, Betragnetto, AktKurzBez, sBetreffMandant, sBetreffGegner, sBetreffRSV, SortAkte, Auszugnummer, Blattnummer, sortAsc, sortDesc, ID, dmwstsatz, Buchungstext_sicher, sSozien, sJahrgang, Poolpath, Aktenkennzeichen, ZM, AktenkontoGuid}
            rowJournalTabRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowJournalTabRow)
            Return rowJournalTabRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As JournalTabDataTable = CType(MyBase.Clone,JournalTabDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New JournalTabDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnFiko = MyBase.Columns("Fiko")
            Me.columnBeleg = MyBase.Columns("Beleg")
            Me.columnDatum = MyBase.Columns("Datum")
            Me.columnAktennummer = MyBase.Columns("Aktennummer")
            Me.columnBuchtext = MyBase.Columns("Buchtext")
            Me.columnAusgabebrutto = MyBase.Columns("Ausgabebrutto")
            Me.columnEinnahmeBrutto = MyBase.Columns("EinnahmeBrutto")
            Me.columnAusgabenetto = MyBase.Columns("Ausgabenetto")
            Me.columnEinnahmenetto = MyBase.Columns("Einnahmenetto")
            Me.columnSako = MyBase.Columns("Sako")
            Me.columnSB = MyBase.Columns("SB")
            Me.columnMwStSatz = MyBase.Columns("MwStSatz")
            Me.columnMwStBetrag = MyBase.Columns("MwStBetrag")
            Me.columnDiktatzeichen = MyBase.Columns("Diktatzeichen")
            Me.columnbSoziengebucht = MyBase.Columns("bSoziengebucht")
            Me.columnAuszugbetrag = MyBase.Columns("Auszugbetrag")
            Me.columnsMwStKennzeichen = MyBase.Columns("sMwStKennzeichen")
            Me.columnHabenSoll = MyBase.Columns("HabenSoll")
            Me.columnsKostenstelle = MyBase.Columns("sKostenstelle")
            Me.columnBetragbrutto = MyBase.Columns("Betragbrutto")
            Me.columnBetragnetto = MyBase.Columns("Betragnetto")
            Me.columnAktKurzBez = MyBase.Columns("AktKurzBez")
            Me.columnsBetreffMandant = MyBase.Columns("sBetreffMandant")
            Me.columnsBetreffGegner = MyBase.Columns("sBetreffGegner")
            Me.columnsBetreffRSV = MyBase.Columns("sBetreffRSV")
            Me.columnSortAkte = MyBase.Columns("SortAkte")
            Me.columnAuszugnummer = MyBase.Columns("Auszugnummer")
            Me.columnBlattnummer = MyBase.Columns("Blattnummer")
            Me.columnsortAsc = MyBase.Columns("sortAsc")
            Me.columnsortDesc = MyBase.Columns("sortDesc")
            Me.columnID = MyBase.Columns("ID")
            Me.columndmwstsatz = MyBase.Columns("dmwstsatz")
            Me.columnBuchungstext_sicher = MyBase.Columns("Buchungstext_sicher")
            Me.columnsSozien = MyBase.Columns("sSozien")
            Me.columnsJahrgang = MyBase.Columns("sJahrgang")
            Me.columnPoolpath = MyBase.Columns("Poolpath")
            Me.columnAktenkennzeichen = MyBase.Columns("Aktenkennzeichen")
            Me.columnZM = MyBase.Columns("ZM")
            Me.columnAktenkontoGuid = MyBase.Columns("AktenkontoGuid")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Private Sub InitClass()
            Me.columnFiko = New Global.System.Data.DataColumn("Fiko", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFiko)
            Me.columnBeleg = New Global.System.Data.DataColumn("Beleg", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBeleg)
            Me.columnDatum = New Global.System.Data.DataColumn("Datum", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDatum)
            Me.columnAktennummer = New Global.System.Data.DataColumn("Aktennummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAktennummer)
            Me.columnBuchtext = New Global.System.Data.DataColumn("Buchtext", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBuchtext)
            Me.columnAusgabebrutto = New Global.System.Data.DataColumn("Ausgabebrutto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAusgabebrutto)
            Me.columnEinnahmeBrutto = New Global.System.Data.DataColumn("EinnahmeBrutto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEinnahmeBrutto)
            Me.columnAusgabenetto = New Global.System.Data.DataColumn("Ausgabenetto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAusgabenetto)
            Me.columnEinnahmenetto = New Global.System.Data.DataColumn("Einnahmenetto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEinnahmenetto)
            Me.columnSako = New Global.System.Data.DataColumn("Sako", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSako)
            Me.columnSB = New Global.System.Data.DataColumn("SB", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSB)
            Me.columnMwStSatz = New Global.System.Data.DataColumn("MwStSatz", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMwStSatz)
            Me.columnMwStBetrag = New Global.System.Data.DataColumn("MwStBetrag", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMwStBetrag)
            Me.columnDiktatzeichen = New Global.System.Data.DataColumn("Diktatzeichen", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDiktatzeichen)
            Me.columnbSoziengebucht = New Global.System.Data.DataColumn("bSoziengebucht", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnbSoziengebucht)
            Me.columnAuszugbetrag = New Global.System.Data.DataColumn("Auszugbetrag", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAuszugbetrag)
            Me.columnsMwStKennzeichen = New Global.System.Data.DataColumn("sMwStKennzeichen", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsMwStKennzeichen)
            Me.columnHabenSoll = New Global.System.Data.DataColumn("HabenSoll", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHabenSoll)
            Me.columnsKostenstelle = New Global.System.Data.DataColumn("sKostenstelle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsKostenstelle)
            Me.columnBetragbrutto = New Global.System.Data.DataColumn("Betragbrutto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBetragbrutto)
            Me.columnBetragnetto = New Global.System.Data.DataColumn("Betragnetto", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBetragnetto)
            Me.columnAktKurzBez = New Global.System.Data.DataColumn("AktKurzBez", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAktKurzBez)
            Me.columnsBetreffMandant = New Global.System.Data.DataColumn("sBetreffMandant", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsBetreffMandant)
            Me.columnsBetreffGegner = New Global.System.Data.DataColumn("sBetreffGegner", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsBetreffGegner)
            Me.columnsBetreffRSV = New Global.System.Data.DataColumn("sBetreffRSV", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsBetreffRSV)
            Me.columnSortAkte = New Global.System.Data.DataColumn("SortAkte", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSortAkte)
            Me.columnAuszugnummer = New Global.System.Data.DataColumn("Auszugnummer", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAuszugnummer)
            Me.columnBlattnummer = New Global.System.Data.DataColumn("Blattnummer", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBlattnummer)
            Me.columnsortAsc = New Global.System.Data.DataColumn("sortAsc", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsortAsc)
            Me.columnsortDesc = New Global.System.Data.DataColumn("sortDesc", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsortDesc)
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columndmwstsatz = New Global.System.Data.DataColumn("dmwstsatz", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columndmwstsatz)
            Me.columnBuchungstext_sicher = New Global.System.Data.DataColumn("Buchungstext_sicher", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBuchungstext_sicher)
            Me.columnsSozien = New Global.System.Data.DataColumn("sSozien", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsSozien)
            Me.columnsJahrgang = New Global.System.Data.DataColumn("sJahrgang", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsJahrgang)
            Me.columnPoolpath = New Global.System.Data.DataColumn("Poolpath", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPoolpath)
            Me.columnAktenkennzeichen = New Global.System.Data.DataColumn("Aktenkennzeichen", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAktenkennzeichen)
            Me.columnZM = New Global.System.Data.DataColumn("ZM", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnZM)
            Me.columnAktenkontoGuid = New Global.System.Data.DataColumn("AktenkontoGuid", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAktenkontoGuid)
            Me.columnSortAkte.DefaultValue = CType(0,Double)
            Me.columnID.AutoIncrementSeed = 1
            Me.columnBuchungstext_sicher.DefaultValue = "''"
            Me.columnsSozien.DefaultValue = ""
            Me.columnAktenkennzeichen.DefaultValue = ""
            Me.columnZM.DefaultValue = "''"
            Me.columnAktenkontoGuid.DefaultValue = "''"
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Function NewJournalTabRow() As JournalTabRow
            Return CType(Me.NewRow,JournalTabRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New JournalTabRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(JournalTabRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.JournalTabRowChangedEvent) Is Nothing) Then
                RaiseEvent JournalTabRowChanged(Me, New JournalTabRowChangeEvent(CType(e.Row,JournalTabRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.JournalTabRowChangingEvent) Is Nothing) Then
                RaiseEvent JournalTabRowChanging(Me, New JournalTabRowChangeEvent(CType(e.Row,JournalTabRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.JournalTabRowDeletedEvent) Is Nothing) Then
                RaiseEvent JournalTabRowDeleted(Me, New JournalTabRowChangeEvent(CType(e.Row,JournalTabRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.JournalTabRowDeletingEvent) Is Nothing) Then
                RaiseEvent JournalTabRowDeleting(Me, New JournalTabRowChangeEvent(CType(e.Row,JournalTabRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Sub RemoveJournalTabRow(ByVal row As JournalTabRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As FibuDataset = New FibuDataset()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "JournalTabDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class SozienTabDataTable
        Inherits Global.System.Data.TypedTableBase(Of SozienTabRow)
        
        Private columnzuIDJourTab As Global.System.Data.DataColumn
        
        Private columnSB As Global.System.Data.DataColumn
        
        Private columncAnteil As Global.System.Data.DataColumn
        
        Private columncBetrag As Global.System.Data.DataColumn
        
        Private columniLfdNr As Global.System.Data.DataColumn
        
        Private columnsAktennummer As Global.System.Data.DataColumn
        
        Private columncMwSt As Global.System.Data.DataColumn
        
        Private columnSortSpalte As Global.System.Data.DataColumn
        
        Private columnEinnahme As Global.System.Data.DataColumn
        
        Private columnDatum As Global.System.Data.DataColumn
        
        Private columnbMitBerechnen As Global.System.Data.DataColumn
        
        Private columnPoolPath As Global.System.Data.DataColumn
        
        Private columniSachkonto As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "SozienTab"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property zuIDJourTabColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnzuIDJourTab
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property SBColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSB
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property cAnteilColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncAnteil
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property cBetragColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncBetrag
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property iLfdNrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columniLfdNr
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property sAktennummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnsAktennummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property cMwStColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columncMwSt
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property SortSpalteColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSortSpalte
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property EinnahmeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEinnahme
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property DatumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDatum
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property bMitBerechnenColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnbMitBerechnen
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property PoolPathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPoolPath
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public ReadOnly Property iSachkontoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columniSachkonto
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0"),  _
         Global.System.ComponentModel.Browsable(False)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As SozienTabRow
            Get
                Return CType(Me.Rows(index),SozienTabRow)
            End Get
        End Property
        
    End Class
    
End Class
