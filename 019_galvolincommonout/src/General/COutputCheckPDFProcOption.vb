' Supplies the PDF check option used for output, plus a process-wide override that callers set and
' then restore around a piece of work. The getter returns the override when one is set and
' otherwise a fixed default. beginOverrideOption stores a new override and returns the previous
' one, which must be passed to endOverrideOption to restore it.
Namespace General

Public Class COutputCheckPDFProcOption
    Public Enum EnumCheckPDFOptions
        SearchableIfTextPresent
        SearchableIfTextOnlyOrUponOCR
        AlswaysUseOCR
        ''' <summary>
        ''' Sentinel meaning no value has been chosen; an override of Unknown means the default
        ''' applies.
        ''' </summary>
        Unknown = 4711
    End Enum

    Public Shared Property TheINIFileNameOnly As String = "global.ini"
    Public Shared Property TheINISection As String = "E-Akte"
    Public Shared Property TheINIKey As String = "OCRFor"

    Private Shared Property TheCurrentOverrideOption As EnumCheckPDFOptions = EnumCheckPDFOptions.Unknown
    Private Shared ReadOnly _OverrideLockObj As New Object

    Public Shared ReadOnly Property CheckPDFProcOption As EnumCheckPDFOptions
        Get
            Static iCheckPDFProcOption As EnumCheckPDFOptions = EnumCheckPDFOptions.Unknown

            ' The static local is set only on first read, and in this code it always ends up as
            ' SearchableIfTextOnlyOrUponOCR.
            If iCheckPDFProcOption = EnumCheckPDFOptions.Unknown Then
                iCheckPDFProcOption = EnumCheckPDFOptions.SearchableIfTextOnlyOrUponOCR
            End If

            If Not TheCurrentOverrideOption = COutputCheckPDFProcOption.EnumCheckPDFOptions.Unknown Then
                Return TheCurrentOverrideOption
            End If

            Return iCheckPDFProcOption
        End Get
    End Property

#Region "Sichere Override Handling"

    Public Shared Function beginOverrideOption(ByVal overrideCPO As EnumCheckPDFOptions) As EnumCheckPDFOptions
        SyncLock _OverrideLockObj
            Dim lastCPO As EnumCheckPDFOptions = TheCurrentOverrideOption
            TheCurrentOverrideOption = overrideCPO
            Return lastCPO
        End SyncLock
    End Function

    Public Shared Sub endOverrideOption(ByVal lastCPO As EnumCheckPDFOptions)
        SyncLock _OverrideLockObj
            TheCurrentOverrideOption = lastCPO
        End SyncLock
    End Sub

#End Region

End Class

End Namespace
