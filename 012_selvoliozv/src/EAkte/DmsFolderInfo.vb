' Holds the metadata needed to file a document into an E-Akte through the galvolin DMS, together
' with small read-only folder descriptors. DocumentProperties reads the Diktatzeichen from
' RABenutzer and the pool path from RAPlatz on the RARuntime instance once, when it is
' constructed, and then resets every settable property to a default through Clear. Callers fill
' the properties directly or through the Assign overloads, check IsValid, and then use
' CreateDksKürzel and the GetDms methods, which translate the class's own enums into the DMS
' library's types. DmsFolderInfo and DmsFolderInfoTree are name/id records, and each tree node
' keeps a fixed array of its child nodes.
Imports galvolin.bu.dms
Imports galvolin.common.ramain

Namespace EAkte

    ''' <summary>
    ''' Name/id pair that cannot be changed after construction; neither value is checked, so either
    ''' may be Nothing.
    ''' </summary>
    Public Class DmsFolderInfo

        ' -- read-only property: Name -- '
        Dim _Name As String
        Public ReadOnly Property Name() As String
            Get
                Return Me._Name
            End Get
        End Property

        ' -- read-only property: ID -- '
        Dim _Id As String
        Public ReadOnly Property Id() As String
            Get
                Return _Id
            End Get
        End Property

        ' -- Construction -- '
        Public Sub New(name As String, id As String)

            _Name = name
            _Id = id
        End Sub

        ' -- Methods -- '
        Public Overrides Function ToString() As String
            ' Returns only the name, so a list that shows this object displays the folder name.
            Return Name
        End Function

    End Class


    ''' <summary>
    ''' One node of a folder hierarchy; its children are nodes of the same type, so the tree nests
    ''' to any depth.
    ''' </summary>
    Public Class DmsFolderInfoTree

        ' -- read-only property: Name -- '
        Dim _Name As String
        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        ' -- read-only property: ID -- '
        Dim _Id As String
        Public ReadOnly Property Id() As String
            Get
                Return _Id
            End Get
        End Property

        ' -- read-only property: Children -- '
        Dim _Children As IEnumerable(Of DmsFolderInfoTree)
        Public ReadOnly Property Children() As IEnumerable(Of DmsFolderInfoTree)
            Get
                Return _Children
            End Get
        End Property

        ' -- Construction -- '
        Public Sub New(name As String, id As String, children As IEnumerable(Of DmsFolderInfoTree))

            _Name = name
            _Id = id
            ' ToArray copies the sequence once, so later changes to the caller's collection do not
            ' reach this node; passing Nothing as children throws ArgumentNullException.
            _Children = children.ToArray
        End Sub

        ' -- Methods -- '
        Public Overrides Function ToString() As String
            ' Shows the name and the number of direct children only; grandchildren are not
            ' counted.
            Return String.Format("{0} [{1}])", Name, Children.Count)
        End Function

    End Class


    ' ======================================================================
    ' EINER E-AKTE VERBUNDENE EIGENSCHAFTEN EINES DOKUMENTES
    ' vereinheitlicht: alle hier relevanten Einstellungen sind genau einmal vorhanden.
    ' ======================================================================
    Public Class DocumentProperties

        ''' <summary>
        ''' Initialised before the constructor body runs, so the constructor can read the user and
        ''' workstation data from it.
        ''' </summary>
        Dim _raMain As RARuntime = RARuntime.Instance

        ''' <summary>
        ''' Diktatzeichen and PoolPath are set only here; Clear does not touch them, so they keep
        ''' the values read at construction for the life of the object.
        ''' </summary>
        Public Sub New()

            ZvAktennummer = Nothing
            _Diktatzeichen = _raMain.RABenutzer.sDiktatzeichen
            _PoolPath = _raMain.RAPlatz.sPoolPath
            ' Clear sets every settable property, ZvAktennummer included, so a new instance always
            ' starts from the same defaults.
            Clear()
        End Sub

        ' ======================================================================
        ' GETTER/SETTER
        ' ======================================================================
        Dim _ZvAktennummer As Akten.ZvAktennummer
        Public Property ZvAktennummer() As Akten.ZvAktennummer
            Get
                Return _ZvAktennummer
            End Get
            Set(value As Akten.ZvAktennummer)

                _ZvAktennummer = value
            End Set
        End Property


        Dim _AbsenderEmpfänger As String
        Public Property AbsenderEmpfänger() As String
            Get
                Return _AbsenderEmpfänger
            End Get
            Set(value As String)

                _AbsenderEmpfänger = value
            End Set
        End Property


        Dim _Adresse As galvolin.stm.Adresse
        Public Property Adresse() As galvolin.stm.Adresse
            Get
                Return _Adresse
            End Get
            Set(value As galvolin.stm.Adresse)

                _Adresse = value
            End Set
        End Property


        Dim _Bemerkung As String
        Public Property Bemerkung() As String
            Get
                Return _Bemerkung
            End Get
            Set(value As String)

                _Bemerkung = value
            End Set
        End Property


        Dim _BenutzerPostfach As Short
        Public Property BenutzerPostfach() As Short
            Get
                Return _BenutzerPostfach
            End Get
            Set(value As Short)

                _BenutzerPostfach = value
            End Set
        End Property


        Dim _Dateiname As String
        Public Property Dateiname() As String
            Get
                Return _Dateiname
            End Get
            Set(value As String)

                ' Nothing is stored as an empty string, so the getter never returns Nothing and
                ' IsValid only has to test for emptiness.
                _Dateiname = If(value, "")
            End Set
        End Property


        Dim _PdfDateiname As String
        Public Property PdfDateiname() As String
            Get
                Return _PdfDateiname
            End Get
            Set(value As String)

                ' Same rule as Dateiname: Nothing becomes an empty string.
                _PdfDateiname = If(value, "")
            End Set
        End Property


        Dim _Datum As Date
        ''' <summary>
        ''' Clear sets this to the current local time, so a new or cleared instance carries the
        ''' moment it was reset.
        ''' </summary>
        Public Property Datum() As Date
            Get
                Return _Datum
            End Get
            Set(value As Date)

                _Datum = value
            End Set
        End Property


        Dim _Diktatzeichen As String
        ''' <summary>
        ''' Read-only; comes from the RABenutzer data at construction.
        ''' </summary>
        Public ReadOnly Property Diktatzeichen() As String
            Get
                Return _Diktatzeichen
            End Get
        End Property


        Dim _Dokumentenquelle As Enum_Dokumentenquelle
        Public Property Dokumentenquelle() As Enum_Dokumentenquelle
            Get
                Return _Dokumentenquelle
            End Get
            Set(value As Enum_Dokumentenquelle)

                _Dokumentenquelle = value
            End Set
        End Property


        Dim _EingangsAusgangsmodus As Enum_EingangsAusgangsmodus
        Public Property EingangsAusgangsmodus() As Enum_EingangsAusgangsmodus
            Get
                Return _EingangsAusgangsmodus
            End Get
            Set(value As Enum_EingangsAusgangsmodus)

                _EingangsAusgangsmodus = value
            End Set
        End Property


        Dim _Empfängerart As Enum_Empfängerart
        Public Property Empfängerart() As Enum_Empfängerart
            Get
                Return _Empfängerart
            End Get
            Set(value As Enum_Empfängerart)

                _Empfängerart = value
            End Set
        End Property


        Dim _PoolPath As String
        ''' <summary>
        ''' Read-only; comes from the RAPlatz data at construction.
        ''' </summary>
        Public ReadOnly Property PoolPath() As String
            Get
                Return _PoolPath
            End Get
        End Property


        Dim _Rechnungsnummer As String
        Public Property Rechnungsnummer() As String
            Get
                Return _Rechnungsnummer
            End Get
            Set(value As String)

                _Rechnungsnummer = value
            End Set
        End Property


        Dim _Rubrik As String
        Public Property Rubrik() As String
            Get
                Return _Rubrik
            End Get
            Set(value As String)

                _Rubrik = value
            End Set
        End Property


        Dim _Sachbearbeiter As String
        Public Property Sachbearbeiter() As String
            Get
                Return _Sachbearbeiter
            End Get
            Set(value As String)

                _Sachbearbeiter = value
            End Set
        End Property


        Dim _SaveViaDialog As Boolean
        ''' <summary>
        ''' A plain flag with no logic in this class; Clear sets it to False.
        ''' </summary>
        Public Property SaveViaDialog() As Boolean
            Get
                Return _SaveViaDialog
            End Get
            Set(value As Boolean)

                _SaveViaDialog = value
            End Set
        End Property


        Dim _Schlagwort As String
        Public Property Schlagwort() As String
            Get
                Return _Schlagwort
            End Get
            Set(value As String)

                _Schlagwort = value
            End Set
        End Property


        Dim _SourceModule As Enum_SourceModule
        Public Property SourceModule() As Enum_SourceModule
            Get
                Return _SourceModule
            End Get
            Set(value As Enum_SourceModule)

                _SourceModule = value
            End Set
        End Property


        Dim _DocumentFolder As galvolin.bu.dms.Data.DMSDocumentFolder
        ''' <summary>
        ''' Nothing after Clear; no code here requires it to be set before saving.
        ''' </summary>
        Public Property DocumentFolder() As galvolin.bu.dms.Data.DMSDocumentFolder
            Get
                Return _DocumentFolder
            End Get
            Set(value As galvolin.bu.dms.Data.DMSDocumentFolder)

                _DocumentFolder = value
            End Set
        End Property

        ' ======================================================================
        ' CONSTRUCTION
        ' ======================================================================
        Public Sub Assign(konto As Foko.Forderungskonto)

            ' Takes the file number and the Akte's Sachbearbeiter from the account; the Akte must
            ' not be Nothing, or reading sAktensachbearbeiter throws.
            ZvAktennummer = konto.ZvAktennummer
            Sachbearbeiter = konto.Akte.sAktensachbearbeiter
        End Sub

        Public Sub Assign(benutzer As RAclsBenutzer)

            ' CShort throws OverflowException when lNummer lies outside the Short range of -32768
            ' to 32767.
            BenutzerPostfach = CShort(benutzer.lNummer)
        End Sub

        ''' <summary>
        ''' Resets all settable properties; -1 in BenutzerPostfach serves as the value for no
        ''' postbox chosen.
        ''' </summary>
        Public Sub Clear()

            AbsenderEmpfänger = String.Empty
            ' A fresh Adresse rather than Nothing, so code reading Adresse after Clear gets an
            ' object.
            Adresse = New galvolin.stm.Adresse
            Bemerkung = String.Empty
            BenutzerPostfach = -1
            Dateiname = String.Empty
            Datum = Date.Now
            Dokumentenquelle = Enum_Dokumentenquelle.Ausdruck
            EingangsAusgangsmodus = Enum_EingangsAusgangsmodus.Intern
            Empfängerart = Enum_Empfängerart.Empfängerart_Unbekannt
            PdfDateiname = String.Empty
            Rechnungsnummer = String.Empty
            Rubrik = String.Empty
            Sachbearbeiter = String.Empty
            SaveViaDialog = False
            Schlagwort = String.Empty
            SourceModule = Enum_SourceModule.ZV
            DocumentFolder = Nothing
            ZvAktennummer = Nothing
        End Sub

        ''' <summary>
        ''' Only the file name and the ZvAktennummer are required; every other property may keep its
        ''' Clear default.
        ''' </summary>
        Public Function IsValid() As Boolean

            If String.IsNullOrEmpty(Dateiname) Then
                Return False
            End If

            If ZvAktennummer Is Nothing Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Enum values are written by member name. With defaults and no ZvAktennummer the result is
        ''' ", Quelle: Ausdruck/ZV, Empfängerart: Empfängerart_Unbekannt, E/A: Intern".
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim sb As New Text.StringBuilder

            If (ZvAktennummer IsNot Nothing) Then
                sb.AppendFormat("{0}", ZvAktennummer)
            End If

            sb.AppendFormat(", Quelle: {0}/{1}", Dokumentenquelle, SourceModule)
            sb.AppendFormat(", Empfängerart: {0}", Empfängerart)
            sb.AppendFormat(", E/A: {0}", EingangsAusgangsmodus)

            ' The backing field is read directly; the file name is added only when it is not
            ' empty.
            If Not String.IsNullOrEmpty(_Dateiname) Then
                sb.AppendFormat(", {0}", _Dateiname)
            End If
            If (sb.Length = 0) Then sb.Append("<empty>")

            Return sb.ToString
        End Function

        ' ======================================================================
        '       DOC-SAVE
        ' ======================================================================
        Public Function CreateDksKürzel() As galvolin.bu.dms.Data.CDKSVonAnValue
            ' Pairs the DMS direction with the recipient short code; after Clear that is Intern
            ' with "SO".
            Dim dks As New galvolin.bu.dms.Data.CDKSVonAnValue
            dks.TheRichtung.TheValue = GetDmsEingangsAusgangsmodus()
            dks.TheKuerzel.TheValue = GetEmpfängerkürzel()
            Return dks
        End Function

        ''' <summary>
        ''' Maps the recipient kind to a two-letter code; Dritte and Unbekannt have no case of their
        ''' own and both fall through to "SO".
        ''' </summary>
        Private Function GetEmpfängerkürzel() As String
            Select Case Empfängerart
                Case Enum_Empfängerart.Empfängerart_GegnerOderBevollmächtigter
                    Return "G1"
                Case Enum_Empfängerart.Empfängerart_Gericht
                    Return "VG"
                Case Enum_Empfängerart.Empfängerart_Gerichtsvollzieher
                    Return "GV"
                Case Enum_Empfängerart.Empfängerart_Mandant
                    Return "M1"
                Case Else
                    Return "SO"
            End Select
        End Function

        ''' <summary>
        ''' Unbekannt and Intern both map to the DMS value Intern.
        ''' </summary>
        Public Function GetDmsEingangsAusgangsmodus() As EingangAusgangModi
            Select Case EingangsAusgangsmodus
                Case Enum_EingangsAusgangsmodus.Eingang
                    Return EingangAusgangModi.Eingang
                Case Enum_EingangsAusgangsmodus.Ausgang
                    Return EingangAusgangModi.Ausgang
                Case Else
                    Return EingangAusgangModi.Intern
            End Select
        End Function

        ''' <summary>
        ''' Gerichtsvollzieher has its own short code in GetEmpfängerkürzel but no case here, so it
        ''' maps to Unbekannt.
        ''' </summary>
        Public Function GetDmsEmpfängerart() As EmpfaengerArt
            Select Case Empfängerart
                Case Enum_Empfängerart.Empfängerart_Dritte
                    Return EmpfaengerArt.Dritte
                Case Enum_Empfängerart.Empfängerart_GegnerOderBevollmächtigter
                    Return EmpfaengerArt.Gegner
                Case Enum_Empfängerart.Empfängerart_Gericht
                    Return EmpfaengerArt.Gericht
                Case Enum_Empfängerart.Empfängerart_Mandant
                    Return EmpfaengerArt.Mandant
                Case Else
                    Return EmpfaengerArt.Unbekannt
            End Select
        End Function

        ''' <summary>
        ''' Unbekannt has no case here and maps to Ausdruck, the same value Clear sets.
        ''' </summary>
        Public Function GetDmsQuelle() As galvolin.bu.dms.Data.DMSDocument.EnumQuelle
            Select Case Dokumentenquelle
                Case Enum_Dokumentenquelle.Ausdruck
                    Return galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Ausdruck
                Case Enum_Dokumentenquelle.Datei
                    Return galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Datei
                Case Enum_Dokumentenquelle.DirektdruckPdf
                    Return galvolin.bu.dms.Data.DMSDocument.EnumQuelle.DirektdruckPdf
                Case Enum_Dokumentenquelle.Briefdatei
                    Return galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Briefdatei
                Case Else
                    Return galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Ausdruck
            End Select
        End Function

        ''' <summary>
        ''' ZV is the only module with a DMS counterpart; every other value maps to Unbekannt.
        ''' </summary>
        Public Function GetDmsSourceModule() As galvolin.bu.dms.SourceModule
            Select Case SourceModule
                Case Enum_SourceModule.ZV
                    Return galvolin.bu.dms.SourceModule.ZV
                Case Else
                    Return galvolin.bu.dms.SourceModule.Unbekannt
            End Select
        End Function

        ' ======================================================================
        ' TYPEN: ENUMS
        ' ======================================================================
        Public Enum Enum_Dokumentenquelle
            ''' <summary>
            ''' Unbekannt is -1 and the following members count up from 0, so Ausdruck is 0 and
            ''' Briefdatei is 3; the mapping methods compare by member, not by number.
            ''' </summary>
            Unbekannt = -1
            Ausdruck
            Datei
            DirektdruckPdf
            Briefdatei
        End Enum

        ''' <summary>
        ''' Explicit values 1 to 3; 0 is not a member.
        ''' </summary>
        Public Enum Enum_EingangsAusgangsmodus
            Unbekannt = -1
            Eingang = 1
            Ausgang = 2
            Intern = 3
        End Enum

        ''' <summary>
        ''' Numbered -1 to 4; Dritte is 0, the value an unset field of this type would hold before
        ''' Clear runs.
        ''' </summary>
        Public Enum Enum_Empfängerart
            Empfängerart_Unbekannt = -1
            Empfängerart_Dritte
            Empfängerart_Mandant
            Empfängerart_GegnerOderBevollmächtigter
            Empfängerart_Gericht
            Empfängerart_Gerichtsvollzieher
        End Enum

        ''' <summary>
        ''' ZV is 0, so a field of this type holds ZV until it is set.
        ''' </summary>
        Public Enum Enum_SourceModule
            Unbekannt = -1
            ZV
        End Enum
    End Class
End Namespace
