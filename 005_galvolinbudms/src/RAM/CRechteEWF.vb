' Reads comma-separated right lists from RECHTE.INI in the current pool folder, looked up by user
' number and entry name, and answers whether a user may use a Referat, an SB, a Postkorb, or may
' send to another user's post basket. The checks for the current user cache their list in shared
' fields on first use. The X variants read the file again on every call for any given user number.
' A list holding "xxx" grants everything, and most checks add an implicit entry before the lookup.
' Send rights are not checked at all when the runtime value RADat(688) contains "KRP".
Imports galvolin.common.ramain

Namespace RAM

    Public Class CRechteEWF

#Region "Felder"

        ''' <summary>
        ''' Set once by the shared constructor and read through Send2PostBasketRichtIsActive.
        ''' </summary>
        Private Shared _Send2PostBasketRichtIsActive As Boolean

        Const C_REFERAT_ENTRY As String = "RAEAREAEAR"
        Const C_SB_ENTRY As String = "RAEASBAEAR"
        Const C_POSTKORB_ENTRY As String = "RAEAEPAEAR"
        Const C_SEND2POSTKORB_ENTRY As String = "RAEAEPIIAEAR"

        ''' <summary>
        ''' Also the default when a user has no entry at all, so a missing entry grants every right;
        ''' "ALLE" in the file is mapped to it.
        ''' </summary>
        Private Const C_DEF_ALLE As String = "xxx"

        ''' <summary>
        ''' Two U+0001 characters; this value is added to every restricted SB list, so it always
        ''' passes the check.
        ''' </summary>
        Shared _DummySB As String = New String(Convert.ToChar(&H1), 2)


        ''' <summary>
        ''' Lists for the current user, filled on first use. Nothing in this class resets them, so
        ''' later changes to RECHTE.INI are not seen by the cached checks.
        ''' </summary>
        Private Shared _lstReferate As HashSet(Of String) = Nothing
        Private Shared _lstSBs As HashSet(Of String) = Nothing
        Private Shared _lstPostkoerbe As HashSet(Of String) = Nothing
        Private Shared _lstEPKSendTo As HashSet(Of String) = Nothing
#End Region

#Region "Methoden"

        Shared Sub New()
            CRechteEWF._Send2PostBasketRichtIsActive = Not RARuntime.Instance.RADat(688).Contains("KRP")
        End Sub

        Public Shared Function hasReferatRight(iReferat As Integer) As Boolean
            ' Formats to at least two digits: 5 becomes "05", and 123 stays "123".
            Return hasReferatRight(String.Format("{0:00}", iReferat))
        End Function

        Public Shared Function hasReferatRight(sReferat As String) As Boolean
            If _lstReferate Is Nothing Then
                CRechteEWF._lstReferate = CRechteEWF.getRights(RARuntime.Instance.RABenutzer.lNummer, C_REFERAT_ENTRY)
                ' Referat "00" is always allowed for a restricted user.
                If ((Not CRechteEWF._lstReferate.Contains(C_DEF_ALLE)) AndAlso (Not CRechteEWF._lstReferate.Contains("00"))) Then CRechteEWF._lstReferate.Add("00")
            End If

            If CRechteEWF._lstReferate.Contains(C_DEF_ALLE) Then Return True

            Return CRechteEWF._lstReferate.Contains(sReferat)
        End Function

        Public Shared Function hasSBRight(sSB As String) As Boolean
            If CRechteEWF._lstSBs Is Nothing Then
                CRechteEWF._lstSBs = CRechteEWF.getRights(RARuntime.Instance.RABenutzer.lNummer, C_SB_ENTRY)
                If ((Not CRechteEWF._lstSBs.Contains(C_DEF_ALLE)) AndAlso (Not CRechteEWF._lstSBs.Contains(_DummySB))) Then CRechteEWF._lstSBs.Add(_DummySB)
            End If

            ' An empty SB is always allowed.
            If String.IsNullOrEmpty(sSB) OrElse CRechteEWF._lstSBs.Contains(C_DEF_ALLE) Then Return True

            Return CRechteEWF._lstSBs.Contains(sSB)
        End Function

        Public Shared Function hasPostkorbRight(sPKBenNr As String) As Boolean
            If CRechteEWF._lstPostkoerbe Is Nothing Then
                CRechteEWF._lstPostkoerbe = CRechteEWF.getRights(RARuntime.Instance.RABenutzer.lNummer, C_POSTKORB_ENTRY)
                ' "-1" in the list also grants Postkorb "0". Unlike Referat and SB, nothing is
                ' added otherwise.
                If ((CRechteEWF._lstPostkoerbe.Contains("-1")) AndAlso (Not CRechteEWF._lstPostkoerbe.Contains("0"))) Then CRechteEWF._lstPostkoerbe.Add("0")
            End If

            If CRechteEWF._lstPostkoerbe.Contains(C_DEF_ALLE) Then Return True

            Return CRechteEWF._lstPostkoerbe.Contains(sPKBenNr)
        End Function

        Public Shared Function HasRightToSendToPostBasket(userIdToSendTo As Integer) As Boolean
            ' When the send check is inactive every target is allowed, and a user may always send
            ' to their own basket.
            If Not Send2PostBasketRichtIsActive Then Return True
            If userIdToSendTo = RARuntime.Instance.RABenutzer.lNummer Then Return True

            If CRechteEWF._lstEPKSendTo Is Nothing Then
                CRechteEWF._lstEPKSendTo = CRechteEWF.getRights(RARuntime.Instance.RABenutzer.lNummer, C_SEND2POSTKORB_ENTRY)
                If CRechteEWF._lstEPKSendTo.Contains("-1") AndAlso Not CRechteEWF._lstEPKSendTo.Contains("0") Then
                    CRechteEWF._lstEPKSendTo.Add("0")
                End If
            End If

            If CRechteEWF._lstEPKSendTo.Contains(C_DEF_ALLE) Then Return True

            ' The target user is matched as its decimal string, so list entries must be written
            ' exactly that way, without padding.
            Return CRechteEWF._lstEPKSendTo.Contains(userIdToSendTo.ToString())
        End Function

        ''' <summary>
        ''' Uncached variant for any user number; each call reads RECHTE.INI again.
        ''' </summary>
        Public Shared Function hasReferatRightX(iBenNr As Integer, iReferat As Integer) As Boolean
            Dim sReferat = $"{iReferat:00}"
            Return CRechteEWF.hasReferatRightX(iBenNr, sReferat)
        End Function

        Public Shared Function hasReferatRightX(iBenNr As Integer, sReferat As String) As Boolean
            Dim lstReferate As HashSet(Of String) = CRechteEWF.getRights(iBenNr, C_REFERAT_ENTRY)
            If ((Not lstReferate.Contains(C_DEF_ALLE)) AndAlso (Not lstReferate.Contains("00"))) Then lstReferate.Add("00")

            If lstReferate.Contains(C_DEF_ALLE) Then Return True

            Return lstReferate.Contains(sReferat)
        End Function

        Public Shared Function hasSBRightX(iBenNr As Integer, sSB As String) As Boolean
            Dim lstSBs As HashSet(Of String) = CRechteEWF.getRights(iBenNr, C_SB_ENTRY)
            If ((Not lstSBs.Contains(C_DEF_ALLE)) AndAlso (Not lstSBs.Contains(_DummySB))) Then lstSBs.Add(_DummySB)

            If String.IsNullOrEmpty(sSB) OrElse lstSBs.Contains(C_DEF_ALLE) Then Return True

            Return lstSBs.Contains(sSB)
        End Function

        Public Shared Function hasPostkorbRightX(iBenNr As Integer, sPKBenNr As String) As Boolean
            Dim lstPostkoerbe As HashSet(Of String) = CRechteEWF.getRights(iBenNr, C_POSTKORB_ENTRY)
            If ((lstPostkoerbe.Contains("-1")) AndAlso (Not lstPostkoerbe.Contains("0"))) Then lstPostkoerbe.Add("0")

            If lstPostkoerbe.Contains(C_DEF_ALLE) Then Return True

            Return lstPostkoerbe.Contains(sPKBenNr)
        End Function


        Public Shared Function HasRightToSendToPostBasket(currentUserId As Integer, userIdToSendTo As Integer) As Boolean
            If Not Send2PostBasketRichtIsActive Then Return True
            If userIdToSendTo = currentUserId Then Return True

            Dim sendToUsers = CRechteEWF.getRights(currentUserId, C_SEND2POSTKORB_ENTRY)
            If sendToUsers.Contains("-1") AndAlso Not sendToUsers.Contains("0") Then
                sendToUsers.Add("0")
            End If

            If sendToUsers.Contains(C_DEF_ALLE) Then Return True
            Return sendToUsers.Contains(userIdToSendTo.ToString())
        End Function

#End Region

#Region "Eigenschaften"

        Private Shared ReadOnly Property Send2PostBasketRichtIsActive As Boolean
            Get
                Return _Send2PostBasketRichtIsActive
            End Get
        End Property

#End Region

#Region "Members"

        ''' <summary>
        ''' Example: a value "01,05" gives {"01","05"}. Empty pieces are dropped, but pieces are not
        ''' trimmed, so "01, 05" gives " 05", which will not match "05".
        ''' </summary>
        Friend Shared Function getRights(iBenNr As Integer, sWhatFor As String) As HashSet(Of String)
            Dim sBenNr As String = iBenNr.ToString
            Dim sGroup As String = sWhatFor
            Dim sIniFile As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "RECHTE.INI")
            Dim sDefault As String = CRechteEWF.C_DEF_ALLE
            Dim sValue As String = RARuntime.Instance.RAGetProfile(sBenNr, sGroup, sDefault, sIniFile)

            ' Upper-casing first makes "alle" and "Alle" count as well.
            If sValue.ToUpper.Equals("ALLE") Then

                sValue = CRechteEWF.C_DEF_ALLE

            End If

            Dim lstResult = New HashSet(Of String)

            For Each sItem As String In sValue.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

                lstResult.Add(sItem)

            Next

            Return lstResult

        End Function

#End Region


    End Class

End Namespace
