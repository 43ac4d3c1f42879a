' Places a 64-bit Long and two 32-bit halves on the same bytes through explicit layout, so two
' halves can be joined into a Long, or a Long split, without any shifting. The ToLong overloads
' write both halves and read Long back, and FromLong does the reverse.
Namespace Data
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)>
Public Structure DWord
    ''' <summary>
    ''' HiWord starts at byte 4 while Long spans bytes 0 to 7, so which half of Long each word maps
    ''' to follows the platform's byte order.
    ''' </summary>
    <System.Runtime.InteropServices.FieldOffset(0)>
    Public LowWord As UnionInt32
    <System.Runtime.InteropServices.FieldOffset(4)>
    Public HiWord As UnionInt32
    <System.Runtime.InteropServices.FieldOffset(0)>
    Public [Long] As Long

    Public Shared Function FromLong(value As Long) As DWord
        Dim dw As DWord = New DWord()
        dw.Long = value
        Return dw
    End Function

    Public Shared Function ToLong(lowWord As UInteger, hiWord As UInteger) As Long
        Dim dw As DWord = New DWord()
        dw.LowWord.UIntValue = lowWord
        dw.HiWord.UIntValue = hiWord
        Return dw.Long
    End Function

    Public Shared Function ToLong(lowWord As Integer, hiWord As Integer) As Long
        Dim dw As DWord = New DWord()
        dw.LowWord.IntValue = lowWord
        dw.HiWord.IntValue = hiWord
        Return dw.Long
    End Function

    Public Shared Function ToLong(dw As DWord) As Long
        Return dw.Long
    End Function
End Structure
End Namespace
