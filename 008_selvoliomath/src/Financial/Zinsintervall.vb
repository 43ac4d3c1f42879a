Namespace Financial

    ''' <summary>
    ''' Das Interval, über das sich sämtliche Krediteinträge erstrecken. 
    ''' Es werden nur Überschneidungen innerhalb des gesetzten Intervals berücksichtig.
    ''' </summary>
    Public Enum Zinsintervall
        ''' <summary>
        ''' None = 0, so an unset Zinsintervall is None.
        ''' </summary>
        None
        Tag
        Monat
        Jahr
    End Enum

End Namespace
