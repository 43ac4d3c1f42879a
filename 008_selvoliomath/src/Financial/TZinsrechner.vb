Namespace Financial

    ''' <summary>
    ''' Values are explicit, so stored numbers stay stable although zaFestzinsPM follows
    ''' zaTageszinsPromille.
    ''' </summary>
    Public Enum TZinsart
        zaFestzinsPA = 0
        zaBasiszins = 1
        zaKorrent = 2
        zaSonderzins = 3
        zaTageszinsPromille = 4
        zaFestzinsPM = 5
    End Enum

    ''' <summary>
    ''' Numbered implicitly from zzJahr = 0, like the other enums without initialisers here.
    ''' Reordering members changes their stored values.
    ''' </summary>
    Public Enum TZeitraum
        zzJahr
        zzHalbjahr
        zzQuartal
        zzMonat
        zzTag
        ' Names of the callers (012 Forderungskonto): day-count conventions whose rates are yearly.
        Taeglich = zzJahr
        T30_360 = zzJahr
        ActActAbBGB212 = zzJahr
    End Enum

    Public Enum TZinsmethode

        ''' <summary>Die deutsche "Zinsmethode"</summary>
        zmDeutscheZinsmethode

        ''' <summary>Die "Euromethode". Es handelt sich hierbei um eine Abwandlung der französischen Zinsmethode.</summary>
        zmEffektivzinsmethode

        ''' <summary>Die "Eurozinsmethode"</summary>
        zmEurozinsmethode

        ''' <summary>Die "Englische Zinsmethode"</summary>
        zmEnglischeZinsmethode

        ''' <summary>Die "Amerikanische Zinsmethode"</summary>
        zmAmerikanischeZinsmethode

        ''' <summary>Die "Deutsche Bankenmethode" gilt für Februar 30 Tage</summary>
        zmBankenmethodeFebruar30Tage

        ''' <summary>Die "Deutsche Bankenmethode" gilt ohne Februar 30 Tage</summary>
        zmBankenmethodeOhneFebruar30Tage

        ' Names of the callers (007 clsFunktionen, 012 Interest and Forderungskonto). Without the
        ' bank method the callers count actual days over 360 ("a365_360"), with it 30/360.
        Deutschland = zmEurozinsmethode
        Bankenmethode_Februar_mit_30_Tage = zmBankenmethodeFebruar30Tage
        Bankenmethode_Februar_mit_28_und_29_Tage = zmBankenmethodeOhneFebruar30Tage
        Kalender = zmEffektivzinsmethode
        EuroMethodeTaggenau360 = zmEurozinsmethode
        Bankenmethode30Per360 = zmBankenmethodeFebruar30Tage
        Bankenmethode5Per360 = zmBankenmethodeOhneFebruar30Tage
        Amerikanische = zmAmerikanischeZinsmethode
        Deutsche = zmDeutscheZinsmethode
        Englische = zmEnglischeZinsmethode
        Zinsjahr = zmDeutscheZinsmethode
        Tagzinsmethode = zmEurozinsmethode
        a365_360 = zmEurozinsmethode
        Bankenmethode = zmDeutscheZinsmethode
        GermanBanksMethod = zmDeutscheZinsmethode

    End Enum

    Public Enum TIntervalltyp
        itErsterTag
        itLetzterTag
        itErsterLetzerTag
    End Enum

    Public Enum TRundungsmethode
        rmMathematisch
        rmKaufmaennisch
        rm10Cent
        kaufmaennisch = rmKaufmaennisch
        kfm = rmKaufmaennisch
    End Enum

    ''' <summary>
    ''' Erster = 1 and Letzter = 2 come from implicit numbering, giving Beide = 3. Inserting a
    ''' member before them breaks the single-bit values.
    ''' </summary>
    <Flags>
    Public Enum RandtageBeruecksichtigen
        None
        Erster
        Letzter
        Beide = Erster Or Letzter
    End Enum

End Namespace
