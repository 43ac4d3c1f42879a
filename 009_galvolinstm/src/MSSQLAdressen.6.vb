' Deletes one address row from tblAdressen, picking one of two ADO connections by the numeric
' range of the address number and reporting any error through a message box and a False result.
Imports galvolin.HD
Imports galvolin.UI.Dialogs
Imports galvolin.UI.Components
Imports galvolin.Trace.Utility
Imports galvolin.DataTier
Imports defs = galvolin.GlobalDefinitions
Imports Selvolio.Common.AssemblyResolveHelper

Partial Friend Class MSSQLAdressen
#Region "Methodendeklaration"

    Function DeleteAdresseMSSQL(ByVal sAdressNummer As String) As Boolean
        Try
            Dim rec As New ADODB.Recordset
            Dim con As ADODB.Connection
            ' Val reads only the leading digits, so 150000 goes to the GO connection, while 89000
            ' or 200000 use the default one.
            If Val(sAdressNummer) > 89000 And Val(sAdressNummer) < 200000 Then
                con = m_adoconGOAdressen
            Else
                con = m_adoconAdressen
            End If
            rec.LockType = ADODB.LockTypeEnum.adLockOptimistic
            rec.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rec.CursorType = ADODB.CursorTypeEnum.adOpenStatic
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = con
            cmd.CommandText = "SELECT iAdressNummer FROM tblAdressen WHERE iAdressNummer = ?"
            ' The size is at least 1 so that an empty number still gives a valid parameter length.
            cmd.Parameters.Append(cmd.CreateParameter("iAdressNummer", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(sAdressNummer), 1), sAdressNummer))
            rec.Open(cmd)
            ' The client-side static cursor gives a real RecordCount, and with no matching row the
            ' function still returns True.
            If rec.RecordCount > 0 Then
                rec.Delete(ADODB.AffectEnum.adAffectCurrent)
            End If
            rec.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "MSSQLAdressen.DeleteAdresseMSSQL")
            Return False
        End Try
        Return True
    End Function

#End Region

End Class
