' Stores short letter entries in a string-keyed dictionary, each built from a check flag and its
' letter data text.
Imports System.Collections.Generic

Namespace kurzbrief
Public Class colKurzbriefe
    Inherits Generic.Dictionary(Of String, cKurzBrief)


    Public Overridable Function Add(ByVal bMitScheck As Boolean, ByVal sKurzbriefDaten As String, Optional ByVal sKey As String = Nothing) As cKurzBrief
        Dim neueVoll As New cKurzBrief
        neueVoll.bMitScheck = bMitScheck
        neueVoll.sKurzbriefDaten = sKurzbriefDaten

        ' Len returns 0 for both Nothing and an empty key, so either one takes this branch.
        If Len(sKey) = 0 Then
            MyBase.Add(Nothing, neueVoll)
        Else
            MyBase.Add(sKey, neueVoll)
        End If
        Return neueVoll
    End Function


End Class
End Namespace
