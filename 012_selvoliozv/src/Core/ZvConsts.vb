Namespace Core
	''' <summary>
	''' Public Const values are copied into calling assemblies at compile time, so changing one
	''' requires rebuilding them, while the ReadOnly dates are read at run time. "00.00.00" and
	''' "44.44.44" are not valid calendar dates, so neither can be mistaken for a real interest
	''' start. QuotenFormatstring "#0.0##" shows one to three decimals: 12 gives "12.0" and 1.23456
	''' gives "1.235". GrenzwertBetragseingabe is 10^11 = 100,000,000,000.
	''' KatalognummerSonstigerAnspruch 99 is the upper end of the range Fill accepts. DmEndeDatum
	''' ends at 23:59:59, so its whole last day counts.
	''' </summary>
	Public Module ZvConsts

		''' <summary>
		''' Der Name des Loggers
		''' </summary>
		Friend Const LoggerName As String = "zv.bu"

		''' <summary>
		''' Der Basispfad in die Registry
		''' </summary>
		Public Const RegistryKeyBasePath As String = "Software\SELVOLIO\SELVOLIO\" +
													 "Zwangsvollstreckung"

		''' <summary>
		''' Die Konstante für die Übergabe von AZZV an AZSU als Beginn des Zinszeitraumes.
		''' Die exakte Verrechnungsweise ist dann noch später festzulegen.
		''' </summary>
		Public Const ZinsenAbZustellung As String = "00.00.00"

		''' <summary>
		''' Die Konstante für die Übergabe von AZZV an AZSU als Beginn des Zinszeitraumes.
		''' Die exakte Verrechnungsweise ist dann noch später festzulegen.
		''' </summary>
		Public Const ZinsenAbMbAntrag As String = "44.44.44"

		''' <summary>
		''' Für Format-ops der Anzeige
		''' </summary>
		''' <remarks>September 2023</remarks>
		Public Const QuotenFormatstring As String = "#0.0##"

		''' <summary>
		''' Grenzwert für Betragseingaben
		''' </summary>
		''' <remarks>September 2023</remarks>
		Private Const _GrenzwertBetragseingabe As Double = 10 ^ 11

		''' <summary>
		''' Für die Prüfung von Betragseingabe
		''' </summary>
		''' <remarks>September 2023</remarks>
		Public Const GrenzwertBetragseingabe As Double = _GrenzwertBetragseingabe

		''' <summary>
		''' Toleranz bei der Klassifikation von Zahlungsvorgängen. Siehe insbesondere CLS_Zahlungen.vb
		''' </summary>
		''' <remarks>September 2023</remarks>
		Public Const CompareDiff As Double = 0.0001

		''' <summary>
		''' Konstante für den Text "Zahlungsaufforderung".
		''' </summary>
		Public Const Zahlungsaufforderung As String = "Zahlungsaufforderung"

		''' <summary>
		''' Konstante für Text "Rechnung".
		''' </summary>
		Public Const Rechnung As String = "Rechnung"

		''' <summary>
		''' Standard-Katalognummer 
		''' </summary>
		Public Const KatalognummerSonstigerAnspruch As Integer = 99

		''' <summary>
		''' Text für Unterkonten
		''' </summary>
		<Obsolete>
		Public Const StrUnterkonto As String = " Ukto."

		''' <summary>
		''' Basiszinsdatum für festgesetzte Kosten
		''' </summary>
		Public ReadOnly FestgesetzteKostenBasiszinsDatum As Date = New Date(2001, 10, 1)

		''' <summary>
		''' Start des Euro
		''' </summary>
		Public ReadOnly EurostartDatum As Date = New Date(2002, 1, 1)

		''' <summary>
		''' Start des RVG
		''' </summary>
		Public ReadOnly RvgStartdatum As Date = New Date(2004, 7, 1)

		''' <summary>
		''' Ende der DM
		''' </summary>
		Public ReadOnly DmEndeDatum As Date = New Date(2002, 2, 28, 23, 59, 59)

		''' <summary>
		''' Kleinstes Buchungsdatum
		''' </summary>
		Public ReadOnly MinBuchungsdatum As Date = New Date(1900, 1, 1)

		''' <summary>
		''' Kleinstes Zinsbeginndatum
		''' </summary>
		Public ReadOnly MinZinsbeginndatum As Date = New Date(1940, 1, 1)

		''' <summary>
		''' Größtes Zinsbeginndatum
		''' </summary>
		Public ReadOnly MaxZinsbeginndatum As Date = New Date(2069, 12, 31)

		''' <summary>
		''' Standardwert für den maximalen Zins
		''' </summary>
		Friend Const DefaultMaximalZins As Decimal = 1000D

		''' <summary>
		''' Standardwert für den Mindestzins
		''' </summary>
		Friend Const DefaultMindestZins As Decimal = 0D
	End Module
End Namespace
