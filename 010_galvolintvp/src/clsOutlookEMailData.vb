' Holds one outgoing mail: addresses, subject, flags, attachment paths and body file path. Its
' public fields are what the XML serializer in clsEMailExtern writes and reads.
Imports System.IO.Path
Imports System.IO.StringReader
Imports galvolin.bu
Imports galvolin.common
Imports galvolin.common.contracts

Public Class clsOutlookEMailData

    Public sTo As String
    Public sCC As String
    Public sBCC As String
    Public sFrom As String
    Public sBetreff As String
    Public bDirekt As Boolean
    Public bDeleteAtts As Boolean
    Public arrAtt() As String = Nothing
    Public sBodyFile As String
    Public iHandle As Integer

End Class
