Namespace Core
    Public Enum WiedervorlageNichtAufWerktag
        Unverändert
        VortragAufWerktag
        VortragAufVorwerktag
    End Enum

    Public Enum WiedervorlageRhythmus
        Einmalig
        Täglich
        Wöchentlich
        ZweiWöchentlich
        Monatlich
        Vierteljährlich
        Halbjährlich
        Jährlich
    End Enum

    Public Enum Zeitraum
        Tage
        Wochen
        Monate
    End Enum

    ''' <summary>
    ''' A reason for a follow-up date: its number in the reason list (Zauberindex) and its text.
    ''' </summary>
    Public Class Wiedervorlagegrund
        Public Property Zauberindex As Integer
        Public Property Text As String = ""
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Which subject line a cover letter takes.
    ''' </summary>
    Public Enum Betreffauswahl
        Keine
        BetreffMandant
        BetreffGegner
    End Enum

    Public Enum Zahlungsdarstellung
        Einzeln
        Kumuliert
    End Enum

    ''' <summary>
    ''' Switches asked through Parameter.IsSet that have no entry of their own there, so they are off.
    ''' </summary>
    Public Enum ZvParameter
        Verbose = 1001
    End Enum

    Public Enum ParameterTypes
        FOKO_DontRewriteTxt = 1002
    End Enum

    Public Enum ZvEinstellungenKonstante
        ZVT_Neu = 1003
    End Enum
End Namespace
