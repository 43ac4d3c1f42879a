Imports System.Runtime.InteropServices

''' <summary>Four bytes read as signed or unsigned Integer (the halves of DWord).</summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure UnionInt32
    <FieldOffset(0)>
    Public IntValue As Integer
    <FieldOffset(0)>
    Public UIntValue As UInteger
End Structure
