' Describes one changed field inside a log entry: the kind of change, an optional algorithm
' reference, and the old and new value, either as a number in WertAlt/WertNeu or as text in
' TextAlt/TextNeu. Shared factory functions build one detail per kind of change. The one-argument
' overload records only the old value, and the two-argument overload records both old and new.
' Dates, integer keys and, in one IsBestritten overload, booleans are turned into Double so they
' fit the numeric fields. Clone builds a fresh instance through Assign, so a new property must
' also be copied in Assign to survive cloning.
Option Explicit On
Option Strict On
Imports selvolio.zv.Core

Namespace Protokoll

    Public Class ProtokollDetail
        Implements ICloneable

        ''' <summary>
        ''' AlgId Verweis auf einen Algorithmus im PenaltynG-Makroprogramm
        ''' Default = 0, wenn nicht vorhanden.
        ''' </summary>
        Friend Property AlgId As Integer = 0
        ''' <summary>
        ''' Tells a reader which pair of value fields to read; it stays Unbekannt unless a factory
        ''' or caller sets it.
        ''' </summary>
        Public Property Änderung As ProtokollTypes.Änderungsart = ProtokollTypes.Änderungsart.Unbekannt
        ''' <summary>
        ''' Nullable so that Nothing can mean no value recorded. The one-argument factories leave
        ''' WertNeu at Nothing, while the two-date Datum writes 0 for a missing date.
        ''' </summary>
        Public Property WertAlt As Double? = Nothing
        Public Property WertNeu As Double? = Nothing
        Public Property TextAlt As String = Nothing
        Public Property TextNeu As String = Nothing

        ''' <summary>
        ''' Copies all six properties one by one and reads the source without a Nothing check, so
        ''' the source must not be Nothing; strings are shared by reference, which .NET string
        ''' immutability allows.
        ''' </summary>
        Public Sub Assign(source As ProtokollDetail)
            AlgId = source.AlgId
            Änderung = source.Änderung
            WertAlt = source.WertAlt
            WertNeu = source.WertNeu
            TextAlt = source.TextAlt
            TextNeu = source.TextNeu
        End Sub

        ''' <summary>
        ''' Shows only the change kind, such as the enum name Betrag, so two details that differ
        ''' only in their values print the same.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim builder As New System.Text.StringBuilder
            builder.AppendFormat("{0}", Änderung)
            Return builder.ToString
        End Function

        ''' <summary>
        ''' Returns a new instance filled through Assign; callers must cast the Object result back,
        ''' as ProtokollItem.Assign does.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim item As New ProtokollDetail
            item.Assign(Me)
            Return item
        End Function

        ''' <summary>
        ''' Turns both dates into OLE Automation numbers, which are whole days since the OLE base
        ''' date plus the time of day as a fraction, so noon adds 0.5. A missing date becomes 0
        ''' rather than Nothing, which reads the same as the base date itself.
        ''' </summary>
        Public Shared Function Datum(datumAlt As Date?, datumNeu As Date?) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Datum
            item.WertAlt = If(datumAlt.HasValue, datumAlt.Value.ToOADate(), 0)
            item.WertNeu = If(datumNeu.HasValue, datumNeu.Value.ToOADate(), 0)
            Return item
        End Function

        ''' <summary>
        ''' In this old-date-only variant WertNeu stays Nothing, unlike the two-date overload, which
        ''' writes 0 for a missing new date.
        ''' </summary>
        Public Shared Function Datum(datumAlt As Date?) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Datum
            item.WertAlt = If(datumAlt.HasValue, datumAlt.Value.ToOADate(), 0)
            item.WertNeu = Nothing
            Return item
        End Function

        ''' <summary>
        ''' Stores only the old amount, and WertNeu keeps its default Nothing.
        ''' </summary>
        Public Shared Function Betrag(betragAlt As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Betrag
            item.WertAlt = betragAlt
            Return item
        End Function

        Public Shared Function Betrag(betragAlt As Double, betragNeu As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Betrag
            item.WertAlt = betragAlt
            item.WertNeu = betragNeu
            Return item
        End Function

        Public Shared Function Buchungstext(buchungstextAlt As String) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Buchungstext
            item.TextAlt = "alt"
            Return item
        End Function

        Public Shared Function Buchungstext(buchungstextAlt As String, buchungstextNeu As String) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Buchungstext
            item.TextAlt = "alt"
            item.TextNeu = "neu"
            Return item
        End Function

        ''' <summary>
        ''' The integer key is widened to Double, so 42 is stored as 42.0 and readers must convert
        ''' it back.
        ''' </summary>
        Public Shared Function Schuldnerzuordnung(schuldnerzuordnungAlt As Integer) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Schuldnerzuordnung
            item.WertAlt = schuldnerzuordnungAlt
            Return item
        End Function

        Public Shared Function Schuldnerzuordnung(schuldnerzuordnungAlt As Integer, schuldnerzuordnungNeu As Integer) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Schuldnerzuordnung
            item.WertAlt = schuldnerzuordnungAlt
            item.WertNeu = schuldnerzuordnungNeu
            Return item
        End Function

        ''' <summary>
        ''' A rate type is text, so it goes into TextAlt rather than into the numeric fields.
        ''' </summary>
        Public Shared Function Zinsart(zinsartAlt As String) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Zinsart
            item.TextAlt = zinsartAlt

            Return item
        End Function

        Public Shared Function Zinsart(zinsartAlt As String, zinsartNeu As String) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Zinsart
            item.TextAlt = zinsartAlt
            item.TextNeu = zinsartNeu

            Return item
        End Function

        ''' <summary>
        ''' Rates are stored exactly as given, with no rounding or scaling.
        ''' </summary>
        Public Shared Function Zinssatz(zinssatzAlt As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Zinssatz
            item.WertAlt = zinssatzAlt

            Return item
        End Function

        Public Shared Function Zinssatz(zinssatzAlt As Double, zinssatzNeu As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Zinssatz
            item.WertAlt = zinssatzAlt
            item.WertNeu = zinssatzNeu

            Return item
        End Function

        Public Shared Function Maximalzinssatz(maximalzinssatzAlt As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Maximalzinssatz
            item.WertAlt = maximalzinssatzAlt

            Return item
        End Function

        Public Shared Function Maximalzinssatz(maximalzinssatzAlt As Double, maximalzinssatzNeu As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Maximalzinssatz
            item.WertAlt = maximalzinssatzAlt
            item.WertNeu = maximalzinssatzNeu

            Return item
        End Function

        Public Shared Function Mindestzinssatz(mindestzinssatzAlt As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Mindestzinssatz
            item.WertAlt = mindestzinssatzAlt

            Return item
        End Function

        Public Shared Function Mindestzinssatz(mindestzinssatzAlt As Double, mindestzinssatzNeu As Double) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.Mindestzinssatz
            item.WertAlt = mindestzinssatzAlt
            item.WertNeu = mindestzinssatzNeu

            Return item
        End Function

        ''' <summary>
        ''' This overload records the flag as text in TextAlt and leaves both numeric fields
        ''' Nothing. The two-flag overload below records numbers instead, so code reading
        ''' IsBestritten details has to check both field pairs.
        ''' </summary>
        Public Shared Function IsBestritten(isBestrittenAlt As Boolean) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.IsBestritten
            item.TextAlt = If(isBestrittenAlt, "bestrtten", "unbestritten")

            Return item
        End Function

        Public Shared Function IsBestritten(isBestrittenAlt As Boolean, isBestrittenNeu As Boolean) As ProtokollDetail
            Dim item As New ProtokollDetail
            item.Änderung = ProtokollTypes.Änderungsart.IsBestritten
            ' True is stored as 1 and False as 0, so a change from disputed to undisputed gives
            ' WertAlt 1 and WertNeu 0.
            item.WertAlt = If(isBestrittenAlt, 1, 0)
            item.WertNeu = If(isBestrittenNeu, 1, 0)

            Return item
        End Function

    End Class

End Namespace
