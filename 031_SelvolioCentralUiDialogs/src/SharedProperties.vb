Imports System.Windows

''' <summary>
''' Holds only shared members, so every dialog in the process reads and writes one common set of
''' settings.
''' </summary>
Public Structure SharedProperties
    ''' <summary>
    ''' ToString compares against this literal to leave out the default title, so the two must be
    ''' changed together.
    ''' </summary>
    Public Shared Property Title As String = "NORDSOFT Dialogfenster"

    'Grafik die im Standard-Dialog angezeigt wird (Eröffnungsbild)
    Public Shared Property ImageSource As String = String.Empty

    ''' <summary>
    ''' NaN marks an unset position or size, and ToString prints it as "0".
    ''' </summary>
    Public Shared Property Left As Double = Double.NaN
    Public Shared Property Top As Double = Double.NaN
    Public Shared Property Width As Double = Double.NaN
    Public Shared Property Height As Double = Double.NaN

    Public Shared Property MaxHeight As Double = Double.NaN
    Public Shared Property WindowRect As Rect = Rect.Empty


    'Einstellungen für den Anmeldedialog (AppFinder_UserDlg) 
    Public Shared Property Theme As DialogThemes = DialogThemes.Default
    ''' <summary>
    ''' ToString leaves this value out only while it equals "Dialog.ini".
    ''' </summary>
    Public Shared Property IniFile As String = "Dialog.ini"  'Dateiname der Dialog.ini, falls als Parameter beim Aufruf angegeben; Default: "Dialog.ini"
    Public Shared Property ShowAsync As Boolean = False
    Public Shared Property AutoSize As Boolean = False

    'Pfad- und Eintragsangaben, in welcher alten Ini-Datei Benutzereinstellungen stehen (für Migration benötigt)
    Public Shared Property ObsoleteIniFile As String = String.Empty
    Public Shared Property ObsoleteIniSection As String = String.Empty
    Public Shared Property ObsoleteIniEntry As String = String.Empty

    'Einstellungen für Error-Dialog (Uri_ulTimeOut)
    Public Shared Property LinkInfoText As String = String.Empty
    Public Shared Property SpecialType As String = String.Empty

    'Zusatzinformation für Fehlermeldung, die erst nach dem Klick auf "Mehr Info" angezeigt wird (genaue Fehlermeldung)
    Public Shared Property SecondWindowContent As String = String.Empty

    Public Shared Property ExecuteHyperlinks As Boolean = False


    Shared Property AlternativeButtonStyle As Boolean = False

    Public Shared Property Recipient As String = String.Empty
    Public Shared Property AttachmentFile As String = String.Empty

    'Angabe für "Nicht mehr anzeigen" Checkbox im Dialog
    Public Shared Property CheckboxKey As String = String.Empty
    Public Shared Property CheckboxText As String = String.Empty
    Public Shared Property CheckboxValue As Boolean = False

    'Optinales Ignore Interval der Checkbox in Tagen (Überschreibt in der EditStudio Konfiguration von Modulen festgelegten Wert))
    Public Shared Property IgnoreDoNotShowInterval As String = String.Empty

    '[TooltipDialog]: Setzt die Eigenschaft "Topmost" des Fensters
    Public Shared Property Topmost As Boolean = False

    'Abbildung, die an Stelle des Titelnamens vor dem Fenstertitel erscheinen soll
    Public Shared Property TitleIcon As String = String.Empty
    Public Shared Property FooterText As String = String.Empty
    Public Shared Property Backcolor As String = String.Empty

    ''' <summary>
    ''' Title, IniFile, Theme, Recipient, AttachmentFile, CheckboxValue, IgnoreDoNotShowInterval and
    ''' Topmost are not reset here and keep their last values.
    ''' </summary>
    Friend Shared Sub ResetDefaults()
        _Left = Double.NaN
        _Top = Double.NaN
        _Width = Double.NaN
        _Height = Double.NaN
        _MaxHeight = Double.NaN
        _Buttons = DialogButtons.Default
        _ImageSource = String.Empty
        _ShowAsync = False
        _AutoSize = False
        _ObsoleteIniFile = String.Empty
        _ObsoleteIniSection = String.Empty
        _ObsoleteIniEntry = String.Empty
        _LinkInfoText = String.Empty
        _SecondWindowContent = String.Empty
        _SpecialType = String.Empty
        _WindowRect = Rect.Empty
        _ExecuteHyperlinks = False
        _AlternativeButtonStyle = False
        _CheckboxKey = String.Empty
        _CheckboxText = String.Empty

        _FooterText = String.Empty
        _Backcolor = String.Empty
        _TitleIcon = String.Empty
    End Sub

    ''' <summary>
    ''' This has no initializer, so until ResetDefaults runs it holds the zero value of
    ''' DialogButtons.
    ''' </summary>
    Public Shared Property Buttons As DialogButtons

    '-------------------------------------------------------------------
    Shared Function ToString() As String
        ' Lists only values that differ from their defaults. The position and size line always
        ' appears, e.g. "0; 0; 400; 0" when only Width is set.
        Return If(_Title.Equals("NORDSOFT Dialogfenster"), String.Empty, "Title: " & _Title & vbNewLine) &
                If(_ImageSource.Equals(String.Empty), String.Empty, "Image: " & _ImageSource & vbNewLine) &
                If(Double.IsNaN(_Left), "0", _Left.ToString) & "; " &
                If(Double.IsNaN(_Top), "0", _Top.ToString) & "; " &
                If(Double.IsNaN(_Width), "0", _Width.ToString) & "; " &
                If(Double.IsNaN(_Height), "0", _Height.ToString) & vbNewLine &
                If(_IniFile.Equals("Dialog.ini"), String.Empty, "IniFile: " & _IniFile & vbNewLine) &
                If(_AutoSize.Equals(False), String.Empty, "AutoSize: " & _AutoSize.ToString & vbNewLine) &
                If(_ShowAsync.Equals(False), String.Empty, "ShowAsync: " & _ShowAsync.ToString) &
                If(_Recipient.Equals(String.Empty), String.Empty, "Recipient Address: " & _Recipient & vbNewLine) &
                If(_AttachmentFile.Equals(String.Empty), String.Empty, "Attachment Path: " & _AttachmentFile & vbNewLine)
    End Function
End Structure
