' Exposes the configured date formats and date texts as shared members that forward to
' modRADatumF, and builds .NET custom date format strings for four placeholder kinds from runtime
' settings.
Imports galvolin.bu.wdm.modRADatumF
Imports galvolin.common.ramain

Public Class RADatumsformat

    ''' <summary>
    ''' Vebreitet im gesamten Code
    ''' </summary>
    ''' <value>Tag per "%1" Monat per "%2<para></para>Jahr mit 2,  3 oder 4 Stellen per "%3"</value>
    Public Shared ReadOnly Property PlatzhalterDollar6 As String
        Get
            ' True requests the placeholder form; DatumsFormat passes False for the configured
            ' format.
            Return GibRAdatumsformat(True)
        End Get
    End Property

    ''' <summary>
    ''' Das ist das Datumsformat, wie es in den Einstellungen konfiguriert ist.
    ''' </summary>
    ''' <value>Datumsformat.</value>
    Public Shared ReadOnly Property DatumsFormat() As String
        Get
            Return GibRAdatumsformat(False)
        End Get
    End Property

    <Obsolete("Bitte einfach GibRADatum benutzen")>
    Public Shared Function FormatiertesDatum(ByVal dtDatum As Date) As String
        Return GibRADatum(dtDatum)
    End Function


    Public Shared Function GibRAdatumsformat(bNurPlatzhalter As Boolean) As String
        Return modRADatumF.GibRAdatumsformat(bNurPlatzhalter, False)
    End Function

    Public Shared Function GibRADatum(dDatum As Date, Optional GgfMitOrtsAngabe As Boolean = False) As String
        Return modRADatumF.GibRADatum(dDatum, GgfMitOrtsAngabe)
    End Function

    Public Enum ENUM_PARAMETER
        PARAMETER_TgDatum

        PARAMETER_TG_Datum

        PARAMETER_WTgDatum
        PARMAETER_WTG_Datum
    End Enum

    ''' <summary>
    ''' The year has four digits when RADat(185) contains "100", otherwise two. Example: without
    ''' "100", PARAMETER_WTgDatum gives "dddd, dd.MM.yy". Any other value falls back to
    ''' DatumsFormat.
    ''' </summary>
    Public Shared Function GibPlatzhalterDatumsFormat(iPlatzhalter As ENUM_PARAMETER) As String
        Dim JJ_Format As String
        If RARuntime.Instance.RADat(185).Contains("100") Then
            JJ_Format = "yyyy"
        Else
            JJ_Format = "yy"
        End If

        Select Case iPlatzhalter
            Case ENUM_PARAMETER.PARAMETER_TG_Datum
                Return GibTagFormatiert() & ". MMMM " & JJ_Format
            Case ENUM_PARAMETER.PARAMETER_TgDatum
                ' An "i" in RADat(9) selects year-month-day order, e.g. "yyyy-MM-dd".
                If RARuntime.Instance.RADat(9).Contains("i") Then
                    Return JJ_Format & "-MM-dd"
                Else
                    Return "dd.MM." & JJ_Format
                End If
            Case ENUM_PARAMETER.PARAMETER_WTgDatum
                Return "dddd, dd.MM." & JJ_Format
            Case ENUM_PARAMETER.PARMAETER_WTG_Datum
                Return "dddd, " & GibTagFormatiert() & ". MMMM " & JJ_Format

        End Select
        Return DatumsFormat

    End Function

End Class
