' Holds the program-mode enum, the provider interface, a check whether the mask list changed, and
' the building of WHERE parameter lists. It also holds the shared exception wrapper. The OleDb and
' SQL Server providers implement IWDMSQLDataProvider, and GetConnection routes its errors through
' ThrowException.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Data.Common
Imports galvolin.bu.wdm.WDMClass

Partial Public Class WDMClass

    Public Enum WDMPROGMODES
        MODE_NONE = -1
        MODE_WDM = 0
        MODE_AZUBI = 1
        MODE_VOLLZUG = 2
        MODE_EURO = 3
    End Enum


    ''' <summary>
    ''' Compares the provider's last-write time for RootDBName with vLastWrite through
    ''' Object.Equals, so any difference counts as a change, not only a newer time. Under the SQL
    ''' Server provider GetLastWrite returns the current time, so this is True unless vLastWrite
    ''' holds that same instant.
    ''' </summary>
    Public ReadOnly Property MaskenListeChange() As Boolean
        Get
            CheckInit()
            Return Not Object.Equals(_DataProvider.GetLastWrite(RootDBName), vLastWrite)
        End Get
    End Property

    Public Function AdminConvertToSQLServer(ByVal ProgMode As WDMPROGMODES) As Boolean
        Return False
    End Function
    Private Function ConvertRootDBToSQLServer(ByVal connSQLDB As SqlConnection) As Boolean
        Return False
    End Function
    Private Function ConvertPoolDBToSQLServer(ByVal connSQLDB As SqlConnection, ByVal lPoolId As Integer) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Builds the parameters a WHERE clause needs: lNotarNr with mlNotarNummer only in
    ''' MODE_VOLLZUG, then lPoolId only when mbSQL is set. Example: MODE_VOLLZUG with mbSQL set
    ''' yields two entries in that order, while MODE_WDM without it yields an empty list.
    ''' </summary>
    Private Function _CreateWhereCommandParameterList(ByVal lPoolId As Integer, Optional hasNotar As Boolean = True) As List(Of galvolin.bu.wdm.Helper.CommandParameter)
        Dim lst As New List(Of galvolin.bu.wdm.Helper.CommandParameter)
        If Me.mProgMode = WDMPROGMODES.MODE_VOLLZUG Then
            lst.Add(New galvolin.bu.wdm.Helper.CommandParameter("lNotarNr", Me.mlNotarNummer))
        End If
        If mbSQL Then
            lst.Add(New galvolin.bu.wdm.Helper.CommandParameter("lPoolId", lPoolId))
        End If
        Return lst
    End Function

#Region "  Do InsertAddWith"

#End Region

#Region " Special clases to insert with log message "

#End Region

    ''' <summary>
    ''' Contract that both data providers fulfil; table names, connection strings, date formatting
    ''' and command execution are where OleDb and SQL Server differ.
    ''' </summary>
    Friend Interface IWDMSQLDataProvider

        ReadOnly Property DBProviderFactory As DbProviderFactory
        ReadOnly Property TBLMASKEN() As String
        ReadOnly Property TBLPOOL() As String
        ReadOnly Property TBLDATEN() As String
        ReadOnly Property TBLVARS() As String
        ReadOnly Property TBLINFO() As String
        ReadOnly Property ProgMode2Kennzeichen() As String
        ReadOnly Property ConnectionString() As String
        Function GetPoolConnectionString(ByVal poolid As Integer) As String
        Function GetPoolConnectionString(ByVal poolid As Integer, ByVal AktenJahrgang As Integer) As String
        Function GetPoolConnectionStringFromDBName(ByVal DBName As String) As String
        Function GetLastWrite(ByVal dbfilename As String) As Date
        ReadOnly Property SelectIdentityCommandString() As String
        Function DoCommand(ByVal Cmd As DbCommand, ByVal bGetNewID As Boolean, ByVal lPoolId As Integer) As Integer
        Function GetConnection(ByVal sConnectionString As String, Optional withMessage As Boolean = False) As DbConnection
        Function WriteInfoTable(ByVal connDB As DbConnection, ByVal transaction As DbTransaction, Optional ByVal DBVersion As Object = Nothing, Optional ByVal LastWritten As Object = Nothing, Optional ByVal LastChecked As Object = Nothing) As Boolean
        Function FormatSQLDate(ByVal [date] As Date) As String
    End Interface


#Region " Events "


#End Region

#Region " Properties "

#End Region

#Region " Helperclasses "

#End Region

#Region "  CRequestParameter "

#End Region


    ''' <summary>
    ''' Always throws and never returns. If the exception's type has a public parameterless
    ''' constructor, it creates a new instance of that type through its (String, Exception)
    ''' constructor, with the caller's name in the message and the original as inner exception.
    ''' Otherwise it throws a TVMDatenGeneralException. Example: an InvalidOperationException raised
    ''' in GetConnection becomes a new InvalidOperationException with the message Fehler In der
    ''' Funktion 'GetConnection'.
    ''' </summary>
    Friend Shared Sub ThrowException(Exception As Exception, <CallerMemberName> Optional caller As String = Nothing, Optional message As String = Nothing)
        Dim t = Exception.GetType()
        Dim ci = t.GetConstructor(New Type() {})
        If String.IsNullOrEmpty(message) Then
            If ci Is Nothing Then
                Throw New TVMDatenGeneralException($"Fehler In der Funktion '{caller}'", Exception)
            Else
                Throw CType(Activator.CreateInstance(t, $"Fehler In der Funktion '{caller}'", Exception), Exception)
            End If
        Else
            If ci Is Nothing Then
                Throw New TVMDatenGeneralException($"Fehler In der Funktion '{caller}' - {message}", Exception)
            Else
                Throw CType(Activator.CreateInstance(t, $"Fehler In der Funktion '{caller}' - {message}", Exception), Exception)
            End If
        End If
    End Sub
End Class
