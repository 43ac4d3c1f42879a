' Declares a Decimal-based interest contract alongside IZinsengine, with Verzinsung and Abzinsung
' over a date range and BerechneTageszins for a single date. Minimum and maximum rates are
' nullable, the special rate table can be any IEnumerable, and the period is a Zinsintervall
' instead of a TZeitraum. Rounding is off unless bRunden is passed as True, which is the opposite
' of the default in IZinsengine.
Namespace Financial

    Public Interface IZinsengineAlternative

        ''' <summary>
        ''' Zinsintervall.Tag_im_Jahr has the same value as Jahr, so an implementation receives both
        ''' as Jahr.
        ''' </summary>
        Function BerechneLineareVerzinsung(dateVon As Date,
                                           dateBis As Date,
                                           betrag As Decimal,
                                           zinssatzInProzent As Decimal,
                                           mindestZinssatzInProzent As Decimal?,
                                           hoechstZinssatzInProzent As Decimal?,
                                           zinstagZusaetzlich As Boolean,
                                           intervall As Zinsintervall,
                                           methode As TZinsmethode,
                                           sonderzinstabelle As IEnumerable(Of SonderzinsEintrag),
                                           Optional bRunden As Boolean = False) As ZinsergebnisAlternative

        ''' <summary>
        ''' TZinsmethode aliases such as a365_360, Deutschland and Tagzinsmethode equal
        ''' zmEurozinsmethode, so the implementation sees only that value.
        ''' </summary>
        Function BerechneLineareAbzinsung(dateVon As Date,
                                          dateBis As Date,
                                          betrag As Decimal,
                                          zinssatzInProzent As Decimal,
                                          mindestZinssatzInProzent As Decimal?,
                                          hoechstZinssatzInProzent As Decimal?,
                                          zinstagZusaetzlich As Boolean,
                                          intervall As Zinsintervall,
                                          methode As TZinsmethode,
                                          sonderzinstabelle As IEnumerable(Of SonderzinsEintrag),
                                          Optional bRunden As Boolean = False) As ZinsergebnisAlternative

        ''' <summary>
        ''' There is no bRunden parameter, so the returned Decimal is rounded only as the
        ''' implementation chooses.
        ''' </summary>
        Function BerechneTageszins(dateOfInterest As Date,
                                   betrag As Decimal,
                                   zinssatzInProzent As Decimal,
                                   mindestZinssatzInProzent As Decimal?,
                                   hoechstZinssatzInProzent As Decimal?,
                                   intervall As Zinsintervall,
                                   methode As TZinsmethode,
                                   sonderzinstabelle As IEnumerable(Of SonderzinsEintrag)) As Decimal

    End Interface

End Namespace
