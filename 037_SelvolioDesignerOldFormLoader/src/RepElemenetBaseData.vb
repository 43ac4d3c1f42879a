' Holds the position, size, font and text settings of one report element, mostly as public fields
' that other code reads and writes directly. The Type and VarType setters recompute FixedWidth and
' FixedHeight. The Bottom and Right setters read those flags to decide whether to move or to
' resize, so the flags must be settled before edges are assigned. Option Compare Text makes the
' string comparisons in this class case-insensitive.
Option Compare Text

Public Class RepElemenetBaseData
    Implements ICloneable


    '----------------------------------
    '-----------------------------------------------------------------------
    Protected _type As enumType = enumType.Variable
    Protected _varType As enumVarType = enumVarType.String     'Art

    Protected m_enabled As Boolean = False
    Protected m_adapted_angle As Single = 0
    ''' <summary>
    ''' Both flags start True because field initializers bypass the Type setter; assigning Type =
    ''' Variable explicitly would make FixedWidth False.
    ''' </summary>
    Public FixedWidth As Boolean = True
    Public FixedHeight As Boolean = True

    '...................................
    Public Top As Double = 0
    Public Left As Double = 0
    Public Width As Double = 0
    Public Height As Double = 0


    Public VarName As String = ""

    Private _text As String = "" 'Altert
    Public Angle As Single = 0 'Winkel 0 default
    Public FontFamily As String = "Arial"
    Public FontSize As Double = 9
    Public FontStyle As FontStyle = FontStyle.Regular
    Public DoubleUnderLine As Boolean
    Public Caps As Boolean = False
    Public ZLNA As Double = 0
    Public ZLNH As Double = 0
    Public LwCh As Double = 0
    Public LineH As Double = 0
    Public DfFlg As Integer = 0     'Flg obere Unterlinie
    Public Alignment As Integer = 0

    Public BottomLineWidth As Integer = 0
    Public Specials As String 'Spezialeigenschaften ("T1:3;T2:1")
    Public Format As String 'Format z.B für Datum D3M (12.Januar)
    '...................................


    Public Tag As Object
    Public iDummy As Integer
    Public sDummy As String

    '**********************************************************
    'für rectangle und Kreis
    Public P0 As System.Windows.Point 'AbsolutePosition=TopLeft
    Public P1 As System.Windows.Point 'Bottom right
    '**********************************************************

    Public Rahmen As Boolean = False
    Public Grau As Integer = 0

    Public TabIndex As Integer

    Public Overridable Property [Type] As enumType
        Get
            Return _type
        End Get
        Set
            _type = Value
            ' Only Text, Variable, LineHoriz and CheckBox get a fixed height, and only LineVert
            ' and CheckBox a fixed width; e.g. Type = LineVert gives FixedHeight False and
            ' FixedWidth True.
            FixedHeight = _type = enumType.Text OrElse _type = enumType.Variable OrElse _type = enumType.LineHoriz OrElse _type = enumType.CheckBox
            FixedWidth = _type = enumType.LineVert OrElse _type = enumType.CheckBox
        End Set
    End Property
    Public Overridable Property VarType As enumVarType
        Get
            Return _varType
        End Get
        Set(ByVal value As enumVarType)
            _varType = value
            ' This overwrites both flags the Type setter derived, so whichever of Type or VarType
            ' is assigned last decides them; e.g. Type = Text followed by VarType = String leaves
            ' both False.
            FixedHeight = _varType = enumVarType.CheckBox
            FixedWidth = _varType = enumVarType.CheckBox
        End Set
    End Property

    Public Overridable Property Text As String
        Get
            Return Me._text
        End Get
        Set
            ' Under Option Compare Text this test ignores case, so assigning "ABC" over "abc"
            ' keeps the old spelling.
            If _text <> Value Then
                _text = Value
            End If
        End Set
    End Property

    Public Property TextRuns As Object
        Get
            Return _TextRuns
        End Get
        Set(ByVal value As Object)
            _TextRuns = value
        End Set
    End Property

    Private _TextRuns As Object
    Public Overridable Property Enabled As Boolean
        Get
            Return m_enabled
        End Get
        Set(ByVal value As Boolean)
            If (m_enabled <> value) Then
                m_enabled = value
            End If
        End Set
    End Property

    'Position Hilfsvariablen
    Public Property Bottom() As Double
        Get
            Return Top + Height
        End Get
        Set(ByVal value As Double)
            ' A fixed height moves the element instead of resizing it: with Top 10 and Height 5,
            ' setting Bottom 20 gives Top 15 if fixed, otherwise Height 10.
            If Me.FixedHeight Then
                Me.Top = value - Me.Height
            Else
                Me.Height = value - Me.Top
            End If
        End Set
    End Property

    Public Property Right() As Double
        Get
            Return Left + Width
        End Get
        Set(ByVal value As Double)
            ' Same rule horizontally: with Left 2 and Width 3, setting Right 10 gives Left 7 if
            ' fixed, otherwise Width 8.
            If Me.FixedWidth Then
                Me.Left = value - Me.Width
            Else
                Me.Width = value - Me.Left
            End If
        End Set
    End Property


    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone makes a shallow copy, so the clone shares the same Tag and TextRuns
        ' objects, while value fields such as Top and P0 are copied.
        Return MemberwiseClone()
    End Function
End Class
