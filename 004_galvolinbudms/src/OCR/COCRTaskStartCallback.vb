Imports galvolin.common.[out]

Namespace OCR
    ''' <summary>Where an OCR task can start: the OCR machines that 016's OCRInfoBase keeps in its ini list.</summary>
    Public NotInheritable Class COCRTaskStartCallback
        ''' <summary>The first listed machine whose OCR service is running; empty when none is.</summary>
        Public Shared ReadOnly Property sOCRLibServerAvailable As String
            Get
                Return If(OCRInfoBase.isAnyOCRServiceRunning(), String.Empty)
            End Get
        End Property
    End Class
End Namespace
