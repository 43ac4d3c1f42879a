' Clips a Windows Forms control to a regular polygon by placing vertices on an ellipse around its
' centre and setting the path as the control's Region.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms


Namespace Core

    Public Module ShapedControls

        Public Const Pi As Double = 3.141592653589793
        ''' <summary>
        ''' Degrees per radian, about 57.3; dividing an angle in degrees by it gives radians.
        ''' </summary>
        Public Const DegreesToRadians As Double = 180.0 / Pi

        Public Sub Shape(ctrl As Control, Optional ByVal NumberOfSides As Integer = 3, Optional OffsetAngleInDegrees As Double = 0)

            If NumberOfSides < 3 Then Throw New Exception("Number of sides can only be 3 or more.")

            Dim OffsetAngle = OffsetAngleInDegrees / DegreesToRadians
            Dim CtrlHeight = ctrl.Height \ 2
            Dim CtrlWidth = ctrl.Width \ 2

            Dim X As Integer
            Dim Y As Integer

            Dim XF As Double
            Dim YF As Double

            Dim Pth As New GraphicsPath

            ' Floating-point steps may overshoot the end value, so the vertex repeating the start
            ' may be skipped; CloseFigure closes the polygon either way.
            For Theta As Double = OffsetAngle To 2 * Pi + OffsetAngle Step (2 * Pi / NumberOfSides)

                XF = CtrlWidth * Math.Cos(Theta) + CtrlWidth
                YF = CtrlHeight * Math.Sin(Theta) + CtrlHeight

                X = Int(XF)
                Y = Int(YF)

                ' A zero-length line adds just one vertex.
                Pth.AddLine(New Point(X, Y), New Point(X, Y))

            Next

            Pth.CloseFigure()

            ctrl.Region = New Region(Pth)

            Pth.Dispose()

        End Sub

    End Module


End Namespace
