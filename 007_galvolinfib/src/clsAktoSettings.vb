' Loads and stores the display settings of the file account view: the grey tone of alternating
' rows, whether the printer font is used, whether the advance balance is shown separately, and the
' sign used for value changes. The grey tone and the printer-font flag are per-user profile
' entries in two INI files, while the other two live in program data entries 642 and 121, read
' through the shared RARuntime instance. Read_AktoSetting_Display and Save_AktoSetting_Display are
' inverses and store the grey tone as 380 minus the slider value.
Option Strict Off
Option Explicit On
Imports galvolin.common.ramain

Public Class clsAktoSettings
    Private cRAmain As galvolin.common.ramain.RARuntime = RARuntime.Instance

#Region "MEMBERS"
    Public Const AKBUCHINI As String = "raakbuch.ini"
    Private Const FIBUINI As String = "rafibu.ini"
    Private _AlternateColor As System.Drawing.Color
    Private _AlternateColorSlider As Integer
    Private _IsVorschusssaldo_Extra As Boolean = False
    Private _AktoDisplay_HowPrint As Boolean = False
    Private _Sign_ForValuechange As String
#End Region

#Region "PROPERTIES"
    Public Property AlternateColor() As System.Drawing.Color
        Get
            Dim x As Integer
            ' The colour is recomputed from the profile on every read. x is 380 minus the stored
            ' value, and 380 - x gives the stored value back, so a stored 220 yields grey 220,
            ' 220, 220; FromArgb throws for a result above 255. The default here uses / with CInt
            ' rounding, while Read_AktoSetting_Display uses \ and truncates.
            x = 380 - System.Math.Abs(CInt(cRAmain.RAGetProfile(cRAmain.RABenutzer.lNummer.ToString, "Zebralook_Graustufen_RGB", CInt(cRAmain.RAOddBackColor / 65536).ToString, AKBUCHINI)))
            _AlternateColor = System.Drawing.Color.FromArgb(380 - x, 380 - x, 380 - x)
            Return _AlternateColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _AlternateColor = value
        End Set
    End Property

    Public Property AlternateColorSlider() As Integer
        Get
            Return _AlternateColorSlider
        End Get
        Set(ByVal value As Integer)
            _AlternateColorSlider = value
        End Set
    End Property

    Public Property IsVorschusssaldo_Extra() As Boolean
        Get
            Return _IsVorschusssaldo_Extra
        End Get
        Set(value As Boolean)
            _IsVorschusssaldo_Extra = value
        End Set
    End Property

    Public Property AktoDisplay_HowPrint() As Boolean
        Get
            Return _AktoDisplay_HowPrint
        End Get
        Set(value As Boolean)
            _AktoDisplay_HowPrint = value
        End Set
    End Property

    Public Property Sign_ForValuechange() As String
        Get
            Return _Sign_ForValuechange
        End Get
        Set(value As String)
            _Sign_ForValuechange = value
        End Set
    End Property
#End Region

#Region "PUBLIC FUNCTIONS"
    Public Function Read_AktoSetting_Display() As Boolean
        Try
            Dim Color As String = cRAmain.RAGetProfile(cRAmain.RABenutzer.lNummer.ToString, "Zebralook_Graustufen_RGB", CInt(cRAmain.RAOddBackColor \ 65536).ToString, AKBUCHINI)
            ' The slider is 380 minus the stored value and the colour is 380 minus the slider, so
            ' stored 220 gives slider 160 and colour 220. A non-numeric entry makes Integer.Parse
            ' throw, and the catch then skips all later settings.
            Me.AlternateColorSlider = 380 - Math.Abs(Integer.Parse(Color))
            Me._AlternateColor = System.Drawing.Color.FromArgb(380 - Me.AlternateColorSlider, 380 - Me.AlternateColorSlider, 380 - Me.AlternateColorSlider)
            Me.AktoDisplay_HowPrint = cRAmain.RAGetProfileBoolean(cRAmain.RABenutzer.lNummer, "PrinterFont", False, FIBUINI)
            ' The advance-balance flag is the presence of the letter B anywhere in entry 642.
            Me.IsVorschusssaldo_Extra = cRAmain.get_RADat(642).Contains("B")
            Me.Sign_ForValuechange = cRAmain.get_RADat(121)
        Catch ex As Exception

        End Try
        ' Returns True even when reading failed part way.
        Return True
    End Function

    Public Function Save_AktoSetting_Display() As Boolean
        Try
            ' Writes 380 minus the slider, the inverse of the computation in
            ' Read_AktoSetting_Display.
            cRAmain.RAPutProfile(cRAmain.RABenutzer.lNummer.ToString, "Zebralook_Graustufen_RGB", CStr(380 - Me.AlternateColorSlider), AKBUCHINI)
            cRAmain.RAPutProfileBoolean(cRAmain.RABenutzer.lNummer, "PrinterFont", Me.AktoDisplay_HowPrint, FIBUINI)
            ' The data entry is rewritten only when the B flag differs from the setting; removal
            ' drops every B in the entry.
            If Me.IsVorschusssaldo_Extra = True AndAlso cRAmain.get_RADat(642).Contains("B") = False Then
                cRAmain.RAWriteDatDollarEx(642, cRAmain.get_RADat(642) & "B")
            ElseIf Me.IsVorschusssaldo_Extra = False AndAlso cRAmain.get_RADat(642).Contains("B") Then
                cRAmain.RAWriteDatDollarEx(642, Replace(cRAmain.get_RADat(642), "B", ""))
            End If
            cRAmain.RAWriteDatDollarEx(121, Me.Sign_ForValuechange)
        Catch ex As Exception

        End Try
        Return True
    End Function
#End Region

End Class
