' Reads and writes OCR settings in benutzer\global.ini below the data path sDatPath, with one ini
' section per OCR engine.
Imports galvolin.common
Imports galvolin.common.ramain

Namespace RMEnvironment

    ''' <summary>
    ''' If the Ocr Engine nomenclature changes somewhen, getSectionName can be moved to 
    ''' the concrete Ocr Engine Info classes.
    ''' </summary>
    Public Class OcrSettingsProvider

        ''' <summary>
        ''' An engine named X gets the section OCR X, while Nothing selects the shared OCR section.
        ''' </summary>
        Private Shared Function getSectionName(ocrEngineInfo As IOcrEngineInfo) As String
            If ocrEngineInfo IsNot Nothing Then
                Return "OCR " & ocrEngineInfo.EngineName
            Else
                Return "OCR"
            End If
        End Function

        Public Shared Function GetSetting(ocrEngineInfo As IOcrEngineInfo, settingKey As String, Optional defaultSetting As String = "") As String
            Dim ret As String = RARuntime.Instance.RAGetProfile(getSectionName(ocrEngineInfo), settingKey, defaultSetting.RANoNothing(), RARuntime.Instance.RAPlatz.sDatPath.CombinePath("benutzer\global.ini"))

            ' An empty stored value falls back to defaultSetting as given, so a Nothing default
            ' can come back as Nothing.
            If String.IsNullOrEmpty(ret) Then
                ret = defaultSetting
            End If
            Return ret
        End Function

        Public Shared Sub SetSetting(ocrEngineInfo As IOcrEngineInfo, settingKey As String, settingValue As String)
            RARuntime.Instance.RAPutProfile(getSectionName(ocrEngineInfo), settingKey, settingValue.RANoNothing(), RARuntime.Instance.RAPlatz.sDatPath.CombinePath("benutzer\global.ini"))
        End Sub

    End Class

End Namespace
