''' <summary>
''' Bits of the conversion state RAPlatz.lKonvertierung (mvarlKonvertierung). RARuntime's start
''' sets the bits 1 to 4194304 it names by number; these names stand for bits it leaves free.
''' </summary>
<Flags>
Public Enum Konvertierung As Integer
    ''' <summary>The personnel and department files lie under \prneu (RABildeReferateName).</summary>
    PR_Struktur_komplett = 4
    ''' <summary>Filing is done by the word processor.</summary>
    Ablage_wg_Winword = 8
End Enum

''' <summary>Conversion bits read by RAclsBenutzer (same state as Konvertierung).</summary>
<Flags>
Public Enum eKonvertierung As Integer
    ''' <summary>Case numbers carry a client part after "-".</summary>
    RACKONV_FREI_4_19_7_3 = 128
End Enum
