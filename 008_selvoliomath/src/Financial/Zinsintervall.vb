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
        ''' <summary>The name 007 uses: a yearly rate over the days of the year.</summary>
        Tag_im_Jahr = Jahr
    End Enum

End Namespace
