Option Explicit On
Imports galvolin.common

''' <summary>
''' Plain public-field record with no validation. Fields default to 0 and Nothing.
''' </summary>
Public Class RAclsLockDat

    ' Von wem, wievielmal, welcher Type, Where
    Public lBenutzerNr As Integer
    Public lWieOft As Integer
    Public lTask As Integer
    Public lWo As Integer

    Public sGebuehrenumsatz As String
End Class
