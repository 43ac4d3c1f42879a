''' <summary>
''' Builds and queries the ordered set of column descriptors that a list view shows, each one tagged
''' with a column-type value, a display name and flags. InitViewColumns empties the collection and
''' then refills it for the requested view through NewColumn, which gives each column its position
''' at the moment it is added. Each view that gets filled then jumps to one shared return of the
''' underlying list. TypeExist and getMappingName both rely on getTypeColumn, which scans the
''' columns in insertion order. The descriptor class below is a plain property bag whose defaults
''' stand for an unknown, unnamed, unplaced, non-link and non-fixed column.
''' </summary>
Public Class clsListenColumns : Inherits CollectionBase

    Public Overloads Overrides Function ToString() As String

        ' The result is built from the runtime type name and the current count, for example
        ' "clsListenColumns(Me.List.Count = 3)", so a derived class reports its own name.
        Return Me.GetType.Name & "(Me.List.Count = " & Me.List.Count.ToString & ")"

    End Function

    ''' <summary>
    ''' Values 1 to 23 cover address fields and 94 to 99 cover bank and contact entries.
    ''' ctBankVerbdgIBAN equals ctBankName (95) and ctBankVerbdgBank equals ctBankKonto (97), so a
    ''' comparison against eColType cannot tell either pair apart.
    ''' </summary>
    Public Enum eColTypes
        ctUnknown = 0
        ctAdrNr = 1
        ctAdrAktVerkuepfung = 2
        ctAdrKzn1 = 3
        ctAdrKzn2 = 4
        ctAdrName = 5
        ctAdrVorname = 6
        ctAdrNameVorname = 7
        ctAdrGeburtstag = 8
        ctAdrStrasse = 9
        ctAdrOrt = 10
        ctAdrPLZ = 11
        ctAdrTelefon = 12
        ctAdrTelefon2 = 13
        ctAdrFax = 14
        ctAdrMobil = 15
        ctAdrEMail = 16
        ctAdrHomepage = 17
        ctAdrZusatz = 18
        ctAdrVertreter = 19
        ctAdrBankverbdg = 20
        ctAdrAnsprecher = 21
        ctIndex = 22
        ctGUID = 23
        ctBankVerbdgID = 94
        ctBankName = 95
        ctBankBLZ = 96
        ctBankKonto = 97
        ctBankStandard = 98
        ctAnsprecherID = 99
        ctBankVerbdgIBAN = ctBankName
        ctBankVerbdgBank = ctBankKonto
    End Enum


    ''' <summary>
    ''' The list is rebuilt from scratch on every call, and the method returns the collection's own
    ''' inner list rather than a copy. Columns the caller adds to it later therefore land in this
    ''' collection.
    ''' </summary>
    Friend Function InitViewColumns(ByVal eView As clsListenView.eViewTypes) As IList

        ' Clearing first is what makes NewColumn's order indexes start at 0 for each view.
        Me.List.Clear()

        Select Case eView

            Case clsListenView.eViewTypes.AlleAdressdaten
                ' This view receives a single column, with order index 0.
                With Me.NewColumn(eColTypes.ctAdrVertreter)
                    .sMappingName = "Vertreter"
                End With

                ' Every view that adds columns ends by jumping to the shared return label placed
                ' under the Benutzerdefiniert case.
                GoTo giveganzeliste

            Case clsListenView.eViewTypes.AdressListe

                ' Eighteen columns follow, with indexes running from Adressnr. at 0 to
                ' Ansprechpartner at 17. In this view three columns are links (Adressnr.,
                ' Verknüpfungen and Konto), and only Adressnr. is fixed.
                With Me.NewColumn(eColTypes.ctAdrNr)
                    .sMappingName = "Adressnr."
                    .bIsLink = True
                    .bIsFix = True
                End With
                With Me.NewColumn(eColTypes.ctAdrAktVerkuepfung)
                    .sMappingName = "Verknüpfungen"
                    .bIsLink = True
                End With
                With Me.NewColumn(eColTypes.ctAdrKzn1)
                    .sMappingName = "K 1"
                End With
                With Me.NewColumn(eColTypes.ctAdrKzn2)
                    .sMappingName = "K 2"
                End With
                With Me.NewColumn(eColTypes.ctAdrName)
                    .sMappingName = "Name"
                End With
                With Me.NewColumn(eColTypes.ctAdrVorname)
                    .sMappingName = "Vorname"
                End With
                With Me.NewColumn(eColTypes.ctAdrStrasse)
                    .sMappingName = "Straße"
                End With
                With Me.NewColumn(eColTypes.ctAdrPLZ)
                    .sMappingName = "PLZ"
                End With
                With Me.NewColumn(eColTypes.ctAdrOrt)
                    .sMappingName = "Ort"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon)
                    .sMappingName = "Telefon1"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon2)
                    .sMappingName = "Telefon2"
                End With
                With Me.NewColumn(eColTypes.ctAdrFax)
                    .sMappingName = "Telefax"
                End With
                With Me.NewColumn(eColTypes.ctAdrMobil)
                    .sMappingName = "Mobiltelefon"
                End With
                With Me.NewColumn(eColTypes.ctAdrEMail)
                    .sMappingName = "E-Mail"
                End With
                With Me.NewColumn(eColTypes.ctAdrHomepage)
                    .sMappingName = "Homepage"
                End With
                With Me.NewColumn(eColTypes.ctAdrZusatz)
                    .sMappingName = "Adresszusatz"
                End With

                With Me.NewColumn(eColTypes.ctAdrBankverbdg)
                    .sMappingName = "Konto"
                    .bIsLink = True
                End With

                With Me.NewColumn(eColTypes.ctAdrAnsprecher)
                    .sMappingName = "Ansprechpartner"
                End With

                GoTo giveganzeliste

            ' This view repeats the address list without Verknüpfungen, Konto and Ansprechpartner,
            ' which leaves 15 columns. As a result Name moves to index 3 here, against 4 in the
            ' address list.
            Case clsListenView.eViewTypes.TelefonListe
                With Me.NewColumn(eColTypes.ctAdrNr)
                    .sMappingName = "Adressnr."
                    .bIsLink = True
                    .bIsFix = True
                End With

                With Me.NewColumn(eColTypes.ctAdrKzn1)
                    .sMappingName = "K 1"
                End With
                With Me.NewColumn(eColTypes.ctAdrKzn2)
                    .sMappingName = "K 2"
                End With
                With Me.NewColumn(eColTypes.ctAdrName)
                    .sMappingName = "Name"
                End With
                With Me.NewColumn(eColTypes.ctAdrVorname)
                    .sMappingName = "Vorname"
                End With
                With Me.NewColumn(eColTypes.ctAdrStrasse)
                    .sMappingName = "Straße"
                End With
                With Me.NewColumn(eColTypes.ctAdrPLZ)
                    .sMappingName = "PLZ"
                End With
                With Me.NewColumn(eColTypes.ctAdrOrt)
                    .sMappingName = "Ort"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon)
                    .sMappingName = "Telefon1"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon2)
                    .sMappingName = "Telefon2"
                End With
                With Me.NewColumn(eColTypes.ctAdrFax)
                    .sMappingName = "Telefax"
                End With
                With Me.NewColumn(eColTypes.ctAdrMobil)
                    .sMappingName = "Mobiltelefon"
                End With
                With Me.NewColumn(eColTypes.ctAdrEMail)
                    .sMappingName = "E-Mail"
                End With
                With Me.NewColumn(eColTypes.ctAdrHomepage)
                    .sMappingName = "Homepage"
                End With
                With Me.NewColumn(eColTypes.ctAdrZusatz)
                    .sMappingName = "Adresszusatz"
                End With

                GoTo giveganzeliste

            ' This view uses the telephone columns with Geburtstag inserted at index 3, right
            ' after K 2. That gives 16 columns and pushes Name to index 4.
            Case clsListenView.eViewTypes.GeburtstagsListe
                With Me.NewColumn(eColTypes.ctAdrNr)
                    .sMappingName = "Adressnr."
                    .bIsLink = True
                    .bIsFix = True
                End With

                With Me.NewColumn(eColTypes.ctAdrKzn1)
                    .sMappingName = "K 1"
                End With
                With Me.NewColumn(eColTypes.ctAdrKzn2)
                    .sMappingName = "K 2"
                End With
                With Me.NewColumn(eColTypes.ctAdrGeburtstag)
                    .sMappingName = "Geburtstag"
                End With

                With Me.NewColumn(eColTypes.ctAdrName)
                    .sMappingName = "Name"
                End With
                With Me.NewColumn(eColTypes.ctAdrVorname)
                    .sMappingName = "Vorname"
                End With
                With Me.NewColumn(eColTypes.ctAdrStrasse)
                    .sMappingName = "Straße"
                End With
                With Me.NewColumn(eColTypes.ctAdrPLZ)
                    .sMappingName = "PLZ"
                End With
                With Me.NewColumn(eColTypes.ctAdrOrt)
                    .sMappingName = "Ort"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon)
                    .sMappingName = "Telefon1"
                End With
                With Me.NewColumn(eColTypes.ctAdrTelefon2)
                    .sMappingName = "Telefon2"
                End With
                With Me.NewColumn(eColTypes.ctAdrFax)
                    .sMappingName = "Telefax"
                End With
                With Me.NewColumn(eColTypes.ctAdrMobil)
                    .sMappingName = "Mobiltelefon"
                End With
                With Me.NewColumn(eColTypes.ctAdrEMail)
                    .sMappingName = "E-Mail"
                End With
                With Me.NewColumn(eColTypes.ctAdrHomepage)
                    .sMappingName = "Homepage"
                End With
                With Me.NewColumn(eColTypes.ctAdrZusatz)
                    .sMappingName = "Adresszusatz"
                End With

                GoTo giveganzeliste

            ' Seven columns are added here with no link or fixed flags, so Adressnr. stays an
            ' ordinary column in this view. Vorname is placed before Name (index 1 against 2).
            Case clsListenView.eViewTypes.AehnlicheAdressenListe
                With Me.NewColumn(eColTypes.ctAdrNr)
                    .sMappingName = "Adressnr."
                End With
                With Me.NewColumn(eColTypes.ctAdrVorname)
                    .sMappingName = "Vorname"
                End With

                With Me.NewColumn(eColTypes.ctAdrName)
                    .sMappingName = "Name"
                End With

                With Me.NewColumn(eColTypes.ctAdrZusatz)
                    .sMappingName = "Adresszusatz"
                End With

                With Me.NewColumn(eColTypes.ctAdrStrasse)
                    .sMappingName = "Straße"
                End With

                With Me.NewColumn(eColTypes.ctAdrOrt)
                    .sMappingName = "Ort"
                End With

                With Me.NewColumn(eColTypes.ctAdrTelefon)
                    .sMappingName = "Telefon1"
                End With

                GoTo giveganzeliste

            Case clsListenView.eViewTypes.Benutzerdefiniert
' For Benutzerdefiniert nothing is added, so the caller gets back the list emptied by Clear and
' fills it through NewColumn.
giveganzeliste:
                Return Me.List

            Case Else
                ' Any other view value throws. The previous columns are already gone by this point
                ' because Clear ran first.
                Throw New System.NotImplementedException

        End Select

    End Function

    ''' <summary>
    ''' True as soon as at least one column of the given type exists; no other property of the
    ''' column is checked.
    ''' </summary>
    Public Function TypeExist(ByVal ColType As eColTypes) As Boolean
        Return (Me.getTypeColumn(ColType) IsNot Nothing)
    End Function

    ''' <summary>
    ''' The placeholder "&lt;unbekannt&gt;" is returned both when the type has no column and when
    ''' the matching column's name is empty.
    ''' </summary>
    Friend Function getMappingName(ByVal ColType As eColTypes) As String

        Dim Col As clsListenColumn = Me.getTypeColumn(ColType)

        If (Col IsNot Nothing) AndAlso (Col.sMappingName.Length > 0) Then
            Return Col.sMappingName
        Else
            Return "<unbekannt>"
        End If

    End Function

    ''' <summary>
    ''' The scan is linear and returns the first match. NewColumn does not stop duplicate types, so
    ''' a second column of the same type is never found here. Nothing is returned when no column
    ''' matches.
    ''' </summary>
    Friend Function getTypeColumn(ByVal ColType As eColTypes) As clsListenColumn
        For Each Col As clsListenColumn In Me.ListItems
            If Col.eColType = ColType Then Return Col
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The order index is the count before adding, which equals the column's 0-based position in
    ''' the list as long as no columns are removed or reordered.
    ''' </summary>
    Public Function NewColumn(ByVal eType As eColTypes) As clsListenColumn
        Dim C As New clsListenColumn
        C.eColType = eType
        ' Example: with three columns present, the new one gets iOrderIndex 3 and becomes the
        ' fourth entry.
        C.iOrderIndex = List.Count
        Me.List.Add(C)

        Return C

    End Function

    ''' <summary>
    ''' This exposes the same inner list that InitViewColumns returns, but only for enumeration;
    ''' getTypeColumn walks it to do its lookups.
    ''' </summary>
    Public ReadOnly Property ListItems() As System.Collections.IEnumerable
        Get
            Return List
        End Get
    End Property


End Class

''' --------------------------------------------------
Public Class clsListenColumn

#Region " member "

#End Region

#Region " ctor "

#End Region

#Region " overrides "
#End Region

#Region " properties "
    ''' <summary>
    ''' Defaults to ctUnknown (0) until NewColumn sets the type.
    ''' </summary>
    Private _eColType As clsListenColumns.eColTypes = clsListenColumns.eColTypes.ctUnknown
    Public Property eColType() As clsListenColumns.eColTypes
        Get
            Return Me._eColType
        End Get
        Set(ByVal Value As clsListenColumns.eColTypes)
            Me._eColType = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty name makes getMappingName return its placeholder instead of this value.
    ''' </summary>
    Private _sMappingName As String = String.Empty
    Public Property sMappingName() As String
        Get
            Return Me._sMappingName
        End Get
        Set(ByVal Value As String)
            Me._sMappingName = Value
        End Set
    End Property

    ''' <summary>
    ''' -1 marks a column that NewColumn has not placed, because NewColumn always assigns a value of
    ''' 0 or more.
    ''' </summary>
    Private _iOrderIndex As Int32 = -1
    Public Property iOrderIndex() As Int32
        Get
            Return Me._iOrderIndex
        End Get
        Set(ByVal Value As Int32)
            Me._iOrderIndex = Value
        End Set
    End Property

    Private _bHidden As Boolean = False
    Public Property bHidden() As Boolean
        Get
            Return Me._bHidden
        End Get
        Set(ByVal Value As Boolean)
            Me._bHidden = Value
        End Set
    End Property

    Private _bIsLink As Boolean = False
    ''' <summary>
    ''' InitViewColumns sets this flag on the Adressnr. column in three views, and on Verknüpfungen
    ''' and Konto in the address list.
    ''' </summary>
    Public Property bIsLink() As Boolean
        Get
            Return Me._bIsLink
        End Get
        Set(ByVal Value As Boolean)
            Me._bIsLink = Value
        End Set
    End Property

    Private _bIsFix As Boolean = False
    ''' <summary>
    ''' InitViewColumns sets this only on the Adressnr. column, in the address, telephone and
    ''' birthday views.
    ''' </summary>
    Public Property bIsFix() As Boolean
        Get
            Return Me._bIsFix
        End Get
        Set(ByVal Value As Boolean)
            Me._bIsFix = Value
        End Set
    End Property

#End Region

#Region " methods "
#End Region

End Class
