''' <summary>
''' Carries an integer row count, fixed at construction and exposed read-only, with a matching
''' delegate for event handlers.
''' </summary>
Public Class ExecuteNonQueryEventArgs : Inherits EventArgs

    ''' <summary>
    ''' Friend scope means only code inside this assembly can create instances.
    ''' </summary>
    Friend Sub New(ByVal affectedRows As Integer)
        m_affectedRows = affectedRows
    End Sub

    Private m_affectedRows As Integer : Public ReadOnly Property AffectedRows As Integer
        Get
            Return m_affectedRows
        End Get
    End Property

End Class

Public Delegate Sub ExecuteNonQueryEventHandler(ByVal sender As Object, ByVal e As ExecuteNonQueryEventArgs)
