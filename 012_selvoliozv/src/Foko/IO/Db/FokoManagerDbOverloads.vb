' Implements the IFokoManagerIO overloads that take a file number as Aktennummer, ZvAktennummer or
' string. Each turns its argument into the form the database routines of this partial class take
' (LoadInternal, ExistsByFileControlFormat, DeleteByFileControlFormat). The Aktennummer overloads
' wrap their argument in a ZvAktennummer and call the ZvAktennummer overload. That overload
' converts the number to its file-control format, except Load, which passes the ZvAktennummer
' itself. LoadFokosFromList builds on Load to fetch many accounts at once.
Imports galvolin.stm
Imports selvolio.zv.Akten

Namespace Foko.IO.Db
    ''' <summary>
    ''' The overloads of IFokoManagerIO by Aktennummer and ZvAktennummer, over the database.
    ''' </summary>
    Partial Friend Class FokoManagerDb

        Public Function Load(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, aktenleseart As clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            ' Unlike Exists and Delete, Load checks for Nothing itself before any database access.
            If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))
            Dim result = LoadInternal(zvAktennummer, foko, errorText)
            ' The read mode is set after loading whenever an account object came back, even when
            ' LoadInternal reported failure.
            If foko IsNot Nothing Then foko.AktenLesart = aktenleseart
            Return result
        End Function

        Public Function Load(aktennummer As Aktennummer, ByRef foko As Forderungskonto, aktenleseart As clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            ' Goes through the ZvAktennummer overload, so the null check and the read mode apply
            ' here too.
            Return Load(New ZvAktennummer(aktennummer), foko, aktenleseart, errorText)
        End Function

        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Exists(zvAktennummer As String) As Boolean Implements IFokoManagerIO.Exists
            ' Marked obsolete with the error flag, so code that calls this overload directly does
            ' not compile. It passes the string on unchanged.
            Return ExistsByFileControlFormat(zvAktennummer)
        End Function

        Public Function Exists(zvAktennummer As ZvAktennummer) As Boolean Implements IFokoManagerIO.Exists
            Return ExistsByFileControlFormat(zvAktennummer.AsFileControlFormat)
        End Function

        Public Function Exists(aktennummer As Aktennummer) As Boolean Implements IFokoManagerIO.Exists
            Return Exists(New ZvAktennummer(aktennummer))
        End Function

        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Delete(zvAktennummer As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            Return DeleteByFileControlFormat(zvAktennummer, errorText)
        End Function

        Public Function Delete(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            Return DeleteByFileControlFormat(zvAktennummer.AsFileControlFormat, errorText)
        End Function

        Public Function Delete(aktennummer As Aktennummer, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            Return Delete(New ZvAktennummer(aktennummer), errorText)
        End Function

        Public Function LoadFokosFromList(aktenliste As IList(Of adrAkte), mitUnterkonten As Boolean, aktenleseart As clsAktenroutinen.raEnumlleseart) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadFokosFromList
            Return LoadFokosFromList(AktenUtils.GetZvAktennummernFromAdrAkt(aktenliste), mitUnterkonten, aktenleseart)
        End Function

        ''' <summary>
        ''' The accounts of the list that exist, with their sub-accounts where asked (main files only).
        ''' </summary>
        Public Function LoadFokosFromList(aktenliste As IList(Of ZvAktennummer), mitUnterkonten As Boolean, aktenleseart As clsAktenroutinen.raEnumlleseart) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadFokosFromList
            Dim result As New List(Of Forderungskonto)
            For Each zvAkte In aktenliste
                Dim nummern As New List(Of ZvAktennummer) From {zvAkte}
                ' Only main files (Unteraktennummer 0) get their sub-accounts added; a sub-account
                ' in the list is loaded on its own.
                If mitUnterkonten AndAlso zvAkte.Unteraktennummer = 0 Then
                    ' Each sub-account number from GetUnterkonten is joined to the main file's
                    ' Aktennummer. The main account therefore comes first, and its sub-accounts
                    ' follow it.
                    nummern.AddRange(GetUnterkonten(zvAkte).Select(Function(uk) New ZvAktennummer(zvAkte.Aktennummer, uk)))
                End If
                For Each nummer In nummern
                    Dim foko As Forderungskonto = Nothing
                    Dim errorText As String = ""
                    ' Accounts that fail to load or come back as Nothing are skipped and their
                    ' error text is dropped. The result can therefore be shorter than the list,
                    ' and a number listed twice is loaded twice.
                    If Load(nummer, foko, aktenleseart, errorText) AndAlso foko IsNot Nothing Then result.Add(foko)
                Next
            Next
            Return result
        End Function

        <Obsolete>
        Public Function ExistsBackup(zvAktennummerString As String) As Boolean Implements IFokoManagerIO.ExistsBackup
            Throw New NotImplementedException
        End Function

        <Obsolete>
        Public Function Backup(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Backup
            Throw New NotImplementedException
        End Function

        <Obsolete>
        Public Function Restore(zvAktennummerString As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Restore
            Throw New NotImplementedException
        End Function
    End Class
End Namespace
