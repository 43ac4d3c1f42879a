' Collects captured errors as a serializable list of clsError records, built one at a time through
' Addcls.
Imports System.Runtime.CompilerServices
<Serializable()> Public Class colError
    Inherits List(Of clsError)

    Public Function Addcls(ErrorObject As ErrObject, sProgrammfunktion As String, lZeilennummer As Integer) As clsError
        Dim cls As New clsError

        cls.ErrorObject = ErrorObject

        ' Copies the values at call time. A Nothing ErrorObject throws here, before any record is
        ' added to the list.
        cls.Description = ErrorObject.Description
        cls.HelpContext = ErrorObject.HelpContext
        cls.HelpFile = ErrorObject.HelpFile
        cls.LastDllError = ErrorObject.LastDllError
        cls.Number = ErrorObject.Number
        cls.Source = ErrorObject.Source

        cls.sProgrammfunktion = sProgrammfunktion
        cls.lZeilennummer = lZeilennummer

        Add(cls)

        Return cls
    End Function

End Class
