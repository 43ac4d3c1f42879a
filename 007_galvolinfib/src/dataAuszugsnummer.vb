' Typed DataSet dataAuszugsnummer: the last statement number per finance account, kept as XML per year.

Partial Public Class dataAuszugsnummer
    Inherits Global.System.Data.DataSet
    Private tableAuszugsnummer As AuszugsnummerDataTable
    Public Sub New()
        Me.DataSetName = "dataAuszugsnummer"
        Me.Tables.Add(New AuszugsnummerDataTable())
        Me.InitVars()
    End Sub
    Friend Sub InitVars()
        Me.tableAuszugsnummer = CType(Me.Tables("Auszugsnummer"), AuszugsnummerDataTable)
    End Sub
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As dataAuszugsnummer = CType(MyBase.Clone(), dataAuszugsnummer)
        cln.InitVars()
        Return cln
    End Function
    Public ReadOnly Property Auszugsnummer() As AuszugsnummerDataTable
        Get
            Return Me.tableAuszugsnummer
        End Get
    End Property
    Partial Public Class AuszugsnummerDataTable
        Inherits TypTabelle(Of AuszugsnummerRow)
        Public Sub New()
            MyBase.New("Auszugsnummer", {("Finanzkonto", GetType(Integer)), ("LetzteAuszugsnummer", GetType(Integer)), ("bMitBlatt", GetType(Boolean))})
        End Sub
        Public Function NewAuszugsnummerRow() As AuszugsnummerRow
            Return CType(Me.NewRow(), AuszugsnummerRow)
        End Function
        Public Sub AddAuszugsnummerRow(ByVal row As AuszugsnummerRow)
            Me.Rows.Add(row)
        End Sub
    End Class
    Partial Public Class AuszugsnummerRow
        Inherits Global.System.Data.DataRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Finanzkonto() As Integer
            Get
                If Me.IsNull("Finanzkonto") Then Throw New Global.System.Data.StrongTypingException("Finanzkonto: DBNull", Nothing)
                Return CType(Me("Finanzkonto"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Finanzkonto") = value
            End Set
        End Property
        Public Property LetzteAuszugsnummer() As Integer
            Get
                If Me.IsNull("LetzteAuszugsnummer") Then Throw New Global.System.Data.StrongTypingException("LetzteAuszugsnummer: DBNull", Nothing)
                Return CType(Me("LetzteAuszugsnummer"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LetzteAuszugsnummer") = value
            End Set
        End Property
        Public Property bMitBlatt() As Boolean
            Get
                If Me.IsNull("bMitBlatt") Then Throw New Global.System.Data.StrongTypingException("bMitBlatt: DBNull", Nothing)
                Return CType(Me("bMitBlatt"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("bMitBlatt") = value
            End Set
        End Property
    End Class
End Class
