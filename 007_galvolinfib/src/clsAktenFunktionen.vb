''' <summary>
''' Checks and normalizes case numbers of the form number/year, cuts a case number out of a longer
''' text, loads the matching case record and builds a one-line title for it. GetAkteEx first passes
''' its input through ExtraktAktenNummer. On the first call it creates a clsAktenroutinen instance,
''' which later calls reuse. AktenNr, in the same file, splits a case number into number, year and
''' sub-number and orders instances by a single numeric key derived from them.
''' </summary>
Public Class clsAktenFunktionen

    Dim RAMain As Global.galvolin.common.ramain.RARuntime = Global.galvolin.common.ramain.RARuntime.Instance

    ''' <summary>
    ''' Prüft ob ein String eine gültite Aktennummer enthält und formatiert ihn ggf.
    ''' </summary>
    ''' <returns>
    ''' 0 = falsch
    ''' -1 = richtig
    ''' </returns>
    Public Function AktCheck(ByVal NrAkt As String) As Integer
        ' A failing statement is skipped and execution continues with the next one, so the result
        ' stays 0 unless a branch explicitly sets -1.
        On Error Resume Next

        '*** Trennzeichen angleichen 2010-12-16 **
        NrAkt = NrAkt.Replace(".", "/")
        ' Dots and backslashes count as separators too, and repeated slashes collapse, e.g.
        ' "123..10" becomes "123//10" and then "123/10".
        NrAkt = NrAkt.Replace("\", "/")
        While NrAkt.Contains("//")
            NrAkt = NrAkt.Replace("//", "/")
        End While

        ' InStr is 1-based and returns 0 when there is no slash, so s > 1 requires at least one
        ' character before the first slash.
        Dim s As Int32 = InStr(NrAkt, "/")

        If s > 1 Then
            If IsNumeric(Left$(NrAkt, s - 1)) Then
                Dim a&
                a = Val(NrAkt.Substring(0, s - 1))
                Dim c As Int32
                ' Like returns a Boolean and CInt turns True into -1, so c is nonzero exactly when
                ' the text ends in a slash followed by two digits, e.g. "123/10".
                c = CInt(NrAkt Like "*[/]##")
                If 0 = c Then
                    ' The "-#" sub-number suffix is accepted only when the v6_7_1 check passes.
                    ' The "-##" suffix also needs the v7_1_0 check, because the two checks are
                    ' nested.
                    If RAMain.RAbWelcherKonvertierungsStand(Global.galvolin.common.contracts.Konvertierungsstand.v6_7_1) Then
                        c = CInt(NrAkt Like "*[/]##-#")
                        If 0 = c Then
                            If RAMain.RAbWelcherKonvertierungsStand(Global.galvolin.common.contracts.Konvertierungsstand.v7_1_0) Then
                                c = CInt(NrAkt Like "*[/]##-##")
                            End If
                        End If
                    End If
                End If
                ' The number before the slash must lie between 1 and 99999: "123/10" gives -1,
                ' while "0/10" and "100000/10" give 0.
                If 0 < a And a < 100000 And c <> 0 Then
                    AktCheck = -1
                    NrAkt = Format(Val(Left$(NrAkt, s - 1)), "") & Mid$(NrAkt, s)
                Else
                    AktCheck = 0
                End If
            Else
                AktCheck = 0
            End If
        Else
            AktCheck = 0
        End If
    End Function

    Private cAktenroutinen As Global.galvolin.stm.clsAktenroutinen

    Public Function GetAkteEx(ByVal sAktennummer As String, ByRef Akte As Global.galvolin.stm.clsAkte,
                          Optional ByVal wielesen As Global.galvolin.stm.clsAktenroutinen.raEnumlleseart = Global.galvolin.stm.clsAktenroutinen.raEnumlleseart.alles_lesen _
                         ) As Boolean
        ' Only the first word is used. An empty or negative result ends the function early with
        ' its default result False.
        sAktennummer = ExtraktAktenNummer(sAktennummer)
        If Len(sAktennummer) = 0 Then Exit Function
        ' The routines object is created once with AktenDLL_KeinenDatensatzLock set, then kept in
        ' the field for later calls.
        If cAktenroutinen Is Nothing Then
            cAktenroutinen = New Global.galvolin.stm.clsAktenroutinen
            cAktenroutinen.AktenDLL_KeinenDatensatzLock = True
        End If
        Akte = cAktenroutinen.getakte_net(sAktennummer, wielesen, True)
        ' The result is True exactly when getakte_net returned an object.
        GetAkteEx = (Not Akte Is Nothing)
    End Function

    Public Function ExtraktAktenNummer(ByVal sAkte As String) As String
        If sAkte.Length = 0 Then Return String.Empty
        ' Text after the first space is dropped, e.g. "123/10 Kauf" becomes "123/10". A leading
        ' space leaves an empty string, which the next line rejects.
        If sAkte.Contains(" ") Then sAkte = sAkte.Substring(0, sAkte.IndexOf(" ")).Trim
        ' Val reads only the leading number, so "-5/10" gives -5 and is rejected, while "123/10"
        ' gives 123 and passes.
        If Val(sAkte) < 0 Or sAkte.Trim.Length = 0 Then Return String.Empty
        Return sAkte
    End Function

    Public Function MkAktoTitle(aktnr As String, cAkte As Global.galvolin.stm.clsAkte, Optional ByVal sAblageNr As String = "", Optional ByVal bgelöscht As Boolean = False) As String
        Dim Akto As String
        Dim sAktBez As String
        Dim sAktSb As String
        Dim s As String = String.Empty
        ' If a field cannot be read, its statement is skipped and that part of the title stays
        ' empty.
        On Error Resume Next
        sAktSb = cAkte.sAktensachbearbeiter.Trim
        With cAkte
            sAktBez = .sAktenkurzbezeichnung.Trim
            sAktBez = sAktBez.Replace(vbNullChar, String.Empty)
            sAktSb = sAktSb.Replace(vbNullChar, String.Empty)
            ' Precedence: an explicit filing number with today's date wins over the record's
            ' stored filing number and date, which in turn wins over the deleted note. Both filing
            ' variants start on a new, tab-indented line.
            If sAblageNr.Length > 0 Then
                s = vbCrLf & vbTab & "abgelegt am " & Format(Now(), "dd.MM.yy") & ", Ablagenummer: " & sAblageNr
            ElseIf .lAblagenummer > 0 Then
                s = vbCrLf & vbTab & "abgelegt am " & Format(.dtAblagedatum, "dd.MM.yy") & ", Ablagenummer: " & .lAblagenummer
            ElseIf bgelöscht Then
                s = " - gelöscht am " & Format(Now(), "dd.MM.yy")
            End If

            ' Example: aktnr "123/10", clerk "AB", Referat 5, kind "Z", short title "Kauf" gives
            ' "Aktenkonto 123/10/AB/05/Z  Kauf". The Referat is padded to two digits.
            Akto = "Aktenkonto " & aktnr & "/" & sAktSb & "/" & Format(.lReferat, "00")
            If .sAktenArt.Trim.Length > 0 Then Akto = Akto & "/" & .sAktenArt
            Akto = Akto & "  " & sAktBez & s
        End With
        MkAktoTitle = Akto
    End Function

End Class

''' <summary>
''' Wraps a case number string, parses it into its parts when it is assigned, and sorts by the
''' derived key dSortvalue.
''' </summary>
Public NotInheritable Class AktenNr

    Implements IComparable


    Public Sub New(sAktenNr As String)
        Me.sAktenNr = sAktenNr
    End Sub

    Dim _sAktenNr As String = String.Empty


    Public Property sAktenNr As String
        Get
            Return _sAktenNr
        End Get
        Set(value As String)
            ' The part before the slash is read with its sign, so "-5/10" gives number -5. The
            ' leading minus is then removed so that IndexOf("-") finds the sub-number separator.
            _sAktenNr = value
            If value.Contains("/") Then
                _iNummer = Integer.Parse(value.Substring(0, value.IndexOf("/")))
                If value.Substring(0, 1) = "-" Then
                    value = value.Substring(1)
                End If
                If value.Contains("-") Then
                    ' If the year or sub-number is malformed, the parse error is swallowed, and
                    ' those fields keep whatever values they held before.
                    Try

                        _iJahrgang = Integer.Parse(value.Substring(value.IndexOf("/") + 1, value.IndexOf("-") - (value.IndexOf("/") + 1)))
                        _iUnterakte = Integer.Parse(value.Substring(value.IndexOf("-") + 1))
                    Catch ex As Exception

                    End Try

                Else
                    _iJahrgang = Integer.Parse(value.Substring(value.IndexOf("/") + 1))
                End If
                ' Two-digit years below 50 fall in the 2000s and all others in the 1900s, e.g.
                ' "10" becomes 2010 and "99" becomes 1999.
                _iJahrgang += If(_iJahrgang < 50, 2000, 1900)
            End If
            ' The key orders by year, then number, then sub-number. "123/10-2" gives 2010 *
            ' 1000000 + 123 + 0.02 = 2010000123.02. Sub-numbers below 100 stay between consecutive
            ' numbers.
            _dSortvalue = _iJahrgang * 1000000.0 + _iNummer + _iUnterakte / 100
        End Set
    End Property


    Dim _iNummer As Integer
    Dim _iJahrgang As Integer
    Dim _iUnterakte As Integer
    Dim _dSortvalue As Double

    ''' <summary>
    ''' Setting iNummer, iJahrgang or iUnterakte directly does not recompute dSortvalue; only
    ''' assigning sAktenNr does.
    ''' </summary>
    Public Property iNummer As Integer
        Get
            Return _iNummer
        End Get
        Set(value As Integer)
            _iNummer = value
        End Set
    End Property

    Public Property iJahrgang As Integer
        Get
            Return _iJahrgang
        End Get
        Set(value As Integer)
            _iJahrgang = value
        End Set
    End Property

    Public Property iUnterakte As Integer
        Get
            Return _iUnterakte
        End Get
        Set(value As Integer)
            _iUnterakte = value
        End Set
    End Property

    Public Property dSortvalue As Double
        Get
            Return _dSortvalue
        End Get
        Set(value As Double)
            _dSortvalue = value
        End Set
    End Property

    ''' <summary>
    ''' Comparison uses only dSortvalue. An argument that is not an AktenNr fails the DirectCast.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Return _dSortvalue.CompareTo(DirectCast(obj, AktenNr).dSortvalue)
    End Function
End Class
