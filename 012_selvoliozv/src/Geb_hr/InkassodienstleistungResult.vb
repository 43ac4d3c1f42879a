' Immutable pair of net fees for the undisputed and disputed parts. The total is recalculated as
' their sum each time it is read.
Namespace Gebühr
Public Class InkassodienstleistungResult
    Private _GebuehrNettoUnbestritten As Double
    Private _GebuehrNettoBestritten As Double
    Public ReadOnly Property GebuehrensummeNetto As Double
        Get
            Return GebuehrNettoUnbestritten + GebuehrNettoBestritten
        End Get
    End Property
    Public ReadOnly Property GebuehrNettoUnbestritten As Double
        Get
            Return _GebuehrNettoUnbestritten
        End Get
    End Property
    Public ReadOnly Property GebuehrNettoBestritten As Double
        Get
            Return _GebuehrNettoBestritten
        End Get
    End Property
    Public Sub New(gebuehrNettoUnbestritten As Double, gebuehrNettoBestritten As Double)
        _GebuehrNettoBestritten = gebuehrNettoBestritten
        _GebuehrNettoUnbestritten = gebuehrNettoUnbestritten
    End Sub
End Class
End Namespace
