' Copies a Windows Forms control by serializing it into an in-memory binary stream and
' deserializing a new instance from those bytes.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.Serialization.Formatters.Binary

Public Class CloneControl


    ' Clone any control with its events and properties.
    ' Usage: buttonClone = Clone(button1)
    '        buttonClone.Left = button1.Left + button1.Width + 5
    '	     Me.Controls.Add(buttonClone)

    Public Shared Function Clone(oCtrl As Control) As Control
        Dim ms As MemoryStream = Nothing
        Dim bf As BinaryFormatter = Nothing
        Dim controlClone As Control = Nothing
        Try
            ms = New MemoryStream()
            bf = New BinaryFormatter()
            bf.Serialize(ms, oCtrl)
            ' The stream position is at the end after writing, so it must be rewound before
            ' Deserialize can read the bytes back.
            ms.Seek(0, SeekOrigin.Begin)
            controlClone = DirectCast(bf.Deserialize(ms), Control)
        Catch ex As Exception
            ' Any failure in serializing, deserializing or the cast is reported with Err.Number;
            ' if GenerateError returns, controlClone is still Nothing and the caller receives
            ' Nothing.
            Call BE_Lib.GenerateError(Err.Number, "CloneControl.Clone")
        End Try
        ' This cleanup runs after the Try block, so the stream is closed whether or not cloning
        ' succeeded.
        If ms IsNot Nothing Then
            ms.Close()
            ms.Dispose()
        End If
        If bf IsNot Nothing Then
            bf = Nothing
        End If
        Return controlClone
    End Function

End Class
