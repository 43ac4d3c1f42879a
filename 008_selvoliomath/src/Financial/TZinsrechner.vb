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
