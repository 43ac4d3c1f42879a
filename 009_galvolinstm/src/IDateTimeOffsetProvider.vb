''' <summary>
''' Liefert die aktuelle Zeit.
''' </summary>
Friend Interface IDateTimeOffsetProvider

    ''' <summary>
    ''' Gibt die aktuelle Zeit zurück.
    ''' </summary>
    ReadOnly Property Now() As DateTimeOffset

End Interface
