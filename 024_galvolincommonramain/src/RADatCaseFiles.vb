''' <summary>Parameter numbers of RARuntime.RADat(n) for case files.</summary>
Public Class RADatCaseFilesNumbers
    ''' <summary>Contains "G" when trust positions (Vertrauensstellungen) restrict case files.</summary>
    Public ReadOnly ersltechtefzugriff As Integer = 698
    ''' <summary>Contains "G" when the dunning level of a case file is shown.</summary>
    Public ReadOnly ofaktemahnstufeanichtanzeigen As Integer = 137
End Class

Partial Public NotInheritable Class RARuntime
    ''' <summary>Names of the RADat parameter numbers for case files.</summary>
    Public ReadOnly Property RADatCaseFiles As New RADatCaseFilesNumbers()

    ''' <summary>RADat parameter numbers by the switch they hold (Cl11701: "#11701#", the Go encryption of DMS files).</summary>
    Public Enum RADATConstant
        Cl11701 = 283
    End Enum
End Class
