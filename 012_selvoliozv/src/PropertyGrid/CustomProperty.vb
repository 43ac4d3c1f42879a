' Stores one row for the grid: a fixed category, name, description and visibility, plus a value
' that records when it was set.
Namespace PropertyGrid
    Public Class CustomProperty
        Private _Value As Object

        Public ReadOnly Category As String
        Public ReadOnly Description As String
        Public ReadOnly Name As String

        Public Property Value() As Object
            Set(ByVal value As Object)
                _Value = value
                ' Set on every assignment, even when the same value is written again. The
                ' constructor writes _Value directly, so a new property starts unchanged.
                Me.Changed = True
            End Set
            Get
                Return _Value
            End Get
        End Property

        Public Changed As Boolean
        ''' <summary>
        ''' Unlike the other descriptive fields, ReadOnly and Changed can still be written after
        ''' construction.
        ''' </summary>
        Public [ReadOnly] As Boolean

        ''' <summary>
        ''' Ist die Eigenschaft mit einem Sichtbarkeitsflag versehen, ist der 
        ''' Property Grid Browser im Kontext zuständig, um Felder ein- oder 
        ''' auszublenden.
        ''' </summary>
        Public ReadOnly Visible As Boolean

        Public Sub New(ByVal category As String, ByVal name As String, ByVal value As Object, ByVal description As String, ByVal [readOnly] As Boolean, ByVal visible As Boolean)
            Me.Category = category
            Me.Name = name
            Me.Description = description
            Me._Value = value
            Me.[ReadOnly] = [readOnly]
            Me.Visible = visible
        End Sub
    End Class
End Namespace
