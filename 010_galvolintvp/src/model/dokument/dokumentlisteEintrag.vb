' Plain data record for one entry of a document list, with the primary document's descriptive
' values, signature and datamatrix flags, dates, a message type and a reference to a following
' document. The constructor sets only LoadType, Datum and signaturFlag. Every other value starts
' as Nothing or its type's default, and no setter validates its input. DokMgrModel keeps an array
' of these entries.
Namespace model.dokument

Public Class dokumentlisteEintrag


#Region "EIgenschaften"

#Region "enumeration"

    Public Enum nachrichtenTyp
        normalerTyp
        ervNachricht
    End Enum

#End Region

#Region "Allgemein"

    Private _strPrimaerdokumentTitel As String
    Public Property PrimaerdokumentTitel() As String
        Get
            Return _strPrimaerdokumentTitel
        End Get
        Set(ByVal iValue As String)
            _strPrimaerdokumentTitel = iValue
        End Set
    End Property

    Private _strPrimaerdokumentDateiname As String
    Public Property PrimaerdokumentDateiname() As String
        Get
            Return _strPrimaerdokumentDateiname
        End Get
        Set(ByVal iValue As String)
            _strPrimaerdokumentDateiname = iValue
        End Set
    End Property

    Private _strPrimaerdokumentNummer As String
    Public Property PrimaerdokumentNummer() As String
        Get
            Return _strPrimaerdokumentNummer
        End Get
        Set(ByVal iValue As String)
            _strPrimaerdokumentNummer = iValue
        End Set
    End Property

    Private _sigflag As Boolean
    Public Property signaturFlag() As Boolean
        Get
            Return _sigflag
        End Get
        Set(ByVal iValue As Boolean)
            _sigflag = iValue
        End Set
    End Property

    Private _strGrundSignaturFlag As String
    ''' <summary>
    ''' An Integer property backed by a String field, so setting 3 stores "3" and reading converts
    ''' it back. An unset field reads as 0, and a non-numeric string in the field would throw an
    ''' InvalidCastException on read.
    ''' </summary>
    Public Property GrundsignaturFlag() As Integer
        Get
            Return _strGrundSignaturFlag
        End Get
        Set(ByVal iValue As Integer)
            _strGrundSignaturFlag = iValue
        End Set
    End Property

    Private _StrStichtag As String
    ''' <summary>
    ''' Kept as a String, unlike Datum, so no date parsing or checking happens here.
    ''' </summary>
    Public Property Stichtag() As String
        Get
            Return _StrStichtag
        End Get
        Set(ByVal Value As String)
            _StrStichtag = Value
        End Set
    End Property

    Private _strOriginalformat As String
    Public Property Originalformat() As String
        Get
            Return _strOriginalformat
        End Get
        Set(ByVal iValue As String)
            _strOriginalformat = iValue
        End Set
    End Property

    Private _strErsteller As String
    Public Property Ersteller() As String
        Get
            Return _strErsteller
        End Get
        Set(ByVal iValue As String)
            _strErsteller = iValue
        End Set
    End Property

    ''' <summary>
    ''' Datum and Uhrzeit are both full DateTime values, and nothing strips the time from one or the
    ''' date from the other. Uhrzeit stays DateTime.MinValue until it is set.
    ''' </summary>
    Private _datDatum As Date
    Public Property Datum() As Date
        Get
            Return _datDatum
        End Get
        Set(ByVal iValue As Date)
            _datDatum = iValue
        End Set
    End Property

    Private _uhrDatum As DateTime
    Public Property Uhrzeit() As DateTime
        Get
            Return _uhrDatum
        End Get
        Set(ByVal iValue As DateTime)
            _uhrDatum = iValue
        End Set
    End Property

    ''' <summary>
    ''' The field has no As clause, so it is an Object. The String property converts it on read, and
    ''' an unset field reads back as Nothing.
    ''' </summary>
    Private _strVirtualPath
    Public Property VirtualPath() As String
        Get
            Return _strVirtualPath
        End Get
        Set(ByVal iValue As String)
            _strVirtualPath = iValue
        End Set
    End Property

    Private _loadtype As nachrichtenTyp
    Public Property LoadType() As nachrichtenTyp
        Get
            Return _loadtype
        End Get
        Set(ByVal value As nachrichtenTyp)
            _loadtype = value
        End Set
    End Property

    Private _datamatrix As Boolean
    Public Property Datamatrix() As Boolean
        Get
            Return _datamatrix
        End Get
        Set(ByVal value As Boolean)
            _datamatrix = value
        End Set
    End Property

#End Region

#Region "Nachkommende Dokumente"

    ''' <summary>
    ''' VerweisDokumentNummer and VerweisDateiname are independent strings. Nothing keeps them
    ''' consistent with each other or with the primary values.
    ''' </summary>
    Private _verweisDokumentNummer As String
    Public Property VerweisDokumentNummer() As String
        Get
            Return _verweisDokumentNummer
        End Get
        Set(ByVal Value As String)
            _verweisDokumentNummer = Value
        End Set
    End Property

    Private _verweisDateiname As String
    Public Property VerweisDateiname() As String
        Get
            Return _verweisDateiname
        End Get
        Set(ByVal Value As String)
            _verweisDateiname = Value
        End Set
    End Property

#End Region

#End Region

#Region "Konstruktoren"

    Public Sub New()
        LoadType = nachrichtenTyp.normalerTyp
        ' Date.Today is taken at construction and is midnight of that day, so an entry keeps the
        ' day it was created.
        Datum = Date.Today
        signaturFlag = False
    End Sub

#End Region

End Class


End Namespace
