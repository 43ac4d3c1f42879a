' Shows one Akte as a tree: the Akte becomes the single root node, and its folder hierarchy,
' fetched from a DMS document data source, is loaded recursively beneath it. Setting Akte or
' replacing the data source clears and rebuilds the whole tree through RefreshTree, then raises
' CountChanged. Every node added through NodesAdd is also indexed by its Name in m_NodeKeys. Names
' follow a fixed scheme, "a" plus year, six-digit number and subfile for the Akte, "g" plus folder
' ID for groups, so IDs are parsed back out of names. Open and closed images follow the expand and
' collapse events.
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources

Namespace ui
Partial Friend Class EATree

    ''' <summary>
    ''' Raised at the end of every RefreshTree, including when the tree ends up empty.
    ''' </summary>
    Public Event CountChanged As EventHandler

    ''' <summary>
    ''' Image index given by AddGroupNode for both the normal and the selected state.
    ''' </summary>
    Private Const m_lIMAGEID_GROUP As Int32 = 19

    Private m_sGroupNodeClicked As String

#Region "Datendeklarationen"

    'Mauszittertrick
    Private m_bDraging As Boolean
    Private m_DragSource As Control

    ''' <summary>
    ''' Supplies folder lists, folder names and the Akte-to-parent-node mapping; assigning it
    ''' through DMSDataSource rebuilds the tree.
    ''' </summary>
    Private m_DataSource As DMSDocumentDataSourceBase


    ''' <summary>
    ''' Raw Akte text as set, optionally a number, a tab and a short description.
    ''' </summary>
    Private m_sAkte As String
    Private m_bLocal As Boolean
    Private m_bAllowEdit As Boolean
    Private m_bKeyMove As Boolean

    ''' <summary>
    ''' Looks up nodes by Name for SelectedID; kept in step only by NodesAdd, NodesRemove and the
    ''' clearing in RefreshTree.
    ''' </summary>
    Private m_NodeKeys As New Dictionary(Of String, TreeNode)
#End Region

#Region "Konstruktoren"
    ''' <summary>
    ''' Init must follow InitializeComponent because it assigns the designer-created ImageList1 and
    ''' builds the default data source, whose setter already runs a first RefreshTree.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem Aufruf von InitializeComponent() hinzufügen

        Init()
        m_bLocal = False
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Cuts the root's FullPath off the selected node's FullPath: with the default separator, root
    ''' "R" and selection "R\A\B" give "\A\B"; the root itself or no selection gives an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property sGetSelectedPath() As String
        Get
            Dim sResult As String = String.Empty

            Dim SelNode As TreeNode = SelectedNode
            If SelNode IsNot Nothing Then

                Dim sPath As String = SelNode.Root.FullPath

                sResult = SelNode.FullPath.Substring(sPath.Length)
                SelNode = Nothing
            End If

            sGetSelectedPath = sResult
        End Get
    End Property

    ''' <summary>
    ''' Setting rebuilds the tree, then expands and selects the root so OnAfterExpand switches it to
    ''' the open image.
    ''' </summary>
    Public Property Akte() As String
        Get
            Return m_sAkte.RANoNothing
        End Get

        Set(ByVal Value As String)
            m_sAkte = Value
            RefreshTree()
            Dim rootNodes = Nodes
            If rootNodes.Count > 0 Then
                rootNodes(0).Expand()
                SelectedNode = rootNodes(0)
            End If
            rootNodes = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Group nodes yield the folder ID after "g"; the Akte node yields the data source's parent
    ''' node ID for that Akte.
    ''' </summary>
    Public Property SelectedID As String
        Get
            If SelectedNode IsNot Nothing Then
                Return GetNodeID(SelectedNode)
            Else
                Return String.Empty
            End If
        End Get

        Set(ByVal value As String)
            ' Empty or Nothing clears the selection; otherwise the key prefix follows the first
            ' character, and a key with no node leaves the selection unchanged.
            If Not String.IsNullOrEmpty(value) Then
                value = If(value.StartsWith("A"), "a", "g") & value
                If m_NodeKeys.ContainsKey(value) Then
                    SelectedNode = m_NodeKeys(value)
                End If
            Else
                SelectedNode = Nothing
            End If
        End Set
    End Property


    <System.ComponentModel.Browsable(False),
     System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden),
     System.ComponentModel.DefaultValue(""), Obsolete("Stattdessen PoolPath verwenden")>
    Public Property Datenpool As String
        Get
            Return _PoolPath
        End Get

        Set(value As String)
            ' Only stores the resolved path and passes it to the data source; the tree is not
            ' rebuilt.
            _PoolPath = Main.GetPoolPathFromShort(value)
            m_DataSource.PoolPath = _PoolPath
        End Set
    End Property

    ''' <summary>
    ''' Field initialisers run before the constructor body, so the Akte parsing in this class
    ''' already has a pool path.
    ''' </summary>
    Private _PoolPath As String = Main.Settings.sPool

    <System.ComponentModel.Browsable(False),
     System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden),
     System.ComponentModel.DefaultValue("")>
    Public Property PoolPath As String
        Get
            Return _PoolPath
        End Get

        Set(value As String)
            _PoolPath = Main.GetPoolPathFromShort(value)
            m_DataSource.PoolPath = _PoolPath
        End Set
    End Property

    Private Sub Init()
        ImageList = ImageList1
        DMSDataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
    End Sub

    Public Property DMSDataSource As DMSDocumentDataSourceBase
        Get
            Return m_DataSource
        End Get
        Set(value As DMSDocumentDataSourceBase)
            ' Replacing the source rebuilds the tree at once with the current Akte.
            m_DataSource = value
            RefreshTree()
        End Set
    End Property

    Private Sub RefreshTree()
        Using New MyWaitCursor(Me)
            Nodes.Clear()
            m_NodeKeys.Clear()
            If Akte.IsNotEmpty Then
                ' Only the first two tab-separated parts are used: the Akte number and an optional
                ' short description shown after it.
                Dim aum() As String = m_sAkte.Split(MainConstants.vbTab)
                Select Case aum.Length
                    Case 0
                        'Nichts zu tun
                    Case Is > 1
                        AddToTree_Akte(aum(0), aum(1))
                    Case 1
                        AddToTree_Akte(aum(0), String.Empty)
                End Select
            End If
        End Using
        RaiseEvent CountChanged(Me, New EventArgs)
    End Sub

    Private Function GetNodeID(ByVal Node As TreeNode) As String
        ' Any name not starting with "a" or "g" yields an empty ID.
        Select Case Node.Name.RALeft(1)
            Case "a"
                GetNodeID = m_DataSource.sAkteToParentNodeID(GetAktennummer(Node.Name))
            Case "g"
                GetNodeID = Node.Name.Substring(1)
            Case Else
                GetNodeID = String.Empty
        End Select

    End Function


    ''' <summary>
    ''' Reads fixed positions of a name built in AddToTree_Akte: characters 1–4 the year, 5–10 the
    ''' number, 11 onward the subfile; Nummer 42 was written as "000042", so it parses back as 42.
    ''' </summary>
    Private Function GetAktennummer(ByVal sText As String) As Aktennummer
        Dim akte As Aktennummer =
            New Aktennummer(PoolPath, sText.Substring(5, 6).RAToInteger, sText.Substring(1, 4).RAToShort, sText.Substring(11).RAToByte)

        GetAktennummer = akte
    End Function
#End Region


#Region "Functions"
    ''' <summary>
    ''' Walks up from Node to the first ancestor-or-self named with "a", returns it and hands its
    ''' Aktennummer back through Akte; returns Nothing if no such node is found.
    ''' </summary>
    Private Function GetNodeAkte(ByVal Node As TreeNode, Optional ByRef Akte As Aktennummer = Nothing) As TreeNode

        While Node IsNot Nothing
            Select Case Node.Name.RALeft(1)
                Case "a"
                    Akte = GetAktennummer(Node.Name)
                    GetNodeAkte = Node
                    Exit Function
            End Select

            Node = Node.Parent
        End While

        Node = Nothing
        Return Nothing
    End Function

#End Region


#Region "Events"
    Private Property bAllowEdit() As Boolean
        Get
            Return CBool(m_bAllowEdit)
        End Get
        Set(ByVal NewValue As Boolean)
            m_bAllowEdit = NewValue
        End Set
    End Property

    Private Function AddGroupNode(ByVal ParentNode As TreeNode, ByVal lNewNodeID As Int32, ByVal sNewNodeText As String) As TreeNode

        ' Expanding and collapsing later replace this image index with the OPEN or CLOSED key.
        Dim NewNode As New TreeNode(sNewNodeText, m_lIMAGEID_GROUP, m_lIMAGEID_GROUP)
        NewNode.Name = "g" & lNewNodeID

        NodesAdd(ParentNode.Nodes, NewNode)

        If NewNode.Parent IsNot Nothing Then
            GroupCount(NewNode.Parent) += 1
        End If

        NewNode.Expand()
        AddGroupNode = NewNode
    End Function

    ''' <summary>
    ''' Count of child group nodes, kept in the node's Tag; reads give 0 when the Tag is empty or of
    ''' another type.
    ''' </summary>
    Private Property GroupCount(ByVal Node As TreeNode) As Int32
        Get
            If Node.Tag Is Nothing Then
                Return 0
            End If
            Dim gp As GroupProperties = TryCast(Node.Tag, GroupProperties)
            If gp IsNot Nothing Then
                Return gp.Count
            Else
                Return 0
            End If
        End Get
        Set(ByVal NewValue As Int32)
            ' Other Tag content is replaced, so "+= 1" on an untagged node reads 0 and stores a
            ' new GroupProperties with 1.
            If Node.Tag Is Nothing OrElse Not TypeOf Node.Tag Is GroupProperties Then
                Node.Tag = New GroupProperties
            End If
            CType(Node.Tag, GroupProperties).Count = NewValue
        End Set
    End Property

    ''' <summary>
    ''' True when ParentNode is an ancestor of Node at any depth; Node itself does not count.
    ''' Passing Nothing as ParentNode matches the top of any chain, giving True for any non-null
    ''' Node.
    ''' </summary>
    Private Function bIsNodeAParent(ByVal Node As TreeNode, ByVal ParentNode As TreeNode) As Boolean
        bIsNodeAParent = False
        While Node IsNot Nothing
            If Node.Parent Is ParentNode Then
                Return True
            End If
            Node = Node.Parent
        End While
        Node = Nothing
    End Function

    ''' <summary>
    ''' Moves the children of the source's first child, not of the source itself, under
    ''' DestParentNode.
    ''' </summary>
    Private Sub MoveChildrenToNewParents(ByVal SourceParentNode As TreeNode, ByVal DestParentNode As TreeNode)

        Dim NextNode As TreeNode = Nothing
        If SourceParentNode.Nodes.Count > 0 Then
            Dim NewNode As TreeNode
            NextNode = SourceParentNode.Nodes(0).FirstNode ' Ruft den ersten Unterknoten des Quellknotens ab
            While NextNode IsNot Nothing
                NewNode = NextNode.NextNode ' Verzeichnet den nachfolgenden Knoten, bevor der Unterknoten übertragen wird
                NextNode.Remove() ' Entfernt den aktuellen Unterknoten vom Quellknoten
                ' Direct Add bypasses NodesAdd; m_NodeKeys keeps pointing at the same node
                ' objects, which stay valid after the move.
                DestParentNode.Nodes.Add(NextNode) ' Fügt den aktuellen Unterknoten dem Zielknoten hinzu
                NextNode = NewNode ' Geht zum nächsten Unterknoten über
            End While
        End If
        NextNode = Nothing
    End Sub

    ' laden die Unterordner eines Ordners
    '
    Private Sub AddChildNodes(ByVal sParentNodeID As String, ByVal ParentNode As TreeNode)

        ' Builds the subtree depth-first: each child is added and counted, its own children are
        ' loaded before it is expanded, and its image is then set.
        Dim NodeItems As EATreeNodeItemCollection = m_DataSource.GetEATreeNodeItemCollection(sParentNodeID)
        Dim ChildNode As TreeNode = Nothing

        For Each NodeItem As KeyValuePair(Of Integer, EATreeNodeItem) In NodeItems

            ChildNode = New TreeNode(m_DataSource.GetFolderName(NodeItem.Value.FolderID.ToString))

            ChildNode.Name = "g" & NodeItem.Value.FolderID

            ' The dictionary throws on a repeated name, so one folder ID can appear only once in
            ' the tree.
            NodesAdd(ParentNode.Nodes, ChildNode)
            GroupCount(ParentNode) += 1

            Call AddChildNodes(NodeItem.Value.FolderID.ToString, ChildNode)
            ChildNode.Expand()
            ' Final image: open if the folder has subfolders, closed otherwise.
            Call SetNodeImage(ChildNode, ChildNode.Nodes.Count > 0)
        Next
        NodeItems = Nothing
        ChildNode = Nothing
    End Sub

    Private Sub AddToTree_Akte(ByVal sAkte As String, ByVal sAkteKurzbez As String)
        Dim AktenNode As TreeNode
        Dim ParentNodeID As String
        Dim aktAkte As New Aktennummer(PoolPath, sAkte)

        ' Nummer is padded to six digits so GetAktennummer can parse the name by fixed positions.
        Dim sAkteNodeName As String = "a" & aktAkte.Jahrgang4 & aktAkte.Nummer.ToString("000000") & aktAkte.UnterAkte
        AktenNode = New TreeNode(sAkte & If(sAkteKurzbez.IsNotEmpty, " - " & sAkteKurzbez.Trim, String.Empty))
        AktenNode.Name = sAkteNodeName

        NodesAdd(Nodes, AktenNode)
        ' A freshly added node is not expanded, so it starts closed until the Akte setter expands
        ' it.
        Call SetNodeImage(AktenNode, AktenNode.IsExpanded)

        ParentNodeID = m_DataSource.sAkteToParentNodeID(aktAkte)

        Call AddChildNodes(ParentNodeID, AktenNode)
        AktenNode = Nothing
    End Sub

    Private Sub SetNodeImage(ByVal Node As TreeNode, ByVal bExpanded As Boolean)
        If bExpanded Then
            Node.SelectedImageKey = "OPEN"
            Node.ImageKey = "OPEN"
        Else
            Node.SelectedImageKey = "CLOSED"
            Node.ImageKey = "CLOSED"
        End If
    End Sub

    Protected Overrides Sub OnAfterExpand(e As TreeViewEventArgs)
        MyBase.OnAfterExpand(e)
        SetNodeImage(e.Node, True)
    End Sub

    Protected Overrides Sub OnBeforeCollapse(e As TreeViewCancelEventArgs)
        MyBase.OnBeforeCollapse(e)
        SetNodeImage(e.Node, False)
    End Sub

    ''' <summary>
    ''' Tree and index are updated together; a duplicate Name fails on the dictionary after the node
    ''' is already in the tree.
    ''' </summary>
    Private Sub NodesAdd(ParentNodes As TreeNodeCollection, Node As TreeNode)
        ParentNodes.Add(Node)
        m_NodeKeys.Add(Node.Name, Node)
    End Sub

    Private Sub NodesRemove(ParentNodes As TreeNodeCollection, Node As TreeNode)
        ParentNodes.Remove(Node)
        m_NodeKeys.Remove(Node.Name)
    End Sub


    ''' <summary>
    ''' Held in a node's Tag by GroupCount.
    ''' </summary>
    Private Class GroupProperties
        Public Count As Integer
    End Class

#End Region

End Class
End Namespace
