' Keeps a name-keyed, case-insensitive dictionary of document variables, plus a module of text
' helpers for RTF cleanup, IBAN and salutation formatting, error display and parameter checks.
' Adding a non-virtual address variable also adds a fixed family of virtual sub-variables named
' "Name.Suffix". Removing it deletes that same family, so the suffix lists in Add and Remove must
' stay in step. Entries whose Status is exactly VIRTUAL Or WDMVAR get their values later, in
' InitializeWDMVars, which reads them with the current AktenNr, so AktenNr must be set first. The
' RTF helpers chain together: RTFersetzenUndGeschweifteZurueck counts stray braces, strips all
' braces, then strips control words recursively.
Imports System.Windows.Forms
Imports galvolin.common.ramain

''' <summary>
''' Keys are variable names compared case-insensitively, so "Adr.PLZ" and "ADR.plz" name the same
''' entry; adding a name that already exists makes the base Dictionary.Add throw.
''' </summary>
Public Class colWdmDaten
    Inherits Dictionary(Of String, WDMDatenClass)

    Private msAktenNr As String = ""
    Private msMaske As String = ""
    Private mlPoolID As Int32
    ''' <summary>
    ''' Set by InitializeWDMVars and exposed read-only through bWDMVarsInitialized; Clear does not
    ''' reset it.
    ''' </summary>
    Private mbWDMVarsInitialized As Boolean = False
    Private mbEuro As Boolean

    Private _AktenJahrgang As Integer

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or
                                                          System.Runtime.CompilerServices.MethodImplOptions.
                                                              NoOptimization)>
    Public Function AdminAdd(sName As String, sBeschreibung As String, lTyp As WDMDatenClass.VARTYPES,
                             sValue As String, Optional lStatus As VARSTAT = VARSTAT.UNKNOWN) _
        As WDMDatenClass

        ' Outside admin mode Err.Raise throws error 416 to the caller, so no entry is added.
        If gbAdmin = False Then

            Err.Raise(416, Nothing, "Die Funktion AdminAdd steht nur im Administrationsmodus zur Verfügung.",
                      Nothing, Nothing)

            Return Nothing
        End If

        Return Add(sName, sBeschreibung, lTyp, sValue, lStatus)

    End Function

    ''' <summary>
    ''' Builds the entry, stores it under its own name and, for a non-virtual address, expands it by
    ''' calling itself for each sub-entry. Those calls pass VIRTUAL, which stops further expansion
    ''' even for the VAR_ADRESSE-typed Adressnummer child. Returns the new top-level entry.
    ''' </summary>
    Friend Function Add(ByVal sName As String, ByVal sBeschreibung As String, ByVal lTyp As WDMDatenClass.VARTYPES,
                        ByVal sValue As String, Optional lStatus As VARSTAT = VARSTAT.UNKNOWN) _
        As WDMDatenClass

        Dim objNewMember As WDMDatenClass
        Dim sKey As String = sName

        'create a new object
        objNewMember = New WDMDatenClass

        'set the properties passed into the method
        With objNewMember
            ' For amount entries the back-link to this collection is set before Value is assigned.
            If lTyp = WDMDatenClass.VARTYPES.VAR_BETRAG Then
                .MyColDaten = Me
            End If

            .Name = sName
            .Beschreibung = sBeschreibung
            .VarTyp = lTyp
            .Value = sValue
            .Used = False
            .Status = lStatus
        End With

        'add the object
        MyBase.Add(sKey, objNewMember)

        ' Only non-virtual addresses expand. Example: Add("Adr", "Partei", VAR_ADRESSE, "") stores
        ' "Adr", then "Adr.Adressnummer", "Adr.NName" … "Adr.Registergericht", each with a
        ' description like "Partei: Nachname" and an empty value.
        If (lTyp = WDMDatenClass.VARTYPES.VAR_ADRESSE) AndAlso (lStatus And VARSTAT.VIRTUAL) <> VARSTAT.VIRTUAL Then
            Add(sName & ".Adressnummer", sBeschreibung & ": Adressnummer", WDMDatenClass.VARTYPES.VAR_ADRESSE, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".NName", sBeschreibung & ": Nachname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".VName", sBeschreibung & ": Vorname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".VNName", sBeschreibung & ": Vor- u. Nachname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".NVName", sBeschreibung & ": Nach- u. Vorname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Ort", sBeschreibung & ": Ort", WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.VIRTUAL)
            Add(sName & ".OrtName", sBeschreibung & ": Ortname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".LKZ", sBeschreibung & ": Länderkennzeichen", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".AkademTitel", sBeschreibung & ": Akademischer Titel", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".AdressLayout", sBeschreibung & ": Adresslayout", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Strasse", sBeschreibung & ": Straße", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Telefon", sBeschreibung & ": Telefon", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Geb", sBeschreibung & ": Geburtsdatum", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".GebName", sBeschreibung & ": Geburtsname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".GebOrt", sBeschreibung & ": Geburtsort", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Beruf", sBeschreibung & ": Beruf", WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.VIRTUAL)
            Add(sName & ".Staatsangehörigkeit", sBeschreibung & ": Staatsangehörigkeit", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".PLZ", sBeschreibung & ": PLZ", WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.VIRTUAL)
            Add(sName & ".Fax", sBeschreibung & ": Telefax", WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.VIRTUAL)
            Add(sName & ".Mobiltelefon", sBeschreibung & ": Mobiltelefon", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".PostfachPLZ", sBeschreibung & ": Postfach-PLZ", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".PostfachNr", sBeschreibung & ": Postfach-Nr.", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".HandelRegisterNr", sBeschreibung & ": Handelsregister-Nr.", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".IstImHandelRegister", sBeschreibung & ": Ist im Handelsregister registriert ?",
                WDMDatenClass.VARTYPES.VAR_CHECKBOX, "", VARSTAT.VIRTUAL)
            Add(sName & ".KontoNr", sBeschreibung & ": Kontonummer", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".BLZ", sBeschreibung & ": BLZ", WDMDatenClass.VARTYPES.VAR_TEXT, "", VARSTAT.VIRTUAL)
            Add(sName & ".KontoInhaber", sBeschreibung & ": Kontoinhaber", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Vorsteuer", sBeschreibung & ": vorsteuerabzugsfähig", WDMDatenClass.VARTYPES.VAR_CHECKBOX,
                "", VARSTAT.VIRTUAL)
            Add(sName & ".VersNr", sBeschreibung & ": RS-Versicherungsscheinnummer", WDMDatenClass.VARTYPES.VAR_TEXT,
                "", VARSTAT.VIRTUAL)
            Add(sName & ".Selbstbeteiligung", sBeschreibung & ": Selbstbeteiligung", WDMDatenClass.VARTYPES.VAR_BETRAG,
                "", VARSTAT.VIRTUAL)
            Add(sName & ".HatSelbstbeteiligung", sBeschreibung & ": Selbstbeteiligung vorhanden ?",
                WDMDatenClass.VARTYPES.VAR_CHECKBOX, "", VARSTAT.VIRTUAL)
            Add(sName & ".Briefanrede", sBeschreibung & ": Briefanrede", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".AnrSchl", sBeschreibung & ": Anredeschlüssel", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".EMail", sBeschreibung & ": EMail-Adresse", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".BName", sBeschreibung & ": Bankname", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".Anrede", sBeschreibung & ": Anrede", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".AnredeNominativ", sBeschreibung & ": Anrede Nominativ", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            'new #2396 - Neue Adressmaske
            If bUseNeueBeteiligtenStruktur Then
                ' These two entries depend on the global flag at the time of adding; Remove checks
                ' the same flag at the time of removal.
                Add(sName & ".AnspAnrede", sBeschreibung & ": Anrede des Ansprechpartners", WDMDatenClass.VARTYPES.VAR_TEXT,
                    "",
                    VARSTAT.VIRTUAL)
                Add(sName & ".AnspName", sBeschreibung & ": Name des Ansprechpartners", WDMDatenClass.VARTYPES.VAR_TEXT,
                    "",
                    VARSTAT.VIRTUAL)
            End If

            Add(sName & ".1AdrZeile", sBeschreibung & ": 1. Adresszeile", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".AdrZusatz", sBeschreibung & ": Adresszusatz", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".BIC", sBeschreibung & ": Bank BIC", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            Add(sName & ".IBAN", sBeschreibung & ": Bank IBAN", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            'Neue Variable für das 'Neue Beteiligtenformular'
            Add(sName & ".Registergericht", sBeschreibung & ": Registergericht", WDMDatenClass.VARTYPES.VAR_TEXT, "",
                VARSTAT.VIRTUAL)
            'Linkliste am Objekt anmelden.
            objNewMember.MyColDaten = Me
        ElseIf lStatus = (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR) Then
            'Linkliste am Objekt anmelden.
            objNewMember.MyColDaten = Me
        End If

        'return the object created
        Return objNewMember

    End Function

    ''' <summary>
    ''' Deletes an entry by key; unknown keys do nothing. For a non-virtual address it first deletes
    ''' every derived "Name.Suffix" entry, using the same suffix list as Add.
    ''' </summary>
    Friend Sub Remove(vntIndexKey As String)
        Dim objForRemove As WDMDatenClass = Nothing
        Dim sName As String

        If ContainsKey(vntIndexKey) Then objForRemove = Me.Item(vntIndexKey)

        If objForRemove Is Nothing = False Then
            With objForRemove
                If .VarTyp = WDMDatenClass.VARTYPES.VAR_ADRESSE AndAlso (.Status And VARSTAT.VIRTUAL) <> VARSTAT.VIRTUAL _
                    Then
                    sName = .Name
                    RemoveSingleItem(sName & ".Adressnummer")
                    RemoveSingleItem(sName & ".NName")
                    RemoveSingleItem(sName & ".VName")
                    RemoveSingleItem(sName & ".VNName")
                    RemoveSingleItem(sName & ".NVName")
                    RemoveSingleItem(sName & ".Ort")
                    RemoveSingleItem(sName & ".OrtName")
                    RemoveSingleItem(sName & ".LKZ")
                    RemoveSingleItem(sName & ".AkademTitel")
                    RemoveSingleItem(sName & ".AdressLayout")
                    RemoveSingleItem(sName & ".Strasse")
                    RemoveSingleItem(sName & ".Telefon")
                    RemoveSingleItem(sName & ".Geb")
                    RemoveSingleItem(sName & ".GebName")
                    RemoveSingleItem(sName & ".GebOrt")
                    RemoveSingleItem(sName & ".Beruf")
                    RemoveSingleItem(sName & ".Staatsangehörigkeit")
                    RemoveSingleItem(sName & ".PLZ")
                    RemoveSingleItem(sName & ".Fax")
                    RemoveSingleItem(sName & ".Mobiltelefon")
                    RemoveSingleItem(sName & ".PostfachPLZ")
                    RemoveSingleItem(sName & ".PostfachNr")
                    RemoveSingleItem(sName & ".HandelRegisterNr")
                    RemoveSingleItem(sName & ".IstImHandelRegister")
                    RemoveSingleItem(sName & ".KontoNr")
                    RemoveSingleItem(sName & ".BLZ")
                    RemoveSingleItem(sName & ".KontoInhaber")
                    RemoveSingleItem(sName & ".Vorsteuer")
                    RemoveSingleItem(sName & ".VersNr")
                    RemoveSingleItem(sName & ".Selbstbeteiligung")
                    RemoveSingleItem(sName & ".HatSelbstbeteiligung")
                    RemoveSingleItem(sName & ".Briefanrede")
                    RemoveSingleItem(sName & ".AnrSchl")
                    RemoveSingleItem(sName & ".EMail")
                    RemoveSingleItem(sName & ".BName")
                    RemoveSingleItem(sName & ".Anrede")
                    RemoveSingleItem(sName & ".AnredeNominativ")
                    If bUseNeueBeteiligtenStruktur Then
                        RemoveSingleItem(sName & ".AnspAnrede")
                        RemoveSingleItem(sName & ".AnspName")
                    End If
                    RemoveSingleItem(sName & ".1AdrZeile")
                    RemoveSingleItem(sName & ".AdrZusatz")
                    RemoveSingleItem(sName & ".BIC")
                    RemoveSingleItem(sName & ".IBAN")
                    RemoveSingleItem(sName & ".Registergericht")
                End If
            End With
            objForRemove = Nothing
            ' The parent goes last; its Name was already read to build the child keys.
            RemoveSingleItem(vntIndexKey)
        End If
    End Sub

    ''' <summary>
    ''' Missing keys are skipped, so removing a family still works when some children are absent.
    ''' </summary>
    Private Sub RemoveSingleItem(ByVal sKey As String)
        If ContainsKey(sKey) Then
            MyBase.Remove(sKey)
        End If
    End Sub

    ''' <summary>
    ''' Uses the number as a key string, not a position: 3 removes the entry keyed "3".
    ''' </summary>
    Private Sub RemoveSingleItem(ByVal iIndex As Int32)
        If ContainsKey(iIndex.ToString) Then
            MyBase.Remove(iIndex.ToString)
        End If
    End Sub

    ''' <summary>
    ''' The setters of AktenNr, PoolID and Maske are Friend, so only this assembly can change them;
    ''' InitializeWDMVars passes AktenNr to GetVarValue.
    ''' </summary>
    Public Property AktenNr As String
        Get
            Return msAktenNr
        End Get
        Friend Set(value As String)
            msAktenNr = value
        End Set
    End Property

    Friend Property AktenJahrgang As Integer
        Get
            Return _AktenJahrgang
        End Get
        Set
            _AktenJahrgang = Value
        End Set
    End Property

    Public Property PoolID As Int32
        Get
            Return mlPoolID
        End Get
        Friend Set(value As Int32)
            mlPoolID = value
        End Set
    End Property

    Public Property Maske As String
        Get
            Return msMaske
        End Get

        Friend Set(value As String)
            msMaske = value
        End Set
    End Property

    ''' <summary>
    ''' Publicly settable, but InitializeWDMVars forces it to True.
    ''' </summary>
    Public Property Euro As Boolean
        Get
            Return mbEuro
        End Get
        Set
            mbEuro = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties only the entries; AktenNr, Maske, PoolID, Euro and the initialized flag keep their
    ''' values.
    ''' </summary>
    Friend Sub Clear()
        MyBase.Clear()
    End Sub

    Friend ReadOnly Property bWDMVarsInitialized As Boolean
        Get
            Return mbWDMVarsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Each entry whose Status equals exactly VIRTUAL Or WDMVAR gets GetVarValue(its Name,
    ''' AktenNr); an entry carrying any further flag is skipped. One more GetVarValue call follows
    ''' with "RAA$" and an empty file number. Then the collection is marked initialized and Euro is
    ''' set.
    ''' </summary>
    Friend Sub InitializeWDMVars()
        'WDM-Vars erst bei Bedarf einlesen!
        Dim kvPair As KeyValuePair(Of String, WDMDatenClass)

        For Each kvPair In Me
            If kvPair.Value.Status = (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR) Then
                kvPair.Value.Value = GetVarValue(kvPair.Value.Name, msAktenNr)
            End If
        Next


        'Runtime Initialisieren
        GetVarValue("RAA$", "")


        'Flags & Co
        mbWDMVarsInitialized = True
        mbEuro = True
    End Sub

    Public Sub New()
        ' OrdinalIgnoreCase makes every lookup, ContainsKey and Remove case-insensitive without
        ' culture rules.
        MyBase.New(StringComparer.OrdinalIgnoreCase)
    End Sub
End Class

Friend Module BE_Lib


    ''' <summary>
    ''' Returns the last three "|"-separated parts, each followed by CrLf; the "||" prefix
    ''' guarantees at least three parts, so the loop never indexes below zero. Example: "A|B" splits
    ''' to "", "", "A", "B" and gives CrLf &amp; "A" &amp; CrLf &amp; "B" &amp; CrLf. With "A|B|C|D"
    ''' the "A" is dropped.
    ''' </summary>
    Public Function FormatVermerkZusaetze(sVermerkZusaetze As String) As String
        Dim sVZ As String = String.Empty
        Dim baLines As String()
        Dim lpCnt As Integer

        baLines = Split("||" & sVermerkZusaetze, "|")
        For lpCnt = UBound(baLines) To UBound(baLines) - 2 Step -1
            sVZ = baLines(lpCnt) & vbCrLf & sVZ
        Next

        Return sVZ
    End Function

    ''' <summary>
    ''' Shows the pending Err only when both ErrorNr and Err.Number are non-zero, then clears Err
    ''' and returns ErrorNr; otherwise it returns 0 and leaves Err untouched.
    ''' </summary>
    Friend Function GenerateError(ErrorNr As Integer, Subname As String) As Integer
        If ErrorNr <> 0 And Err.Number <> 0 Then
            ' Set Cursors back to default cursor
            Dim iCursorBusy As Boolean = Cursor.Current.Equals(Cursors.WaitCursor)

            If iCursorBusy = True Then
                Cursor.Current = Cursors.Default
            End If

            MsgBox("Fehler in Sub/Func: '" & Subname & "'" & vbCr & "Error#: " & Err.Number & ", verursacht von " &
                   Err.Source & vbCr & Err.Description, vbOKOnly, "Fehler")

            Err.Clear()

            If iCursorBusy = True Then
                Cursor.Current = Cursors.WaitCursor
            End If

            Return ErrorNr
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Cleans the passed string in place and returns the brace balance from
    ''' UeberzähligeGeschweifteKlammernAusgeben, or an empty string when there are no braces. Braces
    ''' must be counted before they are removed.
    ''' </summary>
    Public Function RTFersetzenUndGeschweifteZurueck(ByRef vsRTFstring As String) As String
        'Ersetzen aller RTF-Ausdrücke durch " "
        Dim sMerk As String = String.Empty


        If InStr(vsRTFstring, "}") > 0 Or InStr(vsRTFstring, "{") > 0 Then
            sMerk = UeberzähligeGeschweifteKlammernAusgeben(vsRTFstring)

            vsRTFstring = Replace(vsRTFstring, "}", "")
            vsRTFstring = Replace(vsRTFstring, "{", "")
        End If
        ' Any \' escape turns the whole text into a single space; otherwise line breaks are
        ' dropped before control words are stripped.
        If InStr(vsRTFstring, "\'") > 0 Then
            vsRTFstring = " "
        Else
            vsRTFstring = Replace(vsRTFstring, vbLf, "")
            vsRTFstring = Replace(vsRTFstring, vbCr, "")
            vsRTFstring = RTFrauswerfenRekursiv(vsRTFstring)
        End If
        Return sMerk
    End Function

    ''' <summary>
    ''' Drops each run from a backslash up to and including the next space, recursing once per
    ''' control word. Example: "ab\b cd\i0 ef" gives "ab" &amp; "cd" &amp; "ef" = "abcdef". A
    ''' backslash with no space after it stops stripping, so "x\par" comes back unchanged.
    ''' </summary>
    Private Function RTFrauswerfenRekursiv(ByVal vsRest As String) As String
        Dim lPosBS As Int32
        Dim lPosSpace As Int32
        Dim sMerk As String

        sMerk = vsRest

        lPosBS = InStr(vsRest, "\")
        If lPosBS > 0 Then
            lPosSpace = InStr(lPosBS, vsRest, " ")
            If lPosSpace > 0 Then
                sMerk = Left(vsRest, lPosBS - 1)
                ' A space as the last character ends the text, so nothing is appended.
                If lPosSpace < Len(vsRest) Then _
                    sMerk = sMerk & RTFrauswerfenRekursiv(Mid(vsRest, lPosSpace + 1))
            End If
        End If


        Return sMerk

    End Function

    ''' <summary>
    ''' Counts occurrences, restarting one character after each hit, so overlapping matches of a
    ''' longer pattern all count: "aaa" holds "aa" twice.
    ''' </summary>
    Private Function AnzahlZeichen(ByVal vsString As String, ByVal vsZeichen As String) As Int32
        Dim lPos As Int32
        Dim lPosAkt As Int32
        Dim lAnz As Int32 = 0

        lPos = 1
        Do
            lPosAkt = InStr(lPos, vsString, vsZeichen)
            If lPosAkt > 0 Then
                lAnz += 1
                lPos = lPosAkt + 1
            End If
        Loop While lPosAkt > 0

        Return lAnz
    End Function

    ''' <summary>
    ''' Reduces a copy with TrenneGeschweiftRaus until no "}" is left, summing its 1 results as
    ''' closers without an opener; the "{" still left are openers without a closer. Example:
    ''' "a}b{c{d}e" → the first call drops "a}" (1), the second drops "{d}" (0), leaving "b{ce", so
    ''' the result is "}" &amp; "{".
    ''' </summary>
    Public Function UeberzähligeGeschweifteKlammernAusgeben(ByVal vsZeile As String) As String
        'Erstmal checken, wie viele 'echte' Texte raus sind.
        Dim lRet As Int32
        Dim lPara As Int32
        Dim lBlub As Int32
        Dim sMerk As String

        sMerk = vsZeile
        Do
            ' The previous result is added before the next call, so the final -1 is never added.
            lBlub += lRet
            lRet = TrenneGeschweiftRaus(sMerk)
        Loop While lRet <> -1

        lPara = AnzahlZeichen(sMerk, "{")

        Return StrDup(lBlub, "}") & StrDup(lPara, "{")
    End Function

    ''' <summary>
    ''' Acts on the first "}". If a "{" precedes it, the nearest one and everything up to the "}"
    ''' are cut out and 0 is returned. With no "{" before it, all text up to and including the "}"
    ''' is dropped and 1 is returned. With no "}" the string is unchanged and -1 is returned.
    ''' </summary>
    Private Function TrenneGeschweiftRaus(ByRef vsZeile As String) As Int32
        'Sucht in der RTF-Zeile nach dem ersten, nicht verdoppelten,
        'einfachen Text und entfernt diesen.

        Dim lpos As Int32
        Dim lAnz As Int32
        Dim sTe1, sTe2 As String

        lpos = InStr(vsZeile, "}")
        If lpos > 0 Then
            sTe1 = Mid(vsZeile, lpos + 1)
            sTe2 = Left(vsZeile, lpos - 1)
            lAnz = InStrRev(sTe2, "{")
            If lAnz > 0 Then
                vsZeile = Left(sTe2, lAnz - 1) & sTe1
                Return 0
            End If
            vsZeile = sTe1
            Return 1
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Empty or Nothing gives an empty string, and text already containing a space is only
    ''' prefixed. Otherwise the text is cut into groups of four: "ABCDEFGHIJ" gives " IBAN ABCD EFGH
    ''' IJ", with the loop's trailing space removed by TrimEnd.
    ''' </summary>
    Public Function FormatIBAN(ByVal vsIBAN As String) As String
        'Gibt die IBAN formatiert als IBAN  zurück
        Dim iLen, ilp As Int32
        Dim isIBAN As String = String.Empty
        Dim iserg As String = String.Empty

        If Not String.IsNullOrEmpty(vsIBAN) Then
            If vsIBAN.Contains(" ") = True Then
                iserg = " IBAN " & vsIBAN

            Else
                'Format ist immer 4-er Gruppen
                iLen = vsIBAN.Length
                For ilp = 1 To iLen Step 4
                    'Zerlegen immer in Vierergruppen
                    isIBAN = isIBAN & Mid(vsIBAN, ilp, 4) & " "
                Next
                iserg = " IBAN " & isIBAN.TrimEnd
            End If
        End If
        Return iserg
    End Function

    ''' <summary>
    ''' Blank input gives an empty string, and exactly "Herrn" becomes "Herr". Otherwise only "Herrn
    ''' " followed by a space is replaced, so a trailing "Herrn" in a longer text stays; matching is
    ''' case-sensitive.
    ''' </summary>
    Friend Function HerrnZuHerr(ByVal sItem As String) As String
        If String.IsNullOrWhiteSpace(sItem) Then
            Return String.Empty
        End If

        If sItem = "Herrn" Then
            Return "Herr"
        End If

        Return sItem.Replace("Herrn ", "Herr ")
    End Function

    ''' <summary>
    '''     Ermittelt, ob eine bestimmte Version als Parameter aktiv ist.
    ''' </summary>
    ''' <param name="vlWieAktiv">Parameter bei dem das aktiv sein ermittelt werden soll.</param>
    Friend Function AufParameterAktiv(Optional ByRef vlWieAktiv As Int32 = 0) As Boolean
        Dim bRet As Boolean

        ' Most codes test for a fixed substring in RADat(283); code 1 is always True and code 7
        ' always False.
        Select Case vlWieAktiv
            Case 0
                'Ältere Versionen
                bRet = (InStr(RARuntime.Instance.RADat(283), "Version") > 0)
            Case 1
                'Version Marline
                bRet = True
            Case 7
                bRet = False
            Case 206
                bRet = RARuntime.Instance.RADat(283).Contains("LOG")
            Case 69
                bRet = RARuntime.Instance.RADat(283).Contains("U99")
            Case 9600
                bRet = (InStr(RARuntime.Instance.RADat(283), "V6.09") > 0)
            Case 256
                bRet = RARuntime.Instance.RADat(283).Contains("zorro")

            Case 50004
                bRet = RARuntime.Instance.RADat(283).Contains("MF004")
            Case 60024
                bRet = RARuntime.Instance.RADat(283).Contains("ME024")

            Case Else
                Dim sKennung As String = Nothing
                ' Both bounds are exclusive: 70012 becomes "OS012" and 20005 "MK005". 70000, 71000
                ' and every other unlisted code leave sKennung Nothing, so the result is False.
                If vlWieAktiv > 70000 And vlWieAktiv < 71000 Then
                    sKennung = "OS" & Format(vlWieAktiv - 70000, "000")
                ElseIf vlWieAktiv > 20000 And vlWieAktiv < 21000 Then
                    sKennung = "MK" & Format(vlWieAktiv - 20000, "000")
                End If
                If sKennung IsNot Nothing Then
                    bRet = RARuntime.Instance.RADat(283).Contains(sKennung)
                    ' The identifier is also accepted from RADat(644) when RADat(283) lacks it.
                    If bRet = False Then _
                        bRet = RARuntime.Instance.RADat(644).Contains(sKennung)
                End If
        End Select

        Return bRet
    End Function

End Module
