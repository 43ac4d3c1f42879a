' Gathers program-wide switches read from RARuntime settings, together with a few search helpers.
' The shared fields are evaluated once, when class G is first used, so later changes to the
' settings are not seen; the functions read the settings on every call. The two special-character
' helpers strip the same eight characters in .NET and in SQL, so both sides of a search compare
' alike.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm.ui

Public Class G

    Public Shared IsSql As Boolean = RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.iSQL)
    Public Shared UnteraktenVerwenden As Boolean = Not RARuntime.Instance.RADat(23).Contains("Jurasoft")
    Public Shared AktenNotizButtonVisible As Boolean = RARuntime.Instance.RADat(642).Contains("I")

    Private Shared einstellungVorschlag As String = RARuntime.Instance.RADat(182)
    Public Shared VorschlagAutomatisch As Boolean = einstellungVorschlag = "100" Or einstellungVorschlag = "200"
    ''' <summary>
    ''' Shared initializers run in declaration order, so VorschlagAutomatisch is already set when
    ''' this field copies it.
    ''' </summary>
    Public Shared VorschlagBeiClick As Boolean = VorschlagAutomatisch

    Private Shared _isDevParamForSepcialCharSearchSet As Boolean = True


    Public Shared Function IstMehrereAnsprechpartnerZuAktenbeteiligteAufSqlAktiv() As Boolean
        Return True
    End Function

    Public Shared Function IsNewDataAccessHandler() As Boolean
        Return True
    End Function

    Public Shared Function IsNewDbOpenMethod() As Boolean
        Return RARuntime.Instance.RADat(283).ToUpper.Contains("TFS33202X")
    End Function

    Private Shared Function IsValueSetInParameter(value As String, parameter As Integer) As Boolean
        Dim param As String = RARuntime.Instance.RADat(parameter)
        ' A missing setting counts as not containing the value.
        If param Is Nothing Then
            Return False
        Else
            Return param.Contains(value)
        End If
    End Function

    Public Shared Sub ABTreeDeselect(ByRef abtree As XPABTree)

        If abtree Is Nothing Then
            Exit Sub
        End If

        abtree.ABTree.SelectedNode = Nothing


    End Sub

    ''' <summary>
    ''' Removes space, exclamation mark, double quote, comma, hyphen, period, colon and semicolon,
    ''' so "Meier-Schulz, A." becomes "MeierSchulzA"; Nothing is returned unchanged.
    ''' </summary>
    Public Shared Function RemoveSpecialCharsForSearch(ByVal str As String) As String

        If str Is Nothing Then

            Return Nothing

        End If

        str = str.Replace(" ", "")
        str = str.Replace("!", "")
        str = str.Replace("""", "")
        str = str.Replace(",", "")
        str = str.Replace("-", "")
        str = str.Replace(".", "")
        str = str.Replace(":", "")
        str = str.Replace(";", "")


        Return str

    End Function
    
    ''' <summary>
    ''' Builds the SQL counterpart of RemoveSpecialCharsForSearch by nesting one REPLACE per
    ''' character around the column, which is inserted verbatim. The doubled quote in the VB literal
    ''' becomes a single double quote in SQL.
    ''' </summary>
    Friend Shared Function AddSqlFunctionsToRemoveSpecialChars(columnName As String) As String
        Return "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(" + columnName + ", ' ', ''),'!', ''),'""', ''), ',', ''), '-', ''), '.', ''), ':', ''), ';', '')"
    End Function

    Friend Shared Function IsCaseFileSearch_WithoutSpecialCharsMod_Active() As Boolean

        Dim result As Boolean = RARuntime.Instance.RADat(689).Contains("S") AndAlso IsDevParamForSpecialCharSearchSet()
        Return result

    End Function

    Friend Shared Function ShouldIgnoreSpecialCharsForAddressSearchByLastName() As Boolean
        Return IsDevParamForSpecialCharSearchSet()
    End Function

    Friend Shared Function IsDevParamForSpecialCharSearchSet() As Boolean

        Return _isDevParamForSepcialCharSearchSet

    End Function

    Friend Shared Function GetNumberOfDigitsCaseFileRecordNr() As Integer

        Dim result As Integer = 5

        ' The result is 6 only on a SQL installation whose setting contains G; otherwise it is 5.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.iSQL) AndAlso RARuntime.Instance.RADat(697).Contains("G") Then
            result = 6
        End If

        Return result

    End Function

End Class
