' Contract for storing and retrieving claim accounts (Forderungskonto): existence checks,
' sub-account lists, load, save, delete and bulk loads, with events for progress and errors.
' Exists, GetUnterkonten, Load and Delete each come as a plain-string, an Aktennummer and a
' ZvAktennummer overload. Several methods report failure through a Boolean result plus a ByRef
' errorText. LibFactory selects the file or database implementation from the storage location.
Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Events
Imports Galvolin.STM.clsAktenroutinen

Namespace Foko
Public Interface IFokoManagerIO

    ''' <summary>
    ''' Carries the current position, the maximum and a text, so a listener can show how far a long
    ''' operation has got.
    ''' </summary>
    Event OnProgress(pos As Integer, max As Integer, info As String)

    Event ErrorOccurred(sender As Object, infoEventArgs As InfoEventArgs)

    ReadOnly Property MaxUnterkonten As UInteger

    ReadOnly Property ZvDataPath As String

    Property AktenLeseart As raEnumlleseart

    Function ClearData(ByRef errorText As String) As Boolean

    ''' <summary>
    ''' The string overloads in this interface carry Obsolete with the error flag True, so any call
    ''' to them fails to compile and only the typed overloads remain usable.
    ''' </summary>
    <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
    Function Exists(zvAktennummerString As String) As Boolean
    Function Exists(aktennummer As Aktennummer) As Boolean
    Function Exists(zvAktennummer As ZvAktennummer) As Boolean

    <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
    Function GetUnterkonten(zvAktennummerString As String) As IList(Of String)
    Function GetUnterkonten(aktennummer As Aktennummer) As IList(Of String)
    Function GetUnterkonten(zvAktennummer As ZvAktennummer) As IList(Of String)

    Function Save(foko As Forderungskonto, ByRef errorText As String) As Boolean

    <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
    Function Load(zvAktennummerString As String, ByRef foko As Forderungskonto, aktenleseart As raEnumlleseart, ByRef errorText As String) As Boolean
    Function Load(aktennummer As Aktennummer, ByRef foko As Forderungskonto, aktenleseart As raEnumlleseart, ByRef errorText As String) As Boolean
    Function Load(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, aktenleseart As raEnumlleseart, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Obsolete only as a warning, so existing callers still compile; its message points to the
    ''' filtered LoadBulk.
    ''' </summary>
    <Obsolete("Da potentiell über LoadBulk mit Filter auch erreichbar, ist es unnötig, diese Methode in das Grundinterface des Repositories zu implementieren. Wird eh nicht genutzt")>
    Function LoadBulk(vonFoko As String, bisFoko As String, ByRef errorText As String) As IList(Of Forderungskonto)
    Function LoadBulk(cancelToken As Threading.CancellationToken35, filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto)

    ''' <summary>
    ''' Unlike most members here, neither LoadFokosFromList overload takes an errorText parameter.
    ''' </summary>
    Function LoadFokosFromList(aktenliste As IList(Of Galvolin.STM.adrAkte), mitUnterkonten As Boolean, aktenleseart As raEnumlleseart) As IList(Of Forderungskonto)
    Function LoadFokosFromList(aktenliste As IList(Of ZvAktennummer), mitUnterkonten As Boolean, aktenleseart As raEnumlleseart) As IList(Of Forderungskonto)

    <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
    Function Delete(zvAktennummerString As String, ByRef errorText As String) As Boolean
    Function Delete(aktennummer As Aktennummer, ByRef errorText As String) As Boolean
    Function Delete(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Returns an OperationResult instead of a Boolean plus errorText.
    ''' </summary>
    Function DeleteDrafts(zvakte As ZvAktennummer) As OperationResult

    ''' <summary>
    ''' Obsolete as a warning only; the overload taking a CancellationToken35 lets the caller stop
    ''' the load.
    ''' </summary>
    <Obsolete("With introduced CancellationToken35 we implement a better cancel-handling.")>
    Function LoadBulk(filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto)

    ''' <summary>
    ''' The three backup members are Obsolete without the error flag, so existing callers still
    ''' compile with a warning.
    ''' </summary>
    <Obsolete("Backup wird nicht mehr unterstützt.")>
    Function ExistsBackup(zvAktennummerString As String) As Boolean

    <Obsolete("Backup wird nicht mehr unterstützt.")>
    Function Backup(foko As Forderungskonto, ByRef errorText As String) As Boolean

    <Obsolete("Backup wird nicht mehr unterstützt.")>
    Function Restore(zvAktennummerString As String, ByRef errorText As String) As Boolean

    ''' <summary>
    ''' Takes the standard CancellationToken rather than CancellationToken35, and reports an overall
    ''' result plus one result per account.
    ''' </summary>
    Function LoadAll(cancellationToken As Threading.CancellationToken) As IFokoCollectionIOResult

End Interface
End Namespace
