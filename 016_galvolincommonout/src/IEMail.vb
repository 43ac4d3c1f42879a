''' <summary>
''' Generische Schnittstelle für den Mail-Versand von
''' Nachrichten
''' </summary>
Public Interface IEMail

    ''' <summary>
    ''' Nachrichten-Wichtigkeit
    ''' </summary>
    Property Importance() As galvolin.common.out.Importance

    ''' <summary>
    ''' Angehängte Dateien nach dem Versand löschen
    ''' </summary>
    Property DeleteAttachments() As Boolean

    ''' <summary>
    ''' Zugriff auf die MAPI-Nachrichtenkomponente, um individuelle Anpassungen vornehmen zu können
    ''' </summary>
    ReadOnly Property Mailkomponente() As Object

    ''' <summary>
    ''' Definiert zugriff auf HTML Text Eigenschaften
    ''' </summary>
    ReadOnly Property SupportHtmlBody() As Boolean

    ''' <summary>
    ''' Gibt die Option, ob der Body nach einer definierten
    ''' Signatur erfolgen soll.
    ''' </summary>
    Property OptBodyAfterSignature() As Boolean

    ''' <summary>
    ''' Gibt die Option vor, ob der einfache Textbody in ein
    ''' Html-Body konvertiert werden soll
    ''' </summary>
    Property OptForcePlainTextBodyToHtml() As Boolean

    ''' <summary>
    ''' Nachrichten-Empfänger hinzufügen
    ''' </summary>
    ''' <param name="EMailAddress">Die Email-Adresse des Empfängers</param>
    ''' <returns>True = Der Empfänger wurde hinzugefügt, False = Es ist ein Fehler aufgetreten</returns>
    Function AddRecipientTo(ByVal EMailAddress As String) As Boolean

    ''' <summary>
    ''' Kopieempfänger hinzufügen
    ''' </summary>
    ''' <param name="EMailAddress">Die Email-Adresse des Kopieempfängers</param>
    ''' <returns>True = Der Empfänger wurde hinzugefügt, False = Es ist ein Fehler aufgetreten</returns>
    Function AddRecipientCC(ByVal EMailAddress As String) As Boolean

    ''' <summary>
    ''' Blindkopieempfänger hinzufügen
    ''' </summary>
    ''' <param name="EMailAddress">Die Email-Adresse des Blindkopieempfängers</param>
    ''' <returns>True = Der Empfänger wurde hinzugefügt, False = Es ist ein Fehler aufgetreten</returns>
    Function AddRecipientBCC(ByVal EMailAddress As String) As Boolean


    ''' <summary>
    ''' Eine Datei als Attachment anhängen
    ''' </summary>
    ''' <param name="strAttachmentFileName">Der vollständige Pfad/Name der Datei</param>
    Sub AddAttachment(ByVal strAttachmentFileName As String)

    ''' <summary>
    ''' Versendet die Nachricht über die Popup-Schnittstelle
    ''' </summary>
    ''' <param name="strSubject">Der Betreff der Nachricht</param>
    ''' <param name="strBody">Der Nachrichtentext</param>
    ''' <returns>0 = OK -1 = Es ist ein Fehler aufgetreten</returns>
    Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer

    ''' <summary>
    ''' Versendet die Nachricht direkt über SMTP
    ''' </summary>
    ''' <param name="strSubject">Der Betreff der Nachricht</param>
    ''' <param name="strBody">Der Nachrichtentext</param>
    ''' <returns>0 = OK -1 = Es ist ein Fehler aufgetreten</returns>
    Function SendMailDirect(ByVal strSubject As String, ByVal strBody As String) As Integer


    ''' <summary>
    ''' In ein Mail-Postfach einloggen
    ''' </summary>
    ''' <remarks>Das Anmelden über User/Passwort ist optional</remarks>
    Overloads Function Logon(ByVal hwnd As IntPtr, Optional ByVal sUser As String = Nothing, Optional ByVal sPassword As String = Nothing) As Boolean

    ''' <summary>
    ''' Das Postfach verlassen
    ''' </summary>
    Sub Logoff()

    ''' <summary>
    ''' Klassenkomponente zurücksetzen
    ''' </summary>
    Sub Reset()

    ''' <summary>
    ''' Ressourcen der Komponente freigeben
    ''' </summary>
    Sub Dispose()

End Interface
