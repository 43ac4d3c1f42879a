' Holds one account booking that has not yet been integrated: its date, total amount, currency,
' dictation mark, text and file number, the shares of expenses, fees and third-party money, and
' the VAT rate, plus six reserved integer slots. Every property is a plain get/set over its
' backing field, with no validation and no derived values. The DisplayName attributes from
' System.ComponentModel supply the captions when instances are bound to a grid or property view;
' the reserved slots have none and appear under their own names. clsNichtIntegriertSql fills
' instances through the full constructor, and its insert reads the same properties back out.
Option Strict Off
Option Explicit On
Imports System.ComponentModel

Public Class Aktenbuchung_Nichtintegriert

    ''' <summary>
    ''' Backing fields keep the type defaults until a setter or the full constructor runs: Nothing
    ''' for the strings, zero for the numbers and the default Date.
    ''' </summary>
    Private _dtDatum As Date
    Private _rBetrag As Double
    Private _sWährung As String
    Private _sDiktatzeichen As String
    Private _sBuchungstext As String
    Private _sAktennummer As String
    Private _rAuslagen As Double
    Private _rGebühren As Double
    Private _rFremdgeld As Double
    Private _rMwStSatz As Double

    ''' <summary>
    ''' Of the reserved slots, only _iRsvd0 is filled by the full constructor, where it carries the
    ''' done flag; clsNichtIntegriertSql writes it back as iErledigt.
    ''' </summary>
    Private _lRsvd0 As Integer
    Private _lRsvd1 As Integer
    Private _lRsvd2 As Integer

    Private _iRsvd0 As Short
    Private _iRsvd1 As Short
    Private _iRsvd2 As Short



    ''' <summary>
    ''' Datum der Buchung
    ''' </summary>
    <DisplayName("Datum")>
    Public Property dtDatum() As Date
        Get
            Return _dtDatum
        End Get
        Set(ByVal Value As Date)
            _dtDatum = Value
        End Set
    End Property

    ''' <summary>
    ''' Buchungsbetrag in Hauswährung
    ''' </summary>
    <DisplayName("Betrag")>
    Public Property rBetrag() As Double
        Get
            Return _rBetrag
        End Get
        Set(ByVal Value As Double)
            _rBetrag = Value
        End Set
    End Property

    ''' <summary>
    ''' Währung der Buchung, in Ausnahmefällen kann in einer anderen Währung als der Hauswährung im aufnehmenden Akten- oder Finanzkreiskota gebucht werden
    ''' </summary>
    <DisplayName("Währung")>
    Public Property sWährung() As String
        Get
            Return _sWährung
        End Get
        Set(ByVal Value As String)
            _sWährung = Value
        End Set
    End Property

    ''' <summary>
    ''' Diktatzeichen des Erstellers des Buchung
    ''' </summary>
    <DisplayName("DZ")>
    Public Property sDiktatzeichen() As String
        Get
            Return _sDiktatzeichen
        End Get
        Set(ByVal Value As String)
            _sDiktatzeichen = Value
        End Set
    End Property

    ''' <summary>
    ''' Buchungstext für das Aktenkonto
    ''' </summary>
    <DisplayName("Text")>
    Public Property sBuchungstext() As String
        Get
            Return _sBuchungstext
        End Get
        Set(ByVal Value As String)
            _sBuchungstext = Value
        End Set
    End Property

    ''' <summary>
    ''' Aktennummer
    ''' </summary>
    <DisplayName("Akte")>
    Public Property sAktennummer() As String
        Get
            Return _sAktennummer
        End Get
        Set(ByVal Value As String)
            _sAktennummer = Value
        End Set
    End Property

    ''' <summary>
    ''' anteiliger Auslagenbetrag am Buchungsbetrag. Dieser Betrag wird für die Berechnung der MwSt verwendet.
    ''' </summary>
    <DisplayName("Auslagen")>
    Public Property rAuslagen() As Double
        Get
            Return _rAuslagen
        End Get
        Set(ByVal Value As Double)
            _rAuslagen = Value
        End Set
    End Property

    ''' <summary>
    ''' anteiliger Gebührenbetrag am Buchungsbetrag. Dieser Betrag wird für die Berechnung der MwSt verwendet
    ''' </summary>
    <DisplayName("Gebühren")>
    Public Property rGebühren() As Double
        Get
            Return _rGebühren
        End Get
        Set(ByVal Value As Double)
            _rGebühren = Value
        End Set
    End Property

    ''' <summary>
    ''' Anteiliger Fremdgeld-Betrag am Buchungsbetrag
    ''' </summary>
    <DisplayName("Fremdgeld")>
    Public Property rFremdgeld() As Double
        Get
            Return _rFremdgeld
        End Get
        Set(ByVal Value As Double)
            _rFremdgeld = Value
        End Set
    End Property

    ''' <summary>
    ''' MwSt-Satz als Zahl zwischen 0 und 1. 1 = 100% MwSt . 0.3457= 34,57% MwSt
    ''' </summary>
    <DisplayName("MwSt %")>
    Public Property rMwStSatz() As Double
        Get
            ' No range check is made, so a rate outside 0 to 1 is stored as given.
            Return _rMwStSatz
        End Get
        Set(ByVal Value As Double)
            _rMwStSatz = Value
        End Set
    End Property


    Public Property lRsvd0() As Integer
        Get
            Return _lRsvd0
        End Get
        Set(ByVal Value As Integer)
            _lRsvd0 = Value
        End Set
    End Property

    Public Property lRsvd1() As Integer
        Get
            Return _lRsvd1
        End Get
        Set(ByVal Value As Integer)
            _lRsvd1 = Value
        End Set
    End Property

    Public Property lRsvd2() As Integer
        Get
            Return _lRsvd2
        End Get
        Set(ByVal Value As Integer)
            _lRsvd2 = Value
        End Set
    End Property

    Public Property iRsvd0() As Short
        Get
            Return _iRsvd0
        End Get
        Set(ByVal Value As Short)
            _iRsvd0 = Value
        End Set
    End Property

    Public Property iRsvd1() As Short
        Get
            Return _iRsvd1
        End Get
        Set(ByVal Value As Short)
            _iRsvd1 = Value
        End Set
    End Property

    Public Property iRsvd2() As Short
        Get
            Return _iRsvd2
        End Get
        Set(ByVal Value As Short)
            _iRsvd2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default; callers then set the properties one by one.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter order differs from the property order: currency comes after the VAT rate.
    ''' Erledigt and Unterakte are not kept as properties of their own but are folded into iRsvd0
    ''' and the file number.
    ''' </summary>
    Public Sub New(ByVal Datum As Date, ByVal Betrag As Double, ByVal sDZ As String, ByVal sText As String, ByVal sAkte As String, Auslagen As Double, Gebühren As Double, Fremdgeld As Double, MWSatz As Double, Waehrung As String, erledigt As Integer, Unterakte As Integer)
        dtDatum = Datum      'Buchungsdatum
        rBetrag = Betrag     'Betrag der Buchung
        sDiktatzeichen = sDZ      'Diktatzeichen der Buchung
        sBuchungstext = sText     'Buchungstext
        sAktennummer = sAkte        '10 stellige Akte ohne Unterakte
        ' A positive sub-file number is appended with a hyphen, so sAkte "0000012323" with
        ' Unterakte 2 becomes "0000012323-2". Zero or a negative value leaves the number as
        ' passed, which is how clsNichtIntegriertSql calls it.
        If Unterakte > 0 Then
            sAktennummer = sAktennummer & "-" & Unterakte.ToString
        End If
        rAuslagen = Auslagen
        rGebühren = Gebühren
        rFremdgeld = Fremdgeld
        rMwStSatz = MWSatz
        sWährung = Waehrung
        ' With Option Strict Off, the Integer is narrowed to Short implicitly; under the default
        ' integer checks, a value outside -32768 to 32767 raises an OverflowException at run time.
        iRsvd0 = erledigt
    End Sub
End Class
