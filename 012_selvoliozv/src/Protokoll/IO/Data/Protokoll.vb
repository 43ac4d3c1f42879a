' Maps the log tables of a Jet database through LINQ to SQL and converts their rows to and from
' the ProtokollItem and ProtokollDetail objects. DataBase exposes the Allgemein table of summary
' rows and the Details table of change lines; each Detail carries an AlgId stored in the
' NrAllgemein column. The Assign overloads copy field by field in both directions. Writing a row
' packs the Foko account into Kontonummer and a signed Unterkonto text, and reading unpacks both
' again. The comparers let LINQ set operations match rows by Id, or by AlgId and which values are
' present. Utils builds the Jet connection string and looks up the provider factory.
Imports System.Data.Linq.Mapping
Imports selvolio.zv.Data
Imports selvolio.zv.Protokoll
Imports System.Data.Linq
Imports selvolio.zv.Akten
Imports System.Data.Common

Namespace Protokoll.IO.Data

  ''' <summary>
  ''' Hilfsfunktionen zum Zuweisen von Properties.
  ''' </summary>
  Friend Module AssignMethods
    ''' <summary>
    ''' Copies every detail field one to one; this overload and the reverse one below must be kept
    ''' in step when a field is added.
    ''' </summary>
    Public Sub Assign(ByVal this As Detail, ByVal source As ProtokollDetail)
      this.AlgId = source.AlgId
      this.Änderung = source.Änderung
      this.TextAlt = source.TextAlt
      this.TextNeu = source.TextNeu
      this.WertAlt = source.WertAlt
      this.WertNeu = source.WertNeu
    End Sub

    Public Sub Assign(ByVal this As ProtokollDetail, ByVal source As Detail)
      this.AlgId = source.AlgId
      this.Änderung = source.Änderung
      this.TextAlt = source.TextAlt
      this.TextNeu = source.TextNeu
      this.WertAlt = source.WertAlt
      this.WertNeu = source.WertNeu
    End Sub

    Public Sub Assign(ByVal this As Allgemein, ByVal source As ProtokollItem)
      this.Id = source.Id
      this.Aktion = source.Vorgang
      this.Benutzer = source.Benutzer
      ' Stored as its plain integer value; reading it back goes through MapBuchungsart.
      this.Buchungsart = CInt(source.Buchungsart)
      this.Datum = source.Datum

      Dim foko As ZvAktennummer = source.Foko
      ' Kontonummer receives the account's AsAktenindex integer, from which GetFromAktenindex
      ' rebuilds the account on read.
      this.Kontonummer = foko.AsAktenindex
      ' A positive Unteraktennummer takes precedence and is written with a plus sign. Otherwise a
      ' non-empty Unterkonto is written with a minus sign, and otherwise the text is empty. For
      ' example, Unteraktennummer 3 gives "+3" and Unterkonto "A" gives "-A". The column holds at
      ' most three characters.
      If foko.Unteraktennummer > 0 Then
        this.Unterkonto = String.Format("+{0}", foko.Unteraktennummer)
      ElseIf Not String.IsNullOrEmpty(foko.Unterkonto) Then
        this.Unterkonto = String.Format("-{0}", foko.Unterkonto)
      Else
        this.Unterkonto = ""
      End If

      this.Programm = source.Programm
    End Sub

    ''' <summary>
    ''' Four fixed values are mapped explicitly, two of them to Zinsberechnung. Any other number
    ''' keeps only its last two digits before being cast to the enum without a range check, so 1107
    ''' becomes 7 and 42 stays 42.
    ''' </summary>
    Private Function MapBuchungsart(ByVal art As Integer) As ProtokollTypes.Buchungsart
      Dim result As ProtokollTypes.Buchungsart = ProtokollTypes.Buchungsart.Unbekannt
      If art = 1015 Then
        result = ProtokollTypes.Buchungsart.Zinsberechnung
      ElseIf art = 1020 Then
        result = ProtokollTypes.Buchungsart.KostenzinsenRückstand
      ElseIf art = 1022 Then
        result = ProtokollTypes.Buchungsart.ZinsänderungHf
      ElseIf art = 1045 Then
        result = ProtokollTypes.Buchungsart.Zinsberechnung
      Else
        result = CType(art Mod 100, ProtokollTypes.Buchungsart)
      End If
      Return result
    End Function

    ''' <summary>
    ''' Reverses the Allgemein overload above. The Unterkonto text is split back into a sub-account
    ''' number or a sub-account code before GetFromAktenindex rebuilds the account.
    ''' </summary>
    Public Sub Assign(ByVal this As ProtokollItem, ByVal source As Allgemein)
      this.Id = source.Id
      this.Vorgang = source.Aktion
      this.Benutzer = source.Benutzer
      this.Buchungsart = MapBuchungsart(source.Buchungsart)
      this.Datum = source.Datum

      Dim unterkonto = source.Unterkonto
      Dim unteraktennummer As Integer = 0
      ' Only texts longer than one character are parsed. "-A" gives code A; "+3" gives number 3
      ' with an empty code; a non-numeric "+x" gives 0 with an empty code. Shorter texts, or texts
      ' without a leading sign, pass through unchanged as the code.
      If Not String.IsNullOrEmpty(unterkonto) AndAlso unterkonto.Length > 1 Then
        If unterkonto.StartsWith("-") Then
          unterkonto = unterkonto.Substring(1)
        ElseIf unterkonto.StartsWith("+") Then
          Integer.TryParse(unterkonto.Substring(1), unteraktennummer)
          unterkonto = String.Empty
        End If
      End If

      Dim foko As ZvAktennummer = ZvAktennummer.GetFromAktenindex(source.Kontonummer, unteraktennummer, unterkonto)
      this.Foko = foko

      this.Programm = source.Programm
    End Sub
  End Module

  <Database>
  <Provider(GetType(System.Data.Linq.SqlClient.Sql2000Provider))>
  Public Class DataBase
    Inherits DataContext
    ''' <summary>
    ''' Built once from the entity attributes and shared by every DataBase made with the first
    ''' constructor.
    ''' </summary>
    Private Shared mappingSource As MappingSource = New AttributeMappingSource()
    Public Sub New(ByVal connection As IDbConnection)
      MyBase.New(connection, mappingSource)
    End Sub

    ''' <summary>
    ''' Lets a caller supply a different mapping source instead of the attribute mapping.
    ''' </summary>
    Public Sub New(ByVal connection As IDbConnection, ByVal mappingSource As MappingSource)
      MyBase.New(connection, mappingSource)
    End Sub

    Public ReadOnly Property Allgemein As Table(Of Allgemein)
      Get
        ' The returned table is only a query source; rows are read when a query on it is
        ' enumerated.
        Return Me.GetTable(Of Allgemein)()
      End Get
    End Property

    Public ReadOnly Property Details As Table(Of Detail)
      Get
        Return Me.GetTable(Of Detail)()
      End Get
    End Property

  End Class

  ''' <summary>
  ''' LinqToSql Protokoll Details
  ''' </summary>
  <Table(Name:="Details")>
  Public Class Detail : Inherits BaseEntity
    Private _algId As Integer
    Private _änderung As selvolio.zv.Protokoll.ProtokollTypes.Änderungsart
    Private _wertAlt As Double?
    Private _wertNeu As Double?
    Private _textAlt As String
    Private _textNeu As String

    Public Overrides Function ToString() As String
      Return String.Format("Detail[Änderung:{0}]", Änderung)
    End Function

    ''' <summary>
    ''' Copies through the property setters, so each copied value goes through DoPropertyChanging
    ''' and DoPropertyChanged.
    ''' </summary>
    Public Sub Assign(ByVal source As Detail)
      Me.AlgId = source.AlgId
      Me.Änderung = source.Änderung
      Me.WertAlt = source.WertAlt
      Me.WertNeu = source.WertNeu
      Me.TextAlt = source.TextAlt
      Me.TextNeu = source.TextNeu
    End Sub

    ''' <summary>
    ''' Friend, so it can be set only from within this assembly.
    ''' </summary>
    <Column(Name:="NrAllgemein", Storage:="_algId", DbType:="int NOT NULL",
     CanBeNull:=False)>
    Friend Property AlgId() As Integer
      Get
        Return Me._algId
      End Get
      Set(ByVal value As Integer)
        ' Notifies only when the value really changes; the other Detail setters notify on every
        ' assignment, even of an equal value.
        If Not Me._algId.Equals(value) Then
          Me.DoPropertyChanging("AlgId")
          Me._algId = value
          Me.DoPropertyChanged("AlgId")
        End If
      End Set
    End Property

    <Column(Name:="ÄnderungsArt", Storage:="_änderung", DbType:="int NOT NULL",
     CanBeNull:=False)>
    Public Property Änderung() As selvolio.zv.Protokoll.ProtokollTypes.Änderungsart
      Get
        Return Me._änderung
      End Get
      Set(ByVal value As selvolio.zv.Protokoll.ProtokollTypes.Änderungsart)
        Me.DoPropertyChanging("Änderung")
        Me._änderung = value
        Me.DoPropertyChanged("Änderung")
      End Set
    End Property

    ''' <summary>
    ''' With UpdateCheck.WhenChanged, LINQ to SQL includes this column in the optimistic concurrency
    ''' check only when its value was changed.
    ''' </summary>
    <Column(Storage:="_wertAlt", DbType:="float NULL", CanBeNull:=True,
     UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property WertAlt() As Double?
      Get
        Return Me._wertAlt
      End Get
      Set
        Me.DoPropertyChanging("WertAlt")
        Me._wertAlt = Value
        Me.DoPropertyChanged("WertAlt")
      End Set
    End Property

    <Column(Storage:="_wertNeu", DbType:="float NULL", CanBeNull:=True,
     UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property WertNeu() As Double?
      Get
        Return Me._wertNeu
      End Get
      Set
        Me.DoPropertyChanging("WertNeu")
        Me._wertNeu = Value
        Me.DoPropertyChanged("WertNeu")
      End Set
    End Property

    ''' <summary>
    ''' Texts longer than three characters do not fit this column; the same limit applies to
    ''' TextNeu.
    ''' </summary>
    <Column(Storage:="_textAlt", DbType:="nvarchar(3) NULL", CanBeNull:=True,
     UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property TextAlt() As String
      Get
        Return Me._textAlt
      End Get
      Set
        Me.DoPropertyChanging("TextAlt")
        Me._textAlt = Value
        Me.DoPropertyChanged("TextAlt")
      End Set
    End Property

    <Column(Storage:="_textNeu", DbType:="nvarchar(3) NULL", CanBeNull:=True,
     UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property TextNeu() As String
      Get
        Return Me._textNeu
      End Get
      Set
        Me.DoPropertyChanging("TextNeu")
        Me._textNeu = Value
        Me.DoPropertyChanged("TextNeu")
      End Set
    End Property
  End Class

  ''' <summary>
  ''' LinqToSql Protokoll Sammeldatensätze
  ''' </summary>
  <Table(Name:="Allgemein")>
  Public Class Allgemein : Inherits BaseEntity
    Private _id As Integer
    Private _kontonummer As Integer
    Private _unterkonto As String
    Private _datum As DateTime
    Private _benutzer As Integer
    Private _aktion As selvolio.zv.Protokoll.ProtokollTypes.Aktion
    Private _buchungsart As Integer
    Private _programm As String

    Public Overrides Function ToString() As String
      Return String.Format("Allgemein[Id:{0},Konto:{1}]", Id, Kontonummer)
    End Function

    Public Sub Assign(ByVal source As Allgemein)
      Me.Id = source.Id
      Me.Kontonummer = source.Kontonummer
      Me.Unterkonto = source.Unterkonto
      Me.Datum = source.Datum
      Me.Benutzer = source.Benutzer
      Me.Aktion = source.Aktion
      Me.Buchungsart = source.Buchungsart
      Me.Programm = source.Programm
    End Sub

    ''' <summary>
    ''' Generated by the database on insert and used as the primary key; AllgemeinComparer compares
    ''' rows by this value alone.
    ''' </summary>
    <Column(Name:="SatzNr", IsDbGenerated:=True, Storage:="_id", DbType:="int NOT NULL",
     IsPrimaryKey:=True, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Id() As Integer
      Get
        Return Me._id
      End Get
      Set(ByVal value As Integer)
        ' The setters in this class store the value without any change notification, unlike those
        ' of Detail.
        Me._id = value
      End Set
    End Property

    <Column(Storage:="_kontonummer", DbType:="int NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Kontonummer() As Integer
      Get
        Return Me._kontonummer
      End Get
      Set(ByVal value As Integer)
        Me._kontonummer = value
      End Set
    End Property

    <Column(Storage:="_unterkonto", DbType:="nvarchar(3) NULL", CanBeNull:=True, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Unterkonto() As String
      Get
        Return Me._unterkonto
      End Get
      Set(ByVal value As String)
        Me._unterkonto = value
      End Set
    End Property

    <Column(Storage:="_datum", DbType:="datetime NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Datum() As DateTime
      Get
        Return Me._datum
      End Get
      Set(ByVal value As DateTime)
        Me._datum = value
      End Set
    End Property

    <Column(Storage:="_benutzer", DbType:="int NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Benutzer() As Integer
      Get
        Return Me._benutzer
      End Get
      Set(ByVal value As Integer)
        Me._benutzer = value
      End Set
    End Property

    <Column(Storage:="_aktion", DbType:="int NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Aktion() As selvolio.zv.Protokoll.ProtokollTypes.Aktion
      Get
        Return Me._aktion
      End Get
      Set(ByVal value As selvolio.zv.Protokoll.ProtokollTypes.Aktion)
        Me._aktion = value
      End Set
    End Property

    <Column(Storage:="_buchungsart", DbType:="int NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Buchungsart() As Integer
      Get
        Return Me._buchungsart
      End Get
      Set(ByVal value As Integer)
        Me._buchungsart = value
      End Set
    End Property

    ''' <summary>
    ''' Must not be Nothing and holds at most eight characters.
    ''' </summary>
    <Column(Storage:="_programm", DbType:="nvarchar(8) NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.WhenChanged)>
    Public Property Programm() As String
      Get
        Return Me._programm
      End Get
      Set(ByVal value As String)
        Me._programm = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Vergleichsmethode für die ProtokollDetails
  ''' </summary>
  Friend Class DetailComparer : Implements IEqualityComparer(Of Detail)
    ''' <summary>
    ''' Vergleich nach: AlgId und vorhandenen Werten
    ''' </summary>
    Public Overloads Function Equals(x As Detail, y As Detail) As Boolean Implements IEqualityComparer(Of Detail).Equals
      ' Two details are equal when their AlgId matches and each of WertAlt and WertNeu is either
      ' present in both or absent in both. The values and the texts are not compared, so old
      ' values 1.0 and 5.0 count as equal.
      If x.AlgId <> y.AlgId OrElse x.WertAlt.HasValue <> y.WertAlt.HasValue OrElse x.WertNeu.HasValue <> y.WertNeu.HasValue Then Return False
      Return True
    End Function

    ''' <summary>
    ''' Ermittelt bei fehlenden Werten einen Hashcode.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As Detail) As Integer Implements IEqualityComparer(Of Detail).GetHashCode
      ' Adds AlgId to the truncated old and new values, using 1000 or 2000 when a value is
      ' missing. For example, AlgId 7 with no WertAlt and a WertNeu of 3.4 gives 7 + 1000 + 3 =
      ' 1010.
      Return obj.AlgId + If(obj.WertAlt.HasValue, CInt(obj.WertAlt.Value), 1000) + If(obj.WertNeu.HasValue, CInt(obj.WertNeu.Value), 2000)
    End Function
  End Class

  ''' <summary>
  ''' Vergleichsmethode für die Protokollsammelsätze
  ''' </summary>
  Friend Class AllgemeinComparer : Implements IEqualityComparer(Of Allgemein)
    ''' <summary>
    ''' Vergleich nach: Id
    ''' </summary>
    Public Overloads Function Equals(x As Allgemein, y As Allgemein) As Boolean Implements IEqualityComparer(Of Allgemein).Equals
      Return x.Id.Equals(y.Id)
    End Function

    ''' <summary>
    ''' Ermittelt den Hashcode vom Id.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As Allgemein) As Integer Implements IEqualityComparer(Of Allgemein).GetHashCode
      Return obj.Id.GetHashCode
    End Function
  End Class

  Public Class Utils
    ''' <summary>
    ''' The provider's invariant name, used both in the connection string and to look up the
    ''' provider factory.
    ''' </summary>
    Private Const ProviderName As String = "Microsoft.Jet.OLEDB.4.0"

    Public Shared Function GetConnectionString(ByVal file As String) As String
      Return GetConnectionStringInternal(file)
    End Function

    Private Shared Function GetConnectionStringInternal(ByVal dbName As String) As String
      ' For example, the file protokoll.mdb gives "Provider=Microsoft.Jet.OLEDB.4.0; Data
      ' Source=protokoll.mdb"; the file name is inserted as it is, without quotes.
      Return String.Format("Provider={0}; Data Source={1}", ProviderName, dbName)
    End Function

    Public Shared Function GetDbFactory() As DbProviderFactory
      ' GetFactory throws when no factory with this invariant name is registered on the machine.
      Return DbProviderFactories.GetFactory(ProviderName)
    End Function

  End Class
End Namespace
