' Reads and writes bookings that have not yet been integrated. It chooses between a SQL store and
' a file store at construction and forwards both calls to that choice. The SQL store reads every
' row of tblFibuNichtIntegriert in id order into Aktenbuchung_Nichtintegriert objects, and inserts
' one such object per call. Both SQL methods switch the connection to the alternative data path
' whenever it differs from the workstation's data path, ignoring case.
Imports galvolin.common.ramain

Public Class clsNichtintegeriert
    Implements galvolin.fib.iNichtintegiert
    ''' <summary>
    ''' Set once by a constructor; both interface methods forward to it.
    ''' </summary>
    Private cNichtIntegriert As galvolin.fib.iNichtintegiert

    Function Lese_nicht_integriert() As List(Of Aktenbuchung_Nichtintegriert) Implements galvolin.fib.iNichtintegiert.Lese_nicht_integriert
        Return cNichtIntegriert.Lese_nicht_integriert
    End Function

    Function Schreibe_nicht_integriert(clsNichtintegriert As Aktenbuchung_Nichtintegriert) As Boolean Implements galvolin.fib.iNichtintegiert.Schreibe_nicht_integriert
        Return cNichtIntegriert.Schreibe_nicht_integriert(clsNichtintegriert)
    End Function

    Public Sub New()
        ' The SQL store is used as soon as the GxAkte conversion stage is reached; either store
        ' gets an empty alternative path.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.GxAkte) Then
            cNichtIntegriert = New clsNichtIntegriertSql(String.Empty)
        Else
            cNichtIntegriert = New clsNichtIntegriertFile(String.Empty)
        End If
    End Sub


    Public Sub New(SqlAbgeschaltet As Boolean, AlternativerDatenpfad As String)
        ' SqlAbgeschaltet forces the file store even after the conversion; And evaluates both
        ' operands.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.GxAkte) And Not SqlAbgeschaltet Then
            cNichtIntegriert = New clsNichtIntegriertSql(AlternativerDatenpfad)
        Else
            cNichtIntegriert = New clsNichtIntegriertFile(AlternativerDatenpfad)
        End If
    End Sub
End Class

Public Class clsNichtIntegriertSql
    Implements galvolin.fib.iNichtintegiert
    Private m_AlternativerDatenpfad As String
    Function Lese_nicht_integriert() As List(Of Aktenbuchung_Nichtintegriert) Implements iNichtintegiert.Lese_nicht_integriert
        Dim lstAkte = New List(Of Aktenbuchung_Nichtintegriert)
        Dim clsSQL As New clsFunktionenAccess_SQL
        If m_AlternativerDatenpfad.ToLower <> RARuntime.Instance.RAPlatz.sDatPath.ToLower Then
            clsSQL.ChangeConnection = RARuntime.Instance.RAStripPath(m_AlternativerDatenpfad)
        End If

        Dim sSQL As String = "select * from tblFibuNichtIntegriert order by id"
        Dim dr = clsSQL.Fill_Data(sSQL)
        With dr
            If .HasRows Then
                While dr.Read
                    ' Sub-file 0 keeps the stored file number as is, and iErledigt ends up in
                    ' iRsvd0. Text fields are trimmed, but the currency is not.
                    lstAkte.Add(New Aktenbuchung_Nichtintegriert(CDate(dr("dtDatum")), CDbl(dr("cbetrag")), dr("sDiktatzeichen").ToString.Trim, dr("SBuchungstext").ToString.Trim, dr("sAktennummer").ToString.Trim,
                        CDbl(dr("cAuslagen")), CDbl(dr("cGebuehren")), CDbl(dr("cFremdgeld")), CDbl(dr("cMwStSatz")), dr("sWaehrung").ToString, CInt(dr("iErledigt")), 0))
                End While
            End If
        End With

        Return lstAkte
    End Function

    Function Schreibe_nicht_integriert(clsNichtintegriert As Aktenbuchung_Nichtintegriert) As Boolean Implements iNichtintegiert.Schreibe_nicht_integriert
        Dim clsSQL As New clsFunktionenAccess_SQL
        If m_AlternativerDatenpfad.ToLower <> RARuntime.Instance.RAPlatz.sDatPath.ToLower Then
            clsSQL.ChangeConnection = RARuntime.Instance.RAStripPath(m_AlternativerDatenpfad)
        End If

        With clsNichtintegriert
            Dim sSQL As String = "Insert into tblFibuNichtIntegriert (dtDatum,cBetrag,sDiktatzeichen,sBuchungstext,sAktennummer,cAuslagen,cGebuehren,cFremdgeld,cMwStSatz,sWaehrung,iErledigt) values('"
            ' Amounts are formatted in the current culture and their commas turned into dots, so a
            ' German 12,5 becomes 12.5. The date is inserted in its culture-dependent default
            ' string form, and string values have single quotes doubled.
            sSQL &= .dtDatum & "'," & .rBetrag.ToString.Replace(",", ".") & ",'" & Replace(.sDiktatzeichen, "'", "''") & "','"
            sSQL &= Replace(.sBuchungstext, "'", "''") & "','"
            sSQL &= Replace(.sAktennummer, "'", "''") & "',"
            sSQL &= .rAuslagen.ToString.Replace(",", ".") & ","
            sSQL &= .rGebühren.ToString.Replace(",", ".") & ","
            sSQL &= .rFremdgeld.ToString.Replace(",", ".") & ","
            sSQL &= .rMwStSatz.ToString.Replace(",", ".") & ",'"
            ' iRsvd0 is written to iErledigt, so the done flag survives a read and write round
            ' trip.
            sSQL &= Replace(.sWährung, "'", "''") & "'," & .iRsvd0 & ")"
            clsSQL.Insert_Data(sSQL, True)
        End With

        ' Returns True once Insert_Data returns; an exception from it reaches the caller.
        Return True
    End Function

    ''' <summary>
    ''' Friend, so only code in this assembly creates the SQL store directly.
    ''' </summary>
    Friend Sub New(AlternativerDatenpfad As String)
        m_AlternativerDatenpfad = AlternativerDatenpfad
    End Sub
End Class
