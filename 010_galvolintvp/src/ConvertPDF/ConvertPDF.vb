Imports System.Runtime.InteropServices

Namespace ConvertPDF
''' <remarks>This is for the struct against the GSDLL 
''' The coresponding DLL for windows 7, 8 und 10 (dll 32 and 64 bit)
''' can download under www.ghostscript.com</remarks>
<StructLayout(LayoutKind.Sequential)>
Structure GS_Revision
    ''' <summary>
    ''' Sequential layout maps fields in order onto the native struct, so field order and types must
    ''' stay; both pointers refer to native memory.
    ''' </summary>
    Public strProduct As IntPtr
    Public strCopyright As IntPtr
    Public intRevision As Integer
    Public intRevisionDate As Integer
End Structure 'GS_Revision

Public Structure GhostScriptRevision
    Public ProductInformation As String
    Public CopyrightInformations As String
    Public intRevision As Integer
    Public intRevisionDate As Integer
End Structure

''' <summary>
''' API callback procedure definition
''' </summary>
Public Delegate Function StdioCallBack(handle As IntPtr, strptr As IntPtr, count As Integer) As Integer
End Namespace
