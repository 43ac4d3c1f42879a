' Reads a PDFTron document's bookmarks into a tree of records, starting at its first bookmark and
' descending into children, and derives the page range each bookmark covers. All nodes of one tree
' share a single flat dictionary owned by the root, filled in the order bookmarks are read. Each
' newly read bookmark closes the range of the one read before it. After setBMTarget gives nodes a
' target file and pages, createAppropriateTargetBMFor writes the node and its descendants as
' bookmarks into another PDF, each linking to a page of the target file.
Imports pdftron.PDF
Imports System.IO

Friend Class CPDFTronBookmarkInfo : Implements IDisposable

#Region "attributes"
  'bookmark für das PDFTron PDFDoc Objekt
  '( wird für das Schreiben von Bookmarks ggf. benötigt)
  Protected _iBMIndent As Integer
  Protected _sBMTitle As String
  Protected _iStartPgNr As Integer
  Protected _iEndPgNr As Integer
  Protected _crBMColor As Drawing.Color
  Protected _iBMFlags As Integer
  Protected _sBMPgKey As String

  'für Linked BMs:
  Protected _sTargetContainerFile As String
  Protected _sTargetFNameOnly As String
  Protected _iTargetStartPgNr As Integer
  Protected _iTargetEndPgNr As Integer

  'Hirarchisches Bookmarking
  Protected _dicChildren As Dictionary(Of String, CPDFTronBookmarkInfo)
  Protected _dicAllBookmarks As Dictionary(Of String, CPDFTronBookmarkInfo)
  'Dict. aus einem Teilbaum darf nur die unterste Ebene disposen
  Protected _dicAllBookmarksShared As Dictionary(Of String, CPDFTronBookmarkInfo)

#End Region

  Shared Sub New()
    ' da irgendwo in der Startofficekette die PDF-Lib nicht freigegenen wird, existieren beim Freigeben der ersten 
    ' PDFlib-Instanz die "Versions-Arbeitsfelder" noch nicht, sondern werden erst durch die zweite, dritte ... Instanz belegt.
    ' Da beim letzten Dispose auf die erste Instanz zugegriffen werden muss, bricht die Datei-Konvertierung ab.
    ' Man muss also in dieser Konstruktion die erste Instanz erzeugen
    GeneralPDFLib.CreateExistingPDFFileDocumentInstance()


  End Sub

#Region "ctor"
  ''' <summary>
  ''' Reads only pdfObj's first bookmark and its descendants. Example: bookmarks on pages 1, 4 and 9
  ''' of a 12-page document get ranges 1-3, 4-8 and 9-12.
  ''' </summary>
  Public Sub New(pdfObj As PDFDoc)
    MyBase.New()
    _dicAllBookmarks = New Dictionary(Of String, CPDFTronBookmarkInfo)
    _dicAllBookmarksShared = Nothing
    _dicChildren = Nothing
    init(pdfObj.GetFirstBookmark)
    If DicAllBookmarks IsNot Nothing AndAlso DicAllBookmarks.Count > 0 Then
      ' The last bookmark has no successor to close its range, so it runs to the final page.
      DicAllBookmarks.LastOrDefault.Value._iEndPgNr = pdfObj.GetPageCount()
    End If
  End Sub

  ''' <summary>
  ''' Receives the root's dictionary, so this bookmark and its descendants join the same flat list.
  ''' </summary>
  Private Sub New(bm As Bookmark, dicAllBMShared As Dictionary(Of String, CPDFTronBookmarkInfo))
    MyBase.New()
    _dicAllBookmarks = Nothing
    _dicAllBookmarksShared = dicAllBMShared
    _dicChildren = Nothing
    init(bm)
  End Sub
#End Region

#Region "props"
  Public ReadOnly Property BMTitle As String
    Get
      Return _sBMTitle
    End Get
  End Property

  Public ReadOnly Property StartPgNr As Integer
    Get
      Return _iStartPgNr
    End Get
  End Property

  Public ReadOnly Property EndPgNr As Integer
    Get
      Return _iEndPgNr
    End Get
  End Property


  Public ReadOnly Property BMPgKey As String
    Get
      Return _sBMPgKey
    End Get
  End Property

  Public ReadOnly Property BMColor As Drawing.Color
    Get
      Return _crBMColor
    End Get
  End Property

  Public ReadOnly Property BMFlags As Integer
    Get
      Return _iBMFlags
    End Get
  End Property

  Public ReadOnly Property BMTargetContainerFile As String
    Get
      Return _sTargetContainerFile
    End Get
  End Property

  Public ReadOnly Property BMTargetFNameOnly As String
    Get
      Return _sTargetFNameOnly
    End Get
  End Property

  Public ReadOnly Property TargetStartPgNr As Integer
    Get
      Return _iTargetStartPgNr
    End Get
  End Property

  Public ReadOnly Property TargetEndPgNr As Integer
    Get
      Return _iTargetEndPgNr
    End Get
  End Property

  Public ReadOnly Property HasChildren As Boolean
    Get
      Return _dicChildren IsNot Nothing AndAlso _dicChildren.Count > 0
    End Get
  End Property

  Public ReadOnly Property Children As Dictionary(Of String, CPDFTronBookmarkInfo)
    Get
      Return _dicChildren
    End Get
  End Property

  ''' <summary>
  ''' The root returns the dictionary it owns and every other node returns the shared one, so all
  ''' nodes of a tree see the same object.
  ''' </summary>
  Public ReadOnly Property DicAllBookmarks As Dictionary(Of String, CPDFTronBookmarkInfo)
    Get
      If _dicAllBookmarks IsNot Nothing Then
        Return _dicAllBookmarks
      Else
        Return _dicAllBookmarksShared
      End If
    End Get
  End Property

#End Region

#Region "funcs"

  ''' <summary>
  ''' A TargetEndPgNr above zero later makes createPDFTronBookmark attach a remote go-to action. The
  ''' file name alone goes into the file specification and is compared with the file being written.
  ''' </summary>
  Public Overridable Sub setBMTarget(sFile As String, iStartPg As Integer, iEndPg As Integer)
    _sTargetContainerFile = sFile
    _sTargetFNameOnly = Path.GetFileName(sFile)
    _iTargetStartPgNr = iStartPg
    _iTargetEndPgNr = iEndPg
  End Sub

  ''' <summary>
  ''' Opens sFile, adds this node's bookmark tree as a new root bookmark, sets the viewer to show
  ''' bookmarks in one-column layout, and saves linearized over the same file. Returns Nothing on
  ''' success. If autoCreateBMStructure throws, it returns the node recorded there; errors in
  ''' opening or saving are only logged.
  ''' </summary>
  Public Overridable Function createAppropriateTargetBMFor(sFile As String, Optional tracer As clsTraceNet = Nothing) As CPDFTronBookmarkInfo
    Dim bmi As CPDFTronBookmarkInfo = Nothing
    If tracer IsNot Nothing Then
      tracer.funcIn("{0}", sFile)
    End If

    Try
      Dim sFNameOlyTarget As String = Path.GetFileName(sFile)
      Using pdfdoc = New PDFDoc(sFile)
        With pdfdoc
          .InitSecurityHandler()
          Dim bm As Bookmark = autoCreateBMStructure(sFNameOlyTarget, pdfdoc, bmi)
          .AddRootBookmark(bm)
          'Seiten Ein/Zweispaltig darstellen
          Using vw = .GetViewPrefs
            vw.SetPageMode(PDFDocViewPrefs.PageMode.e_UseBookmarks)
            vw.SetLayoutMode(PDFDocViewPrefs.PageLayout.e_OneColumn)
          End Using

          .Save(sFile, pdftron.SDF.SDFDoc.SaveOptions.e_linearized)
        End With
      End Using

    Catch ex As Exception
      If tracer IsNot Nothing Then
        tracer.LogError(ex)
      End If
    End Try
    If tracer IsNot Nothing Then
      tracer.funcOut("{0}, result: {1}", sFile, bmi Is Nothing)
    End If
    Return bmi
  End Function

#End Region

#Region "privat und protected funcs"

  ''' <summary>
  ''' Follows bookmark, action, destination and page, and returns 0 as soon as a step is missing or
  ''' invalid.
  ''' </summary>
  Protected Function getPageNr(bm As Bookmark) As Integer
    Dim iPgNr As Integer = 0

    If bm.IsValid() Then
      Dim action As Action = bm.GetAction()
      If action IsNot Nothing AndAlso action.IsValid() Then
        Dim Dest As Destination = action.GetDest()
        If Dest IsNot Nothing AndAlso Dest.IsValid() Then
          Dim pg As Page = Dest.GetPage()
          If pg IsNot Nothing AndAlso pg.IsValid() Then
            iPgNr = pg.GetIndex()
          End If
        End If
      End If
    End If
    Return iPgNr
  End Function

  ''' <summary>
  ''' Copies title, color and flags, but only a node with a target range gets an action. If the
  ''' target file differs from sTargetFNameOnly, its name is appended, e.g. "Intro (&gt;&gt;&gt;
  ''' b.pdf &lt;&lt;&lt;)", and flags become 1; otherwise flags become 2.
  ''' </summary>
  Protected Shared Function createPDFTronBookmark(bmi As CPDFTronBookmarkInfo, sTargetFNameOnly As String, pdfdoc As PDFDoc) As Bookmark
    Dim bmNew As Bookmark = Bookmark.Create(pdfdoc, bmi.BMTitle)
    With bmNew

      .SetColor(CDbl(bmi.BMColor.R), CDbl(bmi.BMColor.G), CDbl(bmi.BMColor.B))

      .SetFlags(bmi.BMFlags)

      'wenn der Ziel-Seitenbereich definiert wurde (das 1. BM)
      If bmi.TargetEndPgNr > 0 Then

        'dann die Ziel-Aktion anhängen:
        .SetAction(createPDFTronBMAction(bmi, pdfdoc))
        If Not sTargetFNameOnly.Equals(bmi.BMTargetFNameOnly) Then
          'falls der Name des Ziel-Files differiert, dann muss eine Ergänzung an den Hint angehängt werden:
          .SetTitle(String.Format("{0} (>>> {1} <<<)", bmi.BMTitle, bmi.BMTargetFNameOnly))
          'falls die Seite eine andere Datei verlinkt, dann die entsprechenden Flags setzen
          .SetFlags(1)
        Else
          .SetFlags(2)
        End If

      End If


    End With

    Return bmNew
  End Function

  Protected Shared Function createPDFTronBMAction(bmi As CPDFTronBookmarkInfo, pdfdoc As PDFDoc) As Action
    'Die Aktion aufbauen: Ziel-File und Seite
    Dim RemoteDoc As pdftron.SDF.Obj = pdfdoc.CreateIndirectDict
    RemoteDoc.PutName("Type", "Filespec")
    RemoteDoc.PutString("F", bmi.BMTargetFNameOnly)
    ' TargetStartPgNr is treated as 1-based and converted to the zero-based page a remote go-to
    ' expects: target page 5 becomes 4.
    Return pdftron.PDF.Action.CreateGotoRemote(New FileSpec(RemoteDoc), bmi.TargetStartPgNr - 1, False)
  End Function

  ''' <summary>
  ''' Builds the same remote go-to as createPDFTronBMAction, but writes it directly as the
  ''' bookmark's A dictionary.
  ''' </summary>
  Protected Shared Sub createPDFTronBMActionLowLevel(bmi As CPDFTronBookmarkInfo, pdftronbm As Bookmark, pdfdoc As PDFDoc)
    'Diese Funktion ist nur für den Low-Level-Prozess wichtig!
    'Die Aktion aufbauen: Ziel-File und Seite
    Dim RemoteDoc As pdftron.SDF.Obj = pdfdoc.CreateIndirectDict
    With RemoteDoc
      .PutName("Type", "Filespec")
      .PutString("F", bmi.BMTargetFNameOnly)
    End With

    Dim actionAsSDFObj As pdftron.SDF.Obj = pdftronbm.GetSDFObj.PutDict("A")
    With actionAsSDFObj
      .PutName("S", "GoToR")
      .PutBool("NewWindow", False)
      .Put("F", RemoteDoc)
      .PutArray("D").PushBackNumber(bmi.TargetStartPgNr - 1)
    End With


  End Sub
  ''' <summary>
  ''' Each level's catch sets bmErrorCauser to its own node before rethrowing, so the value reaching
  ''' the caller is the outermost node on the failing path.
  ''' </summary>
  Protected Function autoCreateBMStructure(sTargetFNameOnly As String, pdfdoc As PDFDoc, ByRef bmErrorCauser As CPDFTronBookmarkInfo) As Bookmark
    Dim pdftronbmTo As Bookmark = Nothing
    Try
      bmErrorCauser = Nothing

      pdftronbmTo = createPDFTronBookmark(Me, sTargetFNameOnly, pdfdoc)

      'Kinder hinzufügen:
      If HasChildren Then
        For Each kvpChild In Children

          Dim ChildPDFTronBM As Bookmark = kvpChild.Value.autoCreateBMStructure(sTargetFNameOnly, pdfdoc, bmErrorCauser)
          pdftronbmTo.AddChild(ChildPDFTronBM)
        Next
      End If

    Catch ex As Exception
      bmErrorCauser = Me
      Throw
    End Try

    Return pdftronbmTo
  End Function
  ''' <summary>
  ''' A missing or invalid bookmark leaves reset values and stays out of the dictionary. Otherwise,
  ''' the last entry's end page becomes this start minus one, but only if this bookmark starts
  ''' later: previous at 4 and this at 9 gives end 8. A node is added before its children, so the
  ''' list is in pre-order.
  ''' </summary>
  Protected Overridable Sub init(bm As Bookmark)
    resetProperties()
    If bm IsNot Nothing AndAlso bm.IsValid Then
      extractProperties(bm)

      If DicAllBookmarks.Count > 0 Then
        Dim kvp As KeyValuePair(Of String, CPDFTronBookmarkInfo) = DicAllBookmarks.LastOrDefault
        If StartPgNr > kvp.Value.StartPgNr Then
          kvp.Value._iEndPgNr = StartPgNr - 1
        End If
      End If

      DicAllBookmarks.Add(BMPgKey, Me)

      If bm.HasChildren Then
        _dicChildren = New Dictionary(Of String, CPDFTronBookmarkInfo)
        Dim FirstChildPDFTronBM As Bookmark = bm.GetFirstChild
        ' Walks siblings via GetNext; each child's constructor recurses into its own children.
        Do While FirstChildPDFTronBM IsNot Nothing AndAlso FirstChildPDFTronBM.IsValid
          Dim neueBMI As New CPDFTronBookmarkInfo(FirstChildPDFTronBM, DicAllBookmarks)
          Children.Add(neueBMI.BMPgKey, neueBMI)
          FirstChildPDFTronBM = FirstChildPDFTronBM.GetNext
        Loop
      End If

    End If
  End Sub
  Protected Overridable Sub resetProperties()
    _iBMIndent = 0
    _sBMTitle = String.Empty
    _iStartPgNr = 0
    _iEndPgNr = 0
    _crBMColor = Drawing.Color.Empty
    _iBMFlags = 0
    _sBMPgKey = String.Empty
    _sTargetContainerFile = String.Empty
    _sTargetFNameOnly = String.Empty
    _iTargetStartPgNr = 0
    _iTargetEndPgNr = 0
  End Sub

  Protected Overridable Sub extractProperties(bm As Bookmark)
    If bm IsNot Nothing AndAlso bm.IsValid Then
      _iBMIndent = bm.GetIndent
      _sBMTitle = bm.GetTitle
      Dim R As Double = 0.0, G As Double = 0.0, B As Double = 0.0
      bm.GetColor(R, G, B)
      _crBMColor = Drawing.Color.FromArgb(CInt(R), CInt(G), CInt(B))
      _iBMFlags = bm.GetFlags()
      _iStartPgNr = getPageNr(bm)
      _iEndPgNr = 0
      ' The trailing dictionary count keeps keys unique for bookmarks sharing page and indent;
      ' e.g. the third bookmark read, on page 4 at indent 1, gets "4_page_1_indent_2".
      _sBMPgKey = _iStartPgNr.ToString + "_page_" + _iBMIndent.ToString + "_indent_" + DicAllBookmarks.Count.ToString
    End If
  End Sub
  ''' <summary>
  ''' Both a root and a subtree node clear the same shared dictionary, then drop their references to
  ''' it and to their children. Errors go to Helper.ErrorMessage instead of being thrown.
  ''' </summary>
  Protected Overridable Sub cleanUP()

    Try
      Dim hilfsDic As Dictionary(Of String, CPDFTronBookmarkInfo) = Nothing
      If _dicAllBookmarks IsNot Nothing Then
        hilfsDic = _dicAllBookmarks
        _dicAllBookmarks.Clear()
        _dicAllBookmarks = Nothing
        _dicAllBookmarksShared = Nothing
      ElseIf _dicAllBookmarksShared IsNot Nothing Then
        _dicAllBookmarksShared.Clear()
        _dicAllBookmarksShared = Nothing
        _dicAllBookmarks = Nothing
      End If
      If hilfsDic IsNot Nothing Then
        For Each kvp In hilfsDic
          Try
            kvp.Value.Dispose()
          Catch ex As Exception
          End Try
        Next
      End If

      If _dicChildren IsNot Nothing Then
        _dicChildren.Clear()
        _dicChildren = Nothing
      End If

      If hilfsDic IsNot Nothing Then
        hilfsDic.Clear()
        hilfsDic = Nothing
      End If

    Catch ex As Exception
      Helper.ErrorMessage(ex)
    End Try

  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' disposedValue turns repeated calls into no-ops; cleanUP runs only when disposing is True.
    If Not Me.disposedValue Then
      If disposing Then
        cleanUP()
      End If
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub
#End Region
#End Region

End Class
