''' <summary>
''' Loads the calculation parameters and publishes them as module-level globals.
''' InitialisiereEVariablen reads VAT, euro factor and reduction percentage through LeseDatDollar.
''' It derives the e() entries and gdKuerzungNeueBL from them and treats gdKuerzungNeueBL = 0 as the
''' sign that loading has not finished.
''' </summary>
Module LeseParameter

    Private sDat2 As String = Nothing
    Private sDat243 As String
    Private lDat51 As Integer
    Public e(30) As Double

    Public gdKuerzungNeueBL As Double
    Public gsDezimaltrenner As String
    Public gdMindestWertGebu As Double

    Private Function GibUserDezimaltrenner() As String
        Dim cultUser As System.Globalization.CultureInfo
        cultUser = System.Globalization.CultureInfo.CurrentCulture
        ' Returns the currency separator of the current culture, not its number separator.
        Return cultUser.NumberFormat().CurrencyDecimalSeparator
    End Function


    Public Sub InitialisiereEVariablen(ByVal oRAMain As common.ramain.RARuntime)

        ' Skipped once a factor has been stored, so the runtime is read only until that happens.
        If gdKuerzungNeueBL = 0 Then
            If LeseDatDollar(oRAMain) = False AndAlso String.IsNullOrEmpty(sDat2) = True Then
                sDat2 = "16"
                If sDat243 = "" Then
                    sDat243 = "1.95583"
                End If
                ' Exit Sub returns before e() and gdKuerzungNeueBL are set; the factor stays 0, so
                ' the next call enters this block again.
                lDat51 = Val(InputBox("Es werden die folgenden Werte verwendet:" & vbCr & "Euro-Faktor: " & sDat243 & vbCr & "Mehrwertsteuer: " & sDat2 & "%" & vbCr & vbCr & "Bitte geben Sie die Kürzung für neue Länder an:" & vbCr & "(0,10 oder 20):", "TKalk - Fehler beim Einlesen der Parameter", "10"))
                Exit Sub
            End If
            e(24) = Val(sDat243)
            e(22) = Val(sDat2)
            ' VAT as a fraction: 16 gives 0.16.
            e(23) = e(22) / 100
            If lDat51 > 0 Then
                ' Percentage to factor: 10 gives 0.9 and 20 gives 0.8; 0 or less means no
                ' reduction.
                gdKuerzungNeueBL = (100 - lDat51) / 100
            Else
                gdKuerzungNeueBL = 1
            End If
        End If

        gdMindestWertGebu = 10
        gsDezimaltrenner = GibUserDezimaltrenner()
    End Sub

    Private Function LeseDatDollar(ByVal oRAMain As common.ramain.RARuntime) As Boolean

        LeseDatDollar = False

        Try
            oRAMain.RAReadPlatz_Benutzerini()
            sDat2 = oRAMain.RADatDollar(2)
            ' Non-numeric or out-of-range text becomes 0 through StringToInt.
            lDat51 = Val(StringToInt(oRAMain.RADatDollar(51)))
            sDat243 = oRAMain.RADatDollar(243)
            ' Reached only if every read succeeded; after an exception, fields read before it keep
            ' their new values.
            LeseDatDollar = True
        Catch

        End Try
    End Function

    Private Function StringToInt(ByVal sdummy As String) As Integer
        Dim daDummy As Double
        Try
            ' Val takes the leading number of the string and Int floors it. Values outside the
            ' Int32 range return 0 instead of failing in CInt.
            daDummy = Int(Val(sdummy))
            If daDummy >= Int32.MinValue AndAlso daDummy <= Int32.MaxValue Then
                Return CInt(daDummy)
            Else
                Return 0
            End If
        Catch
            StringToInt = 0
        End Try
    End Function

End Module
