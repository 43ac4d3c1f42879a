' Exposes a per-user integer setting that is read once from the user's raword.ini and cached for
' the rest of the process.
Imports galvolin.common.ramain

Namespace General

Public Class COutputPDFCreationOption

    Public Shared ReadOnly Property ForceRTFBodyExtraction As Integer
        Get
            Static iForceRTFBodyExtraction As Integer = -666
            ' -666 marks a value not yet read, so later changes to the file are not seen; a
            ' missing key yields 0.
            If iForceRTFBodyExtraction = -666 Then
                iForceRTFBodyExtraction = RARuntime.Instance.RAGetProfileInteger("EMail",
                        "SaveWithWord", 0, StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sPoolPath,
                                                       "Benutzer\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\raword.ini"))
            End If
            Return iForceRTFBodyExtraction
        End Get
    End Property

End Class
End Namespace
