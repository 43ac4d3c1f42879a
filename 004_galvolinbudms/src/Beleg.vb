' Holds small helper types used by the document management code. EABenutzer is an immutable record
' of a user's number, name, clerk, abbreviation and active flag, with null texts replaced by empty
' strings. MyWaitCursor switches a control to the wait cursor when it is created and puts the
' earlier cursor back when it is disposed, so it is meant to wrap a block in Using. TextConversion
' converts between plain text and rich text through a temporary RichTextBox, and reads a rich text
' file as plain text through a temporary converted file.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices

Imports galvolin.common.extneeded
Imports galvolin.common.out
Imports ra.ewf.Common
Friend Class EABenutzer

    Private m_BenutzerName As String = String.Empty
    Private m_Sachbearbeiter As String = String.Empty
    Private m_Kuerzel As String = String.Empty
    ''' <summary>
    ''' Starts at -1, but both constructors overwrite it, so a built instance always holds a
    ''' non-negative number.
    ''' </summary>
    Private m_BenutzerNummer As Short = -1
    ''' <summary>
    ''' Defaults to True, so users made with the four-argument constructor count as active.
    ''' </summary>
    Private m_bActive As Boolean = True

    Sub New(ByVal BenutzerNummer As Short, ByVal Name As String, ByVal Sachbearbeiter As String, ByVal Kuerzel As String)
        MyBase.New()
        ' Negative numbers are stored as positive, e.g. -5 becomes 5; Short.MinValue has no
        ' positive Short and makes Math.Abs throw an OverflowException.
        m_BenutzerNummer = System.Math.Abs(BenutzerNummer)
        '-> if parameter is null use empty string
        If Name IsNot Nothing Then m_BenutzerName = Name
        If Sachbearbeiter IsNot Nothing Then m_Sachbearbeiter = Sachbearbeiter
        If Kuerzel IsNot Nothing Then m_Kuerzel = Kuerzel
    End Sub

    ReadOnly Property Name As String
        Get
            Name = Me.m_BenutzerName
        End Get
    End Property
    ReadOnly Property BenutzerNummer As Short
        Get
            BenutzerNummer = Me.m_BenutzerNummer
        End Get
    End Property
    ReadOnly Property SB As String
        Get
            SB = Me.m_Sachbearbeiter
        End Get
    End Property
    ReadOnly Property Kuerzel As String
        Get
            Kuerzel = Me.m_Kuerzel
        End Get
    End Property

    ''' <summary>
    ''' Same as the four-argument constructor, but it also sets the active flag instead of keeping
    ''' the default True.
    ''' </summary>
    Sub New(ByVal BenutzerNummer As Short, ByVal Name As String, ByVal Sachbearbeiter As String, ByVal Kuerzel As String, ByVal isActive As Boolean)
        MyBase.New()
        m_BenutzerNummer = System.Math.Abs(BenutzerNummer)
        '-> if parameter is null use empty string
        If Name IsNot Nothing Then m_BenutzerName = Name
        If Sachbearbeiter IsNot Nothing Then m_Sachbearbeiter = Sachbearbeiter
        If Kuerzel IsNot Nothing Then m_Kuerzel = Kuerzel
        m_bActive = isActive
    End Sub

    ReadOnly Property IsActive As Boolean
        Get
            IsActive = Me.m_bActive
        End Get
    End Property
End Class

Friend Class MyWaitCursor
    Implements IDisposable

    ''' <summary>
    ''' Holds the cursor to restore; it keeps Cursors.Default if no control was given.
    ''' </summary>
    Private MousePointer As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Default

    Private m_Control As System.Windows.Forms.Control = Nothing

    ' Um Doppelaufrufe zu erkennen
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' A Nothing control is accepted: no cursor changes, and Dispose then has nothing to restore.
    ''' </summary>
    Public Sub New(ByVal c As System.Windows.Forms.Control)
        If c IsNot Nothing Then
            'Mauszeiger ermitteln
            MousePointer = c.Cursor
            'setze Wait-Mauszeiger
            c.Cursor = System.Windows.Forms.Cursors.WaitCursor
            'Store this for possible restore in Dispose()...
            m_Control = c
        End If
    End Sub
    'Hinzugefügt, um Dispose ein Finalizer hinzuzufuegen
    Protected Overrides Sub Finalize()
        Dispose(True)
        MyBase.Finalize()
    End Sub
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                'restore current control´s cursor
                If m_Control IsNot Nothing Then
                    m_Control.Cursor = MousePointer
                End If
                ' Dropping the reference makes any later Dispose call a no-op for the control.
                m_Control = Nothing
            End If
        End If
        ' Set outside the disposing branch, so the object counts as disposed after the first call
        ' in either mode.
        Me.disposedValue = True
    End Sub

#Region "IDisposable Support"
    ' Diese Routine wird von Visual Basic hinzugefügt, um Dispose korrekt zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Skips the finalizer, because the cursor has already been restored.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

Public Class TextConversion
    Public Shared Function TextToRTF(ByVal sText As String) As String
        'convert unformatted text to rich text
        Using rtfBox As RichTextBox = New RichTextBox()
            rtfBox.Text = sText
            TextToRTF = rtfBox.Rtf
        End Using
    End Function
    Public Shared Function RTFtoText(ByVal sRTFText As String) As String
        'convert rich text formatted text to plain text
        Using rtfBox As RichTextBox = New RichTextBox()
            rtfBox.Rtf = sRTFText
            RTFtoText = rtfBox.Text
        End Using
    End Function
    Public Shared Function RTFFileToText(ByVal sFilename As String) As String
        'convert rich text formatted file to plain text
        RTFFileToText = String.Empty
        Using convert As New galvolin.common.out.FileConversion
            ' The converter writes a text version to a new file and returns its path.
            Dim sTextFile As String = convert.ConvertTextTo(sFilename, galvolin.common.out.StreamType.Text)
            ' If no converted file exists, the function returns the empty string set above.
            If File.Exists(sTextFile) Then
                ' Finally deletes the temporary file even when reading it throws.
                Try
                    RTFFileToText = File.ReadAllText(sTextFile)
                Finally
                    'delete temp file
                    File.Delete(sTextFile)
                End Try
            End If
        End Using
    End Function
End Class
