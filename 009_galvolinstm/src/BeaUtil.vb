' Builds lists of program users whose linked address carries a beA id, optionally narrowed to
' lawyers. Data flows from RABenutzer.Users (users with an AdressNr) through an address lookup
' into UserInfo pairs. Failed lookups are dropped, then blank BeaIds, then addresses whose AnrSchl
' is not in a fixed code set. The LINQ queries are deferred, so addresses are loaded on each
' enumeration through one AdressenClass per call of GetUsersWithAnAddress.
Imports talrevik.business.schriftverkehrBasic
Imports galvolin.common.ramain
Imports galvolin.schriftverkehr
Imports galvolin.common.basefunctions

Public Class BeaUtil
    Implements IBeaUtil 

    Public Function GetLawyersWithBea() As IEnumerable(Of galvolin.stm.UserInfo) Implements galvolin.stm.IBeaUtil.GetLawyersWithBea
	Return GetUsersWithBea().Where(Function(u) IsLawyer(u.Address))
    End Function

    Public Function GetUsersWithBea() As IEnumerable(Of galvolin.stm.UserInfo) Implements galvolin.stm.IBeaUtil.GetUsersWithBea
	Return GetUsersWithAnAddress.Where(Function(r) Not String.IsNullOrWhiteSpace(r?.Address?.BeaId))
    End Function

    Private Function GetUsersWithAnAddress() As IEnumerable(Of galvolin.stm.UserInfo)
	Dim ac As New AdressenClass
	' The lookup object must point at the workplace data path before any GetAdresse call runs.
	ac.AdressDLL_NeuerDatenPath = RARuntime.Instance.RAPlatz.sDatPath
	Return RARuntime.Instance.RABenutzer.Users _
	    .Where(Function(u) Not String.IsNullOrWhiteSpace(u?.AdressNr)) _
              .Select(Function(u) New UserInfo With {.User = u, .Address = TryGetAddress(u.AdressNr, ac)}) _
              .Where(Function(ui) Not ui?.Address Is Nothing)
    End Function

    Private Function IsLawyer(address As Adresse) As Boolean
	' Static, so the array is created once and kept across calls; matching is an exact string
	' comparison against the salutation key.
	Static lawyerCodes As String() = {"3", "5", "6", "7", "10"}

	Return Not String.IsNullOrWhiteSpace(address.AnrSchl) AndAlso lawyerCodes.Contains(address.AnrSchl)
    End Function

    Private Function TryGetAddress(addressNr As String, ac As AdressenClass) As Adresse
	Try
	    Dim tmpAdresse As New Adresse
	    ac.GetAdresse(addressNr, tmpAdresse, "", "", True, False)

	    ' A loaded record is accepted only if its Nr equals the requested number ignoring case.
	    ' Otherwise the miss is logged and Nothing is returned, which the caller filters out.
	    If Not tmpAdresse Is Nothing AndAlso String.Equals(tmpAdresse.Nr, addressNr, StringComparison.OrdinalIgnoreCase) Then
		Return tmpAdresse
	    End If
	    LogDatei("TryGetAddress() could not find address for addressNr " & addressNr, LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
	Catch ex As Exception
	    LogDatei("ex in TryGetAddress(), " & ex.ToString, LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
	End Try
	Return Nothing
    End Function

End Class

Public Class UserInfo
    Property User As galvolin.common.ramain.IRABenutzer
    Property Address As Adresse
End Class
