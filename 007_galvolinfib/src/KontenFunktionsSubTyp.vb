' Bit flags: BWA_Alle combines 1, 2 and 4 into 7, so masking with it matches any BWA variant.
Imports System.ComponentModel
Public Enum KontenFunktionsSubTyp
    <Description("kein")> None = 0

    <Description("BWA Standard")> BWA_Std = 1
    <Description("BWA EA")> BWA_EA = 2
    <Description("BWA Liquid")> BWA_Liq = 4
    <Description("BWA alle")> BWA_Alle = BWA_Std Or BWA_EA Or BWA_Liq

End Enum
