' Declares a contract for setting and reading string conversion options by string key.
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace FileConversionTypes
    Public Interface IExtendedFileConversionOptions

        Sub setParameter(sKey As String, sValue As String)

        Function getParameter(sKey As String) As String

    End Interface
End Namespace
