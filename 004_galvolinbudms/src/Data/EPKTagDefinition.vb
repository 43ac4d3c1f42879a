' Normalizes EPK tag keys and gives the fixed mask number and mask file path for them;
' EPKTagInfoCenter runs each key through makeValidEPKTagKey before every lookup.
Imports galvolin.common.contracts
Namespace Data
Public Class EPKTagDefinition
#Region "class definitions"
    Const C_EPKTAG_MAXLEN As Short = 5
    Const C_EPKTAG_MAXDISPLAYLEN As Short = 2
    Const C_EPKTAG_MASKENFILE As String = "maskepk.msk"
#End Region

#Region "Properties"
    Public Shared ReadOnly Property TheMaskenNr() As Integer
        Get
            Return 159
        End Get
    End Property

    Public Shared ReadOnly Property TheMaskenFile() As String
        Get
            ' Resolves to the "Mas" subfolder of the workstation's data path.
            Return System.IO.Path.Combine(common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Mas\" & C_EPKTAG_MASKENFILE)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Takes the first tab- or space-separated token and cuts it to five characters; e.g. " AB1234
    ''' X" yields "AB1234" and then "AB123". Blank input gives String.Empty, and Nothing fails at
    ''' Split.
    ''' </summary>
    Public Shared Function makeValidEPKTagKey(ByVal sKey As String) As String
        Dim sResult As String = String.Empty
        Dim aLst() As String = sKey.Split(New Char() {vbTab, " "c}, StringSplitOptions.RemoveEmptyEntries)

        If aLst.Length > 0 Then
            Dim sTemp As String = galvolin.common.ramain.StringExtensions.RANoNothing(aLst(0))
            If sTemp.Length > C_EPKTAG_MAXLEN Then
                sTemp = sTemp.Substring(0, C_EPKTAG_MAXLEN)
            End If
            sResult = sTemp

        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Shortens the normalized key further to two characters, e.g. "AB123" becomes "AB".
    ''' </summary>
    Public Shared Function makeEPKTagKeyForDisplay(ByVal sKey As String) As String
        Dim sResult As String = makeValidEPKTagKey(sKey)

        If sResult.Length > C_EPKTAG_MAXDISPLAYLEN Then
            sResult = sResult.Substring(0, C_EPKTAG_MAXDISPLAYLEN)
        End If

        Return sResult
    End Function
#End Region
End Class
End Namespace
