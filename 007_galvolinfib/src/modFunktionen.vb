Imports galvolin.common.ramain

Public Module modFunktionen

#Region "Funktionen:  toStringN2 / toStringN2Währung / toStringN2Ohne0 / toStringDatum / RundeKaufm "

    ''' <summary>
    ''' Formatiert den Parameter in die Form: 0.00
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Function toStringN2(ByVal betrag As Decimal) As String
        ' N2 follows the current culture, so 1234.5 gives "1.234,50" under German settings and
        ' "1,234.50" under US settings.
        Return betrag.ToString("N2")
    End Function

    ''' <summary>
    ''' Formatiert den Parameter in die Form:  0.00
    ''' </summary>
    Function toStringN2(ByVal betrag As Double) As String
        Return betrag.ToString("N2")
    End Function

    ''' <summary>
    ''' Formatiert den Parameter in die Form: 0.00 € 
    ''' </summary>
    Function toStringN2Währung(ByVal betrag As Decimal) As String
        Return toStringN2(betrag) + RARuntime.Instance.RABenutzer.sEuroZeichen
    End Function

    ''' <summary>
    ''' Formatiert den Parameter in die Form: 0.00 (Keine Null)
    ''' </summary>
    Function toStringN2Ohne0(ByVal betrag As Decimal) As String
        ' Only an exact zero is blanked, so 0.004 still shows as "0.00".
        If betrag = 0 Then
            Return ""
        Else
            Return toStringN2(betrag)
        End If
    End Function

    ''' <summary>
    ''' Formatiert den Parameter in die Form: dd.MM.yyyy
    ''' </summary>
    Function toStringDatum(ByVal dtDatum As Date) As String
        ' Dots in this format are literal, so they stay the same under every culture.
        Return dtDatum.ToString("dd.MM.yyyy")
    End Function

    ''' <summary>
    ''' Rundet kaufmännisch auf zwei Stellen nach dem Komma
    ''' </summary>
    Function RundeKaufm(ByVal betrag As Decimal) As Decimal
        ' Rounding goes through Double, which keeps only about 15 significant digits, so very
        ' large or very fine amounts may change before they are rounded.
        Return CDec(RARuntime.Instance.RARundeKaufm(CDbl(betrag)))
    End Function


#End Region

#Region "Accessor names of RARuntime's indexed properties, as the files call them"
    <System.Runtime.CompilerServices.Extension()>
    Function get_RADat(ByVal rt As RARuntime, ByVal lIndex As Integer) As String
        Return rt.RADat(lIndex)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Function get_RAFileExist(ByVal rt As RARuntime, ByVal sPath As String) As Integer
        Return rt.RAFileExist(sPath)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Function get_RADirExist(ByVal rt As RARuntime, ByVal sPath As String) As Integer
        Return rt.RADirExist(sPath)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Function finanzbuchhaltung(ByVal rt As RARuntime) As Finanzbuchhaltung
        Return New Finanzbuchhaltung
    End Function
#End Region

    <System.Runtime.CompilerServices.Extension()>
    Function ConvertToString(ByVal sText As String) As String
        Return If(sText, String.Empty)
    End Function


End Module
