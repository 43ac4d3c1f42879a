' Loads the Sachbearbeiter listed in the fixed-width file standard\sbtermin.txt into a Collection
' of Aktensachbearbeiter and answers lookups by their Akte, Wiedervorlage or Kalender code. The
' file is read once in the constructor and again whenever gsPoolPath is set. Exists,
' Sachbearbeiter and Count first call DatenAktualisieren, which re-reads the file after more than
' 60 seconds if its modification time has changed. Sachbearbeiter remembers its last hit in
' mclsLetzterStand, and both lookups test that object before scanning the collection.
Option Strict Off
Option Explicit On
Imports galvolin.common.ramain
Public Class colSachbearbeiter
        Private Const MAX_PATH As Short = 260
        Private Structure FILETIME
            Dim dwLowDateTime As Integer
            Dim dwHighDateTime As Integer
        End Structure
        Private Structure WIN32_FIND_DATA
            Dim dwFileAttributes As Integer
            Dim ftCreationTime As FILETIME
            Dim ftLastAccessTime As FILETIME
            Dim ftLastWriteTime As FILETIME
            Dim nFileSizeHigh As Integer
            Dim nFileSizeLow As Integer
            Dim dwReserved0 As Integer
            Dim dwReserved1 As Integer
            ''' <summary>
            ''' ByValArray with a fixed SizeConst lays the name inline, as in the native
            ''' WIN32_FIND_DATA, instead of passing a pointer.
            ''' </summary>
            <VBFixedString(MAX_PATH), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> Dim cFileName() As Char
            <VBFixedString(14), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14)> Dim cAlternate() As Char
        End Structure

        ''' <summary>
        ''' The A alias with a String argument marshals the path as ANSI. The call returns a search
        ''' handle, or -1 on failure.
        ''' </summary>
        Private Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
        Private Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer

        'lokale Variable zum Speichern der Collection
        Private mCol As Collection
        ''' <summary>
        ''' Folder under which standard\sbtermin.txt is looked for. When it is empty, the sDatPath
        ''' of RARuntime.Instance.RAPlatz is used instead.
        ''' </summary>
        Private msPoolPath As String
        Private mclsLetzterStand As Aktensachbearbeiter
        ''' <summary>
        ''' Modification time of the file at the last complete read, which DatenAktualisieren
        ''' compares to detect changes.
        ''' </summary>
        Private mdtGelesenAm As Date
        ''' <summary>
        ''' Set only after a read has parsed the whole file. DatenAktualisieren does nothing while
        ''' it is empty.
        ''' </summary>
        Private msPath As String
        ''' <summary>
        ''' Timer value, in seconds since midnight, of the last read. The 60-second throttle in
        ''' DatenAktualisieren measures from it.
        ''' </summary>
        Private mdtAktZeit As Double
        ''' <summary>
        ''' The six fields hold the 32-bit halves of the FILETIME values from the last successful
        ''' FindFirstFile call and stay 0 until then.
        ''' </summary>
        Private mvarftCreationTimeLowDateTime As Integer
        Private mvarftCreationTimeHighDateTime As Integer
        Private mvarftLastAccessTimeLowDateTime As Integer
        Private mvarftLastAccessTimeHighDateTime As Integer
        Private mvarftLastWriteTimeLowDateTime As Integer
        Private mvarftLastWriteTimeHighDateTime As Integer
        Private mvarsFileNameMitPath As String
        Public Property gsPoolPath() As String
            Get
                gsPoolPath = msPoolPath
            End Get
            Set(ByVal Value As String)
                msPoolPath = Value
                lese_sachbearbeiter()
            End Set
        End Property

        Public Enum SachbearbeiterArt
            Akte = 1
            Wiedervorlage = 2
            Kalender = 3
        End Enum

        ''' <summary>
        ''' Default property that is True when an entry carries sSachbearbeiter in the field chosen
        ''' by sbArt. It refreshes first, tests the cached last hit and then scans, stopping at the
        ''' first match. An sbArt outside the three enum values yields False.
        ''' </summary>
        Default Public ReadOnly Property Exists(ByVal sSachbearbeiter As String, ByVal sbArt As SachbearbeiterArt) As Boolean
            Get
                Dim objSB As Aktensachbearbeiter
                Exists = False
                DatenAktualisieren()
                If Not mclsLetzterStand Is Nothing Then
                    With mclsLetzterStand
                        Select Case sbArt
                            Case SachbearbeiterArt.Akte
                                If .NormalerSachbearbeiter = sSachbearbeiter Then
                                    Exists = True
                                    Exit Property
                                End If
                            Case SachbearbeiterArt.Wiedervorlage
                                If .WiedervorlagenSachbearbeiter = sSachbearbeiter Then
                                    Exists = True
                                    Exit Property
                                End If
                            Case SachbearbeiterArt.Kalender
                                If .KalenderSachbearbeiter = sSachbearbeiter Then
                                    Exists = True
                                    Exit Property
                                End If
                        End Select
                    End With
                End If

                For Each objSB In mCol
                    Select Case sbArt
                        Case SachbearbeiterArt.Akte
                            If objSB.NormalerSachbearbeiter = sSachbearbeiter Then
                                Exists = True
                                Exit For
                            End If
                        Case SachbearbeiterArt.Wiedervorlage
                            If objSB.WiedervorlagenSachbearbeiter = sSachbearbeiter Then
                                Exists = True
                                Exit For
                            End If
                        Case SachbearbeiterArt.Kalender
                            If objSB.KalenderSachbearbeiter = sSachbearbeiter Then
                                Exists = True
                                Exit For
                            End If
                    End Select
                Next
            End Get
        End Property

        ''' <summary>
        ''' Returns the first entry whose field chosen by sbArt equals sSachbearbeiter and caches it
        ''' in mclsLetzterStand, so a repeated lookup skips the scan. On a miss it returns a fresh,
        ''' empty Aktensachbearbeiter rather than Nothing, so a Nothing test cannot detect a miss.
        ''' </summary>
        Public ReadOnly Property Sachbearbeiter(ByVal sSachbearbeiter As String, ByVal sbArt As SachbearbeiterArt) As Aktensachbearbeiter
            Get
                Dim objSB As Aktensachbearbeiter
                DatenAktualisieren()
                ' The cached hit is tested only for the requested role. An entry cached by a
                ' Kalender lookup still answers an Akte lookup if its Akte code matches.
                If Not mclsLetzterStand Is Nothing Then
                    With mclsLetzterStand
                        Select Case sbArt
                            Case SachbearbeiterArt.Akte
                                If .NormalerSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = mclsLetzterStand
                                    Exit Property
                                End If
                            Case SachbearbeiterArt.Wiedervorlage
                                If .WiedervorlagenSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = mclsLetzterStand
                                    Exit Property
                                End If
                            Case SachbearbeiterArt.Kalender
                                If .KalenderSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = mclsLetzterStand
                                    Exit Property
                                End If
                        End Select
                    End With
                End If

                Sachbearbeiter = Nothing
                For Each objSB In mCol
                    With objSB
                        Select Case sbArt
                            Case SachbearbeiterArt.Akte
                                If .NormalerSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = objSB
                                    mclsLetzterStand = objSB 'Merken!
                                    Exit For
                                End If
                            Case SachbearbeiterArt.Wiedervorlage
                                If .WiedervorlagenSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = objSB
                                    mclsLetzterStand = objSB 'Merken!
                                    Exit For
                                End If
                            Case SachbearbeiterArt.Kalender
                                If .KalenderSachbearbeiter = sSachbearbeiter Then
                                    Sachbearbeiter = objSB
                                    mclsLetzterStand = objSB 'Merken!
                                    Exit For
                                End If
                        End Select
                    End With
                Next
                ' The fallback object is new on each miss and is not added to the collection.
                If Sachbearbeiter Is Nothing Then Sachbearbeiter = New Aktensachbearbeiter
            End Get
        End Property
    ''' <summary>
    ''' Unlike Count, this does not call DatenAktualisieren. A numeric index is 1-based, and an
    ''' unknown index or key raises an error.
    ''' </summary>
    Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Aktensachbearbeiter
        Get
            'used when referencing an element in the collection
            'vntIndexKey contains either the Index or Key to the collection,
            'this is why it is declared as a Variant
            'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            'used when retrieving the number of elements in the
            'collection. Syntax: Debug.Print x.Count
            DatenAktualisieren()
            Count = mCol.Count
        End Get
    End Property
    Friend ReadOnly Property lftCreationTimeHighDateTime() As Integer
        Get
            lftCreationTimeHighDateTime = mvarftCreationTimeHighDateTime
        End Get
    End Property
    Friend ReadOnly Property lftCreationTimeLowDateTime() As Integer
        Get
            lftCreationTimeLowDateTime = mvarftCreationTimeLowDateTime
        End Get
    End Property
    Friend ReadOnly Property lftLastAccessTimeHighDateTime() As Integer
        Get
            lftLastAccessTimeHighDateTime = mvarftLastAccessTimeHighDateTime
        End Get
    End Property
    Friend ReadOnly Property lftLastAccessTimeLowDateTime() As Integer
        Get
            lftLastAccessTimeLowDateTime = mvarftLastAccessTimeLowDateTime
        End Get
    End Property
    Friend ReadOnly Property lftLastWriteTimeHighDateTime() As Integer
        Get
            lftLastWriteTimeHighDateTime = mvarftLastWriteTimeHighDateTime
        End Get
    End Property
    Friend ReadOnly Property lftLastWriteTimeLowDateTime() As Integer
        Get
            lftLastWriteTimeLowDateTime = mvarftLastWriteTimeLowDateTime
        End Get
    End Property
    Friend ReadOnly Property sFileNameMitPath() As String
        Get
            sFileNameMitPath = mvarsFileNameMitPath
        End Get
    End Property
    ''' <summary>
    ''' Builds an entry from the five values and stores it through AddCls, leaving ZHStundensatz and
    ''' BenutzerNummer at the new object's defaults. AddCls stores a copy, so the object returned
    ''' here is not the instance held in the collection.
    ''' </summary>
    Public Function Add(ByRef sKalenderSachbearbeiter As String, ByRef sWiedervorlagenSachbearbeiter As String, _
                            ByRef sNormalerSachbearbeiter As String, ByRef sSachbearbeiterKürzel As String, _
                            ByRef sBeschreibung As String, Optional ByRef sKey As String = "") As Aktensachbearbeiter
        'create a new object
        Dim objNewMember As Aktensachbearbeiter
        Dim sKeine As String

        objNewMember = New Aktensachbearbeiter
        'set the properties passed into the method
        With objNewMember
            .KalenderSachbearbeiter = sKalenderSachbearbeiter
            .WiedervorlagenSachbearbeiter = sWiedervorlagenSachbearbeiter
            .NormalerSachbearbeiter = sNormalerSachbearbeiter
            .SachbearbeiterKürzel = sSachbearbeiterKürzel
            .Beschreibung = sBeschreibung
        End With
        If Len(sKey) = 0 Then
            sKeine = ""
            AddCls(objNewMember, sKeine)
        Else
            AddCls(objNewMember, sKey)
        End If

        'return the object created
        Add = objNewMember
        objNewMember = Nothing
    End Function
    ''' <summary>
    ''' Copies seven fields of SB into a new Aktensachbearbeiter and adds that copy, with sKey when
    ''' one is given. The copy is returned, and SB itself is not stored. A key already in the
    ''' collection makes Collection.Add raise an error.
    ''' </summary>
    Public Function AddCls(ByRef SB As Aktensachbearbeiter, Optional ByRef sKey As String = "") As Aktensachbearbeiter
        'create a new object
        Dim objNewMember As Aktensachbearbeiter
        objNewMember = New Aktensachbearbeiter
        'set the properties passed into the method
        objNewMember.KalenderSachbearbeiter = SB.KalenderSachbearbeiter
        objNewMember.WiedervorlagenSachbearbeiter = SB.WiedervorlagenSachbearbeiter
        objNewMember.NormalerSachbearbeiter = SB.NormalerSachbearbeiter
        objNewMember.SachbearbeiterKürzel = SB.SachbearbeiterKürzel
        objNewMember.Beschreibung = SB.Beschreibung
        objNewMember.ZHStundensatz = SB.ZHStundensatz
        objNewMember.BenutzerNummer = SB.BenutzerNummer
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        'return the object created
        AddCls = objNewMember
        objNewMember = Nothing
    End Function
    ''' <summary>
    ''' Removes by 1-based position, while the string overload removes by key. Neither overload
    ''' refreshes from disk, and a missing position or key raises an error.
    ''' </summary>
    Public Sub Remove(ByRef index As Integer)
        'used when removing an element from the collection
        'vntIndexKey contains either the Index or Key, which is why
        'it is declared as a Variant
        'Syntax: x.Remove(xyz)
        mCol.Remove(index)
    End Sub
    Public Sub Remove(ByRef key As String)
        'used when removing an element from the collection
        'vntIndexKey contains either the Index or Key, which is why
        'it is declared as a Variant
        'Syntax: x.Remove(xyz)
        mCol.Remove(key)
    End Sub
    Public Sub New()
        MyBase.New()
        'creates the collection when this class is created
        mCol = New Collection
        mclsLetzterStand = Nothing
        lese_sachbearbeiter()
    End Sub
    ''' <summary>
    ''' Rebuilds the collection from sbtermin.txt and returns True on success. A missing file
    ''' returns False with an empty collection. A runtime error returns False with whatever entries
    ''' were added so far.
    ''' </summary>
    Private Function lese_sachbearbeiter() As Boolean

        Dim SBZeile As String
        Dim sbut As String
        Dim sWIEDERVORLAGENSACHBEARBEITER As String
        Dim sTERMINSACHBEARBEITER As String
        Dim wfd As WIN32_FIND_DATA
        Dim dwSearchHandle As Integer
        Dim clsSacbearbeiter As Aktensachbearbeiter
        Dim sPfad As String

        On Error GoTo exit_sub
        lese_sachbearbeiter = False

        Do While mCol.Count <> 0
            mCol.Remove(1)
        Loop
        mCol = New Collection

        If Len(msPoolPath) > 0 Then
            sPfad = StringExtensions.CombinePath(msPoolPath, "standard\sbtermin.txt")
        Else
            sPfad = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "standard\sbtermin.txt")
        End If

        If Not System.IO.File.Exists(sPfad) Then
            Exit Function
        End If

        Dim file As Integer = FreeFile()

        ' FindFirstFile serves only to fetch the time stamps, so the handle is closed at once. A
        ' result of 0 or -1 leaves the previous time fields unchanged.
        dwSearchHandle = FindFirstFile(sPfad, wfd)
        If dwSearchHandle > 0 Then
            FindClose(dwSearchHandle)
            mvarftCreationTimeHighDateTime = wfd.ftCreationTime.dwHighDateTime
            mvarftCreationTimeLowDateTime = wfd.ftCreationTime.dwLowDateTime
            mvarftLastAccessTimeHighDateTime = wfd.ftLastAccessTime.dwHighDateTime
            mvarftLastAccessTimeLowDateTime = wfd.ftLastAccessTime.dwLowDateTime
            mvarftLastWriteTimeHighDateTime = wfd.ftLastWriteTime.dwHighDateTime
            mvarftLastWriteTimeLowDateTime = wfd.ftLastWriteTime.dwLowDateTime
            mvarsFileNameMitPath = sPfad
        End If

        ' Reads the whole file in one go: Space(LOF) sizes a string to the file length and FileGet
        ' fills it from position 1. An empty file yields no entries.
        FileOpen(file, sPfad, OpenMode.Binary, OpenAccess.Read)
        SBZeile = Space(LOF(file))
        FileGet(file, SBZeile, 1)
        FileClose(file)

        'Aktuelle Zeit merken
        mdtAktZeit = DateAndTime.Timer

        ' Split is evaluated once before iterating, so reusing SBZeile for the Akte code below
        ' does not disturb the loop. Blank or whitespace-only lines are skipped.
        For Each stemp As String In Split(SBZeile, vbCrLf)
            sbut = RARuntime.Instance.RAToAnsi(stemp)
            If Len(Trim(sbut)) > 0 Then
                ' Fixed columns, each trimmed: 1-12 and 13-36 form Beschreibung, 37-38 hold the
                ' Akte code, 39-40 the Wiedervorlage code, 41-45 the Kalender code and 56-58 the
                ' BenutzerNummer.
                SBZeile = Trim(Mid(sbut, 37, 2))
                sWIEDERVORLAGENSACHBEARBEITER = Trim(Mid(sbut, 39, 2))
                sTERMINSACHBEARBEITER = Trim(Mid(sbut, 41, 5))
                ' A line is skipped only if all three codes already exist in their roles, even if
                ' they sit in different entries. Example: with entries AA/BB/DD and XX/YY/CC
                ' (Akte/Wiedervorlage/Kalender) loaded, a line AA/BB/CC is skipped, while AA/BB/EE
                ' is added.
                If Not Exists(SBZeile, SachbearbeiterArt.Akte) _
                    Or Not Exists(sTERMINSACHBEARBEITER, SachbearbeiterArt.Kalender) _
                    Or Not Exists(sWIEDERVORLAGENSACHBEARBEITER, SachbearbeiterArt.Wiedervorlage) Then
                    clsSacbearbeiter = New Aktensachbearbeiter
                    With clsSacbearbeiter
                        .SachbearbeiterKürzel = SBZeile
                        ' Puts columns 13-36 first, then a comma and columns 1-12, so "A" in 1-12
                        ' and "B" in 13-36 give "B, A".
                        .Beschreibung = Trim(Mid(sbut, 13, 24)) & ", " & Trim(Left(sbut, 12))
                        .NormalerSachbearbeiter = SBZeile
                        .WiedervorlagenSachbearbeiter = sWIEDERVORLAGENSACHBEARBEITER
                        .KalenderSachbearbeiter = sTERMINSACHBEARBEITER
                        ' Val reads only leading digits and gives 0 for an empty or non-numeric
                        ' field, so "7x" becomes 7.
                        If Len(sbut) > 55 Then
                            .BenutzerNummer = Val(Trim(Mid(sbut, 56, 3)))
                        End If
                    End With
                    Call AddCls(clsSacbearbeiter)
                    clsSacbearbeiter = Nothing
                End If
            End If
        Next

        ' Set only after a full parse, so an error above keeps the previous values for
        ' DatenAktualisieren.
        msPath = sPfad
        mdtGelesenAm = FileDateTime(msPath)

        lese_sachbearbeiter = True
        Exit Function

' Every runtime error after On Error lands here, closes the file number and returns False.
exit_sub:
        FileClose(file)
    End Function
    ''' <summary>
    ''' Re-reads only after a completed read, more than 60 seconds by Timer and a changed
    ''' modification time. Example: after a read at Timer 1000, a call at 1030 does nothing and a
    ''' call at 1070 compares FileDateTime. While the time stamp stays unchanged, mdtAktZeit is not
    ''' renewed, so every later call repeats that file check.
    ''' </summary>
    Friend Function DatenAktualisieren() As Boolean
        If Len(msPath) > 0 Then
            If DateAndTime.Timer - mdtAktZeit > 60 Then
                If mdtGelesenAm <> FileDateTime(msPath) Then
                    lese_sachbearbeiter()
                End If
            End If
        End If
    End Function
End Class
