Imports System.Windows
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

''' <summary>
''' Dieses Schnittstellenobjekt sorgt dafür, dass Windows-Dialoge sowohl im .NET-Umfeld als auch im 
''' VB6-Framework angezeigt und aufgerufen werden können.
''' </summary>
<ComClass(RADialogsCom.ClassId, RADialogsCom.InterfaceId, RADialogsCom.EventsId)> <ComVisible(True)>
Public Class RADialogsCom

    ''' <summary>
    ''' COM creates instances through this parameterless constructor. The registration made here is
    ''' not removed, and the Add/Remove pairs around each dialog take away only their own
    ''' registration.
    ''' </summary>
    Public Sub New()
        AssemblyResolver.Instance.AddResolveHandler()
    End Sub

    ''' <summary>
    ''' Um nur nonvisuale Eigenschaften / Payloads übertragen zu können, wird die Klasse mit einer Guid definiert
    ''' </summary>
    Public Const ClassId As String = "599b3244-a89a-4e5c-9bf8-5759b46b1250"

    ''' <summary>
    ''' Eingesetzt für Drittfunktionen
    ''' </summary>
    Public Const InterfaceId As String = "a66ac230-f140-4a4d-a390-c132f1b8f937"

    ''' <summary>
    ''' Die letzte Guid ist leer
    ''' </summary>
    Public Const EventsId As String = "9fbbacc1-183b-4358-87ad-91cf4f59b358"

    ''' <summary>
    ''' Wird ein Lambda-Ausdruck übermittelt, dann kann direkt das erste Argument möglich sein, den möglichen LinkClick-Betreff zu untersuchen. 
    ''' </summary>
    Private Delegate Sub LinkClickedDelegate(ByVal href As String)

    Private _invoker As LinkClickedDelegate = Nothing

    ''' <summary>
    ''' Offizielle Schnittstelle zum definitiven Hinweis, der sich ggfs. selbst beendet. 
    ''' </summary>
    ''' <param name="text">Der anzuzeigende Text</param>
    ''' <param name="title">Der Titel oder auch ein vierstelliger Statuscode, siehe Klasse "HintDialog"</param>
    Public Sub ShowHintDialog(ByVal text As String, ByVal title As String, ByVal showkey As String)
        Try
            ' The link handler is attached only after a delegate was supplied through
            ' SetProperty("delegate").
            If _invoker IsNot Nothing Then
                AddHandler HintDialog.LinkClicked, AddressOf OnLinkClicked
            End If
            ' Aufruf unter Berücksichtigung des gewählten Intervalls
            HintDialog.Show(text, title, showkey)
        Catch ex As Exception
            ' Errors are shown in the error dialog and never passed back to the COM caller.
            ErrorDialog.Show("Hinweis anzeigen", ex, "Meldungsdialog")
        End Try
    End Sub

    ''' <summary>
    ''' Offizielle Schnittstelle zum Meldungsdialog
    ''' </summary>
    ''' <param name="text">Der anzuzeigende Text</param>
    ''' <param name="title">Der Titel</param>
    Public Sub ShowMessageDialog(ByVal text As String, ByVal title As String)
        Try
            MessageDialog.Show(text, title)
        Catch ex As Exception
            ErrorDialog.Show("Meldung anzeigen", ex, "Meldungsdialog")
        End Try
    End Sub

    ''' <summary>
    ''' Offizielle Schnittstelle zum Fragedialog
    ''' </summary>
    ''' <param name="text">Der anzuzeigende Text</param>
    ''' <param name="title">Der Titel</param>
    Public Sub ShowQuestionDialog(ByVal text As String, ByVal title As String, ByVal defaultbutton As Integer)
        Try
            QuestionDialog.Show(text, title, defaultbutton)
        Catch ex As Exception
            ErrorDialog.Show("Frage anzeigen", ex, "Meldungsdialog")
        End Try
    End Sub

    ''' <summary>
    ''' Offizielle Schnittstelle zum Fehlerdialog
    ''' </summary>
    ''' <param name="funcname">Name der Hauptfunktion</param>
    ''' <param name="details">Die anzuzeigenden Details</param>
    ''' <param name="title">Der Titel</param>
    ''' <param name="hinttext">Der Hinweistext</param>
    Public Sub ShowErrorDialog(ByVal funcname As String, ByVal details As String, ByVal title As String, ByVal hinttext As String)
        Try
            ' A VB6 caller only has error text, so it is wrapped in an exception for the report.
            Dim ex = New VB6Exception(details)

            ErrorDialog.Show(funcname,
                             ex,
                             title,
                             hinttext)
        Catch ex As Exception
            ErrorDialog.Show("Fehler anzeigen", ex, "Meldungsdialog")
        End Try

    End Sub

    ''' <summary>
    ''' Offizielle Schnittstelle zum Fehlerdialog
    ''' </summary>
    ''' <param name="funcname">Name der Hauptfunktion</param>
    ''' <param name="description">Die anzuzeigenden Details</param>
    ''' <param name="source">Die Quelle (Klasse / Modul)</param>
    ''' <param name="module">Das BAS-Modul</param>
    ''' <param name="function">Die Funktion im BAS-Modul</param>
    ''' <param name="line">Die enstsprechende Zeile</param>
    ''' <param name="title">Der Titel</param>
    ''' <param name="hinttext">Der Hinweistext</param>
    Public Sub ShowErrorDialog(ByVal funcname As String, ByVal description As String, ByVal source As String, ByVal [module] As String, ByVal [function] As String, ByVal line As Integer, ByVal title As String, ByVal hinttext As String)
        Try
            Dim ex = New VB6Exception(description, source, [module], [function], line)

            ErrorDialog.Show(funcname,
                             ex,
                             title,
                             hinttext)
        Catch ex As Exception
            ErrorDialog.Show("Fehler anzeigen", ex, "Meldungsdialog")
        End Try
    End Sub

    ''' <summary>
    ''' Setzt je nach Umfeld einen beliebigen Schlüssel-Wert-Paar, der eine statische Eigenschaft als Parameter benötigt.
    ''' Die Details werden in der aufgerufenen SharedProperties-Klasse vorgehalten und nach der Dialoganzeige gelöscht.
    ''' </summary>
    ''' <param name="key">Eigenschaftsname in Kleinbuchstaben</param>
    ''' <param name="value">Übergabewert</param>
    Public Sub SetProperty(ByVal key As String, ByVal value As Object)

        ' Keys are case-insensitive and unknown keys are ignored. A Nothing value throws for every
        ' key that calls ToString.
        If key.ToLower().Equals("title") Then
            SharedProperties.Title = value.ToString()
        End If

        If key.ToLower().Equals("left") Then
            SharedProperties.Left = Convert.ToDouble(value)
        End If

        If key.ToLower().Equals("top") Then
            SharedProperties.Top = Convert.ToDouble(value)
        End If

        If key.ToLower().Equals("width") Then
            SharedProperties.Width = Convert.ToDouble(value)
        End If

        If key.ToLower().Equals("secondwindowcontent") Then
            SharedProperties.SecondWindowContent = value.ToString()
        End If

        If key.ToLower().Equals("height") Then
            SharedProperties.Height = Convert.ToDouble(value)
        End If

        If key.ToLower().Equals("theme") Then
            ' The value must be a DialogThemes member name or number as text, e.g. "Mobile".
            SharedProperties.Theme = CType([Enum].Parse(GetType(DialogThemes), CStr(value)), DialogThemes)
        End If

        If key.ToLower().Equals("showasync") Then
            SharedProperties.ShowAsync = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("autosize") Then
            SharedProperties.AutoSize = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("imagesource") Then
            SharedProperties.ImageSource = value.ToString()
        End If

        If key.ToLower().Equals("obsoleteinifile") Then
            SharedProperties.ObsoleteIniFile = value.ToString()
        End If

        If key.ToLower().Equals("obsoleteinisection") Then
            SharedProperties.ObsoleteIniSection = value.ToString()
        End If

        If key.ToLower().Equals("obsoleteinientry") Then
            SharedProperties.ObsoleteIniEntry = value.ToString()
        End If

        ' Das Delegate ist ein Lambda-Ausdruck
        If key.ToLower().Equals("delegate") Then
            ' The value is a native function pointer passed as a 32-bit integer.
            _invoker = DirectCast(Marshal.GetDelegateForFunctionPointer(New IntPtr(Convert.ToInt32(value)), GetType(LinkClickedDelegate)), LinkClickedDelegate)
        End If

        If key.ToLower().Equals("linkinfotext") Then
            SharedProperties.LinkInfoText = value.ToString()
        End If

        If key.ToLower().Equals("specialtype") Then
            SharedProperties.SpecialType = value.ToString()
        End If

        If key.ToLower().Equals("windowrect") Then
            ' Expects "x,y,width,height" in the current culture; -1 for x or y becomes NaN, e.g.
            ' "-1,-1,400,300". Any other part count is ignored.
            Dim r = value.ToString().Split(","c)
            If r.Length = 4 Then
                SharedProperties.WindowRect = New Rect(If(Double.Parse(r(0)).Equals(-1), Double.NaN, Double.Parse(r(0))),
                                                       If(Double.Parse(r(1)).Equals(-1), Double.NaN, Double.Parse(r(1))),
                                                       Double.Parse(r(2)),
                                                       Double.Parse(r(3)))
            End If
        End If

        If key.ToLower().Equals("executehyperlinks") Then
            SharedProperties.ExecuteHyperlinks = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("alternativebuttonstyle") Then
            SharedProperties.AlternativeButtonStyle = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("secondwindowcontent") Then
            SharedProperties.SecondWindowContent = value.ToString()
        End If

        If key.ToLower().Equals("recipient") Then
            SharedProperties.Recipient = value.ToString()
        End If

        If key.ToLower().Equals("attachmentfile") Then
            SharedProperties.AttachmentFile = value.ToString()
        End If

        If key.ToLower().Equals("checkboxkey") Then
            SharedProperties.CheckboxKey = value.ToString()
        End If

        If key.ToLower().Equals("checkboxtext") Then
            SharedProperties.CheckboxText = value.ToString()
        End If

        If key.ToLower().Equals("checkboxvalue") Then
            SharedProperties.CheckboxValue = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("inifile") Then
            SharedProperties.IniFile = value.ToString()
        End If

        If key.ToLower().Equals("ignoredonotshowinterval") Then
            SharedProperties.IgnoreDoNotShowInterval = value.ToString()
        End If

        If key.ToLower().Equals("topmost") Then
            SharedProperties.Topmost = Convert.ToBoolean(value)
        End If

        If key.ToLower().Equals("footertext") Then
            SharedProperties.FooterText = value.ToString()
        End If

        If key.ToLower().Equals("titleicon") Then
            SharedProperties.TitleIcon = value.ToString()
        End If

    End Sub

    ''' <summary>
    ''' Fügt der Referenz die Bereitschaft hinzu, ein Lambda-Ereignis anzunehmen und es zum Trigger zu verwenden
    ''' </summary>
    Private Sub OnLinkClicked(ByVal href As String)
        ' Only attached when _invoker was set.
        _invoker.Invoke(href)
    End Sub

    ''' <summary>
    ''' arg is not changed. If the dialog throws, the result stays Default.
    ''' </summary>
    Public Function ShowQuestionDialog(text As String, title As String, defaultbutton As Integer, ByRef arg As String) As DialogButtons
        Dim result = DialogButtons.Default

        Try
            result = QuestionDialog.Show(text, title, defaultbutton)
        Catch ex As Exception
            ErrorDialog.Show("Frage anzeigen", ex, "Meldungsdialog")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' defaultbutton is not passed on; the message dialog gets 1 and the Default theme.
    ''' </summary>
    Public Function ShowMessageDialog(text As String, title As String, defaultbutton As Integer) As DialogButtons
        Dim result = DialogButtons.Default

        Try
            result = MessageDialog.Show(text, title, DialogThemes.Default)
        Catch ex As Exception
            ErrorDialog.Show("Meldung anzeigen", ex, "Meldungsdialog")
        End Try

        Return result
    End Function

End Class
