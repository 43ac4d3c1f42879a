' Window-state snapshot holding position and size as Doubles plus a FormWindowState, with no logic
' of its own. Because the values are Doubles, code restoring a Form must round them to the Integer
' coordinates that Form properties use.
Namespace status

Public Class fensterstatusspeichern

    Private _iFensterPosX As Double
    Public Property FensterPosX() As Double
        Get
            Return _iFensterPosX
        End Get
        Set(ByVal iValue As Double)
            _iFensterPosX = iValue
        End Set
    End Property

    Private _iFensterPosY As Double
    Public Property FensterPosY() As Double
        Get
            Return _iFensterPosY
        End Get
        Set(ByVal iValue As Double)
            _iFensterPosY = iValue
        End Set
    End Property

    Private _iFensterWidth As Double
    Public Property FensterWidth() As Double
        Get
            Return _iFensterWidth
        End Get
        Set(ByVal iValue As Double)
            _iFensterWidth = iValue
        End Set
    End Property

    Private _iFensterHeight As Double
    Public Property FensterHeight() As Double
        Get
            Return _iFensterHeight
        End Get
        Set(ByVal iValue As Double)
            _iFensterHeight = iValue
        End Set
    End Property

    ''' <summary>
    ''' Until set, it holds FormWindowState.Normal, whose value is 0.
    ''' </summary>
    Private _windowState As FormWindowState
    Public Property FensterState() As FormWindowState
        Get
            Return _windowState
        End Get
        Set(ByVal value As FormWindowState)
            _windowState = value
        End Set
    End Property

End Class
End Namespace
