' Supplies the current local time with offset from DateTimeOffset.Now for code that takes an
' IDateTimeOffsetProvider.
Option Strict On

Friend Class NetDateTimeOffsetProvider
    Implements IDateTimeOffsetProvider

    Public ReadOnly Property Now As DateTimeOffset Implements IDateTimeOffsetProvider.Now
        Get
            Return DateTimeOffset.Now
        End Get
    End Property
End Class
