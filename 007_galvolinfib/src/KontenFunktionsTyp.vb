' Account function types as distinct powers of two, so one value can carry several types and be
' tested with And.
Imports System.ComponentModel
Public Enum KontenFunktionsTyp
    <Description("kein")> None = 0

#Region "Ertragskonten"

    <Description("Bestandskonten")> Bestand = 1
    <Description("Finanzkonten")> Finanzen = 2
    <Description("Buchführungskonten-Transitkonten")> UmbuchungTransit = 4
    <Description("Auslagenkonten")> Auslagen = 8
    <Description("Fremdgeldkonten")> Fremdgeld = 16
    <Description("Privatkonten")> Privat = 32

    <Description("Aufwandskonten")> Aufwand = 64
    <Description("Erlöskonten")> Erloese = 128

    ''' <summary>
    ''' Standard is 255, the Or of all eight flags from Bestand (1) up to Erloese (128).
    ''' </summary>
    <Description("Bestands und Erlöskonten")> Standard = 255
#End Region

    <Description("Sachbearbeiterkonto")> Sachbearbeiter = 256
    <Description("Referatskonto")> Referat = 512
    ''' <summary>
    ''' SBRef is 256 Or 512, which is 768.
    ''' </summary>
    <Description("SB/Ref.")> SBRef = Sachbearbeiter Or Referat

    <Description("Hilfskonten")> BWA = 1024
    <Description("Afa")> Afa = 2048

    <Description("E/U-Formular")> EUeFormular = 4096

End Enum
