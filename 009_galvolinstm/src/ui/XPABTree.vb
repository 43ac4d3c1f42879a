Imports System.ComponentModel
Imports galvolin.common.extensions
Imports galvolin.common.interfaces
Imports galvolin.common.constants
Imports galvolin
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.stm.utility.LogRoutinen
Imports System.Data.SqlClient

Namespace ui
''' <summary>
''' DefaultEvent makes DoubleClickBeteiligter the handler the forms designer creates when the
''' control is double-clicked; the toolbox bitmap is read from an embedded resource named next to
''' XPABTree.
''' </summary>
<DefaultEvent("DoubleClickBeteiligter"), ToolboxBitmapAttribute(GetType(XPABTree), "ABTree.ico")> _
Public Class XPABTree


    ''' <summary>
    ''' The file last passed to BeteiligteAnzeigen, set even when it has no participant collection.
    ''' The Vorschlagen methods treat a missing file or an empty file number, together with an empty
    ''' tree, as nothing to preselect.
    ''' </summary>
    Private m_CurrentAkte As clsAkte
    ''' <summary>
    ''' Address lookup used whenever the SQL cache is not in use: by UpdateNodeInfo,
    ''' bauAnsprechtext, the contact-person builder, GetAdresseFromData, GetReloadAdresse and
    ''' AddRepresentativesToNode.
    ''' </summary>
    Private m_Adressroutine As New Adressen.AdressenClass
    ''' <summary>
    ''' Read by AddAnsprechpartnerToBeteiligterNode. In edit mode the branch that lists every
    ''' contact person of an address is skipped, so a participant marked for a selection list falls
    ''' through to the explicit-number branch.
    ''' </summary>
    Private m_bEditModus As Boolean = False
    ''' <summary>
    ''' When True, the tree shows check boxes and the Get... selection methods collect checked nodes
    ''' instead of reading SelectedNode.
    ''' </summary>
    Private m_bMultiselection As Boolean = False
    Private m_bOutlookStyle As Boolean = False
    ''' <summary>
    ''' Backs AnsprechpartnerAnzeigen. While it is False, AddAnsprechpartnerToBeteiligterNode adds
    ''' no contact-person nodes. It is read during a build, so a change shows after the next
    ''' BeteiligteAnzeigen.
    ''' </summary>
    Private m_bAnsprechpartner As Boolean = True
    ''' <summary>
    ''' When True, BeteiligteAnzeigen expands all nodes after the rebuild.
    ''' </summary>
    Private m_bAlleAusklappen As Boolean = False

    Private Const _ASCII_032 As String = " "
    Private Const M_CSASCII_032 As String = " " 'Leerzeichen
    Private Const _ASCII_040 As String = "("
    Private Const M_CSASCII_040 As String = "(" 'Klammer Auf
    Private Const _ASCII_041 As String = ")"
    Private Const M_CSASCII_041 As String = ")" 'Klammer Zu
    Private Const _ASCII_044 As String = ","

    ''' <summary>
    ''' Prefixes for node keys. A participant key is a prefix plus a four-digit rank, for example
    ''' "ram0002" for the second client, and a sub-entry appends a second prefix and rank, as in
    ''' "ram0001rsv0002". BeteiligtenVorschlagen finds nodes by these keys, and getTopParentItem
    ''' recognises participant items by a key longer than three characters.
    ''' </summary>
    Private Const M_CSKEY_MANDANT As String = "ram"
    Private Const M_CSKEY_GEGNER As String = "rag"
    Private Const M_CSKEY_GEGNERANWALT As String = "gbv"
    Private Const M_CSKEY_INSTANZ As String = "rai"
    Private Const M_CSKEY_KORRESPONDENZ As String = "rak"
    Private Const M_CSKEY_RECHTSSCHUTZ As String = "rsv"
    Private Const M_CSKEY_SonstUnter As String = "run"
    Private Const M_CSKEY_Korranwalt As String = "rka"
    ''' <summary>
    ''' Text prefix of contact-person nodes. In single-selection mode, GetAusgewaehlteBeteiligte and
    ''' GetAusgewaehlteAnsprechpartner test SelectedNode.Text for it to decide whether a participant
    ''' or a contact person is selected, so the prefix must stay in the label.
    ''' </summary>
    Private Const M_CSZUSATZ_ANSPRECHPARTNER As String = "Ansprechpartner:"
    ''' <summary>
    ''' Prefix of representative labels. AddRepresentativesToNode checks existing child labels for
    ''' it to choose where a new representative is inserted.
    ''' </summary>
    Private Const M_CSZUSATZ_GESETZLICHERVERTRETER As String = "Vertreter:"
    ''' <summary>
    ''' Prefix of the root-level node for an address that has no participant node. The Vorschlagen
    ''' methods and SonstigeAdresseHinzufuegen search node texts for the literal "Sonstiger:" to
    ''' remove the previous one, so both spellings have to match.
    ''' </summary>
    Private Const M_CSZUSATZ_sonstiger As String = "Sonstiger: "
    ''' <summary>
    ''' Upper bound for representative chains. It limits the number of SQL rounds in SetAdressen,
    ''' the number of nested representatives in AddGVToBeteiligterNode and the recursion depth in
    ''' AddRepresentativesToNode.
    ''' </summary>
    Private Const MAXGESVERTRETTER As Integer = 5
    Private m_bLeereBeteiligteAusblenden As Boolean = False
    Private m_bAnsprechpartnerAnzeigen As Boolean = True ';zb. für die Ermittlung der Anrede für den Serienbrief optional
    Private m_bVertreterAnsprechpartnerAnzeigen As Boolean = False
    ''' <summary>
    ''' When True, SonstigeAdresseHinzufuegen appends "z" to the address number for both the lookup
    ''' and the label, and records this in m_bSonstiger_als_temporäre_adresse.
    ''' </summary>
    Private m_bTemporaereAdresse As Boolean = False
    ''' <summary>
    ''' Set by SonstigeAdresseHinzufuegen when its node came from a temporary address. The
    ''' Vorschlagen methods then remove that node before searching again.
    ''' </summary>
    Private m_bSonstiger_als_temporäre_adresse As Boolean = False
    ''' <summary>
    ''' Guard for ABTree_AfterCheck. Setting TreeNode.Checked in code raises AfterCheck again, so
    ''' the code clears this flag before such an assignment and restores it afterwards. With
    ''' AutoCheckParent on, the nested handler run then exits at once, without propagating and
    ''' without raising Check events.
    ''' </summary>
    Private m_bCheckIt As Boolean = True
    ''' <summary>
    ''' Backs AdressenAnzeigen. When True, labels include the place and, for participants, the first
    ''' subject line.
    ''' </summary>
    Private m_bShowAdresse As Boolean = True
    ''' <summary>
    ''' Default: the parent follows its children. The two AutoCheck setters keep both flags from
    ''' being True at the same time.
    ''' </summary>
    Private m_bAutoCheckParent As Boolean = True
    Private m_bAutoCheckChilds As Boolean = False

    ''' <summary>
    ''' Cache of Adresse objects keyed by Integer address number; SetAdressen fills it and
    ''' GetAdresse reads it. It is created on first use and not cleared by BeteiligteAnzeigen, so
    ''' entries from earlier files remain and are not read again.
    ''' </summary>
    Private m_Adressen As Hashtable = Nothing

    ''' <summary>
    ''' Flat list of every ABTreeItem created for the tree, in creation order. It is cleared at the
    ''' start of BeteiligteAnzeigen and handed out as a copy by ABTreeItems.
    ''' </summary>
    Private m_ABTreeItems As List(Of ABTreeItem)

    ''' <summary>
    ''' The setter only stores the value and does not rebuild the tree, so a change takes effect in
    ''' contact-person building at the next BeteiligteAnzeigen.
    ''' </summary>
    <Description("Im Editier-Modus können die Aktenbeteiligte bearbeitet werden. Wenn er ausgeschaltet ist können nur die Beteiligte angezeigt werden."), DisplayName("Edit Modus"), [ReadOnly](True)> _
    Public Property EditModus() As Boolean
        Get
            Return m_bEditModus
        End Get
        Set(ByVal value As Boolean)
            m_bEditModus = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the value straight to ABTree.CheckBoxes, so the boxes appear or disappear at once.
    ''' </summary>
    <Description("Die Aktenbeteiligte können durch Checkboxen ausgewählt werden."), DisplayName("Multiple Selection")> _
    Public Property Multipleselection() As Boolean
        Get
            Return m_bMultiselection
        End Get
        Set(ByVal value As Boolean)
            m_bMultiselection = value
            ABTree.CheckBoxes = m_bMultiselection
        End Set
    End Property

    <Description("Die Aktuell eingestellte Akte"), Browsable(False)> _
    Public ReadOnly Property Akte() As clsAkte
        Get
            Return m_CurrentAkte
        End Get
    End Property

    Public Property LeereBeteiligteAusblenden() As Boolean
        Get
            Return m_bLeereBeteiligteAusblenden
        End Get
        Set(ByVal value As Boolean)
            m_bLeereBeteiligteAusblenden = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the flag that BeteiligteAnzeigen reads; existing contact-person nodes stay until the
    ''' next rebuild.
    ''' </summary>
    <Description("Die Ansprechpartner können angezeigt werden.")> _
    Public Property AnsprechpartnerAnzeigen() As Boolean
        Get
            Return m_bAnsprechpartner
        End Get
        Set(ByVal value As Boolean)
            m_bAnsprechpartner = value
        End Set
    End Property

    ''' <summary>
    ''' When True, the representative at the end of a chain receives the contact persons of its
    ''' address. ABTree_AfterCheck then unchecks representatives that have further representatives
    ''' below them, and mirrors a representative's state to the participant above it.
    ''' </summary>
    <Description("Die Ansprechpartner der Gesetzlichen Vertreter können angezeigt werden.")> _
    Public Property VertreterAnsprechpartnerAnzeigen() As Boolean
        Get
            Return m_bVertreterAnsprechpartnerAnzeigen
        End Get
        Set(ByVal value As Boolean)
            m_bVertreterAnsprechpartnerAnzeigen = value
        End Set
    End Property

    'HideSelection zum lesen und schreiben um den gleichen Effekt zu erzielen als wenn Focus auf einem anderen Objekt wechselt.
    <Description("Ruft einen Wert ab, der angibt, ob der ausgewählte Beteiligte auch dann markiert bleibt, wenn der Aktenbeteiligtenbaum den Fokus verliert, oder legt diesen fest.")> Public Property HideSelection() As Boolean
        Get
            Return ABTree.HideSelection
        End Get
        Set(ByVal value As Boolean)
            ABTree.HideSelection = value
        End Set
    End Property

    <Description("Ruft einen Wert ab, der angibt ob der Eltern-Beteiligte zum selektierten Kind-Beteiligte mitselektiert werden soll (CheckEvent wird nicht beim Eltern-Beteiligten ausgelöst), oder legt diesen fest.")> _
    Property AutoCheckParent() As Boolean
        Get
            Return m_bAutoCheckParent
        End Get
        Set(ByVal value As Boolean)
            m_bAutoCheckParent = value
            If m_bAutoCheckChilds And m_bAutoCheckParent Then
                m_bAutoCheckChilds = False ': damit beides nicht gleichzeitig True sein kann (wird sonst endlos gecheckt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' AutoCheckChilds cascades only from root header nodes; see ABTree_AfterCheck.
    ''' </summary>
    <Description("Ruft einen Wert ab, der angibt ob die Kind-Beteiligten zum selektierten Hauptknoten mitselektiert werden sollen (CheckEvent werden bei den Kind-Beteiligten ausgelöst), oder legt diesen fest.")> _
       Property AutoCheckChilds() As Boolean
        Get
            Return m_bAutoCheckChilds
        End Get
        Set(ByVal value As Boolean)
            m_bAutoCheckChilds = value
            If m_bAutoCheckChilds And m_bAutoCheckParent Then
                m_bAutoCheckParent = False ': damit beides nicht gleichzeitig True sein kann (wird sonst endlos gecheckt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read at build time by GetBeteiligtenText and the representative builders, so a change shows
    ''' after the next rebuild.
    ''' </summary>
    <Description("")> Property AdressenAnzeigen() As Boolean
        Get
            Return m_bShowAdresse
        End Get
        Set(ByVal value As Boolean)
            m_bShowAdresse = value
        End Set
    End Property

    Property AlleAusklappen() As Boolean
        Get
            Return m_bAlleAusklappen
        End Get
        Set(ByVal value As Boolean)
            m_bAlleAusklappen = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field. The constructor binds ABTree.Scrollable to this property, and the setter also
    ''' writes it directly; the null check lets the setter run while ABTree does not exist yet.
    ''' </summary>
    Private _scrollable As Boolean = True
    Property Scrollable() As Boolean
        Get
            Return _scrollable
        End Get
        Set(ByVal value As Boolean)
            _scrollable = value
            If ABTree IsNot Nothing Then ABTree.Scrollable = _scrollable
        End Set
    End Property

    ''' <summary>
    ''' Returns a new array built from the internal list, so callers can read the items, but adding
    ''' or removing entries does not affect the control.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public ReadOnly Property ABTreeItems() As ABTreeItem()
        Get
            Return m_ABTreeItems.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Handles check changes made by the user and by code. It first undoes checks that are not
    ''' allowed, then propagates the change down or up according to AutoCheckChilds or
    ''' AutoCheckParent, and finally raises the typed Check and Uncheck events. Assignments made
    ''' while propagating clear m_bCheckIt, so the AfterCheck run they trigger stops at the Exit Sub
    ''' below when AutoCheckParent is on.
    ''' </summary>
    Private Sub ABTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ABTree.AfterCheck

        ' A root header with no tag and no children cannot stay checked, so it is unchecked again
        ' under the guard. Processing then continues with the node unchecked.
        If e.Node.Checked And e.Node.Tag Is Nothing And e.Node.Parent Is Nothing And (e.Node.Nodes Is Nothing Or e.Node.Nodes.Count = 0) Then
            m_bCheckIt = False
            e.Node.Checked = False
            m_bCheckIt = True
        End If

        ' With VertreterAnsprechpartnerAnzeigen on, a checked representative whose first child
        ' item is not a contact person (for example a further representative) is unchecked again
        ' under the guard. A representative that carries contact persons, or has no children, may
        ' stay checked. No Check events are raised for the unchecked node, because the Else branch
        ' is skipped.
        If VertreterAnsprechpartnerAnzeigen AndAlso e.Node.Checked AndAlso Not e.Node.Tag Is Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso CType(e.Node.Tag, ABTreeItem).ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.GesetzlicherVertreter AndAlso CType(e.Node.Tag, ABTreeItem).ChildItemCount > 0 AndAlso CType(e.Node.Tag, ABTreeItem).ChildItems(0).ItemType <> ABTreeItem.eABTreeItemType.Ansprechpartner Then
            m_bCheckIt = False
            CType(e.Node.Tag, ABTreeItem)._node.Checked = False
            m_bCheckIt = True

        Else
            ' AutoCheckChilds: checking or unchecking a root header copies its state to the whole
            ' subtree under the guard, assigning a node only where its state differs.
            If m_bAutoCheckChilds Then
                If (e.Node.Tag Is Nothing AndAlso e.Node.Parent Is Nothing) And Not e.Node.Nodes Is Nothing Then
                    'wenn es ein Hauptknoten ist, werden seine Kinder
                    'auch checked bzw. unchecked
                    Dim n As TreeNode
                    For Each n In e.Node.Nodes
                        m_bCheckIt = False
                        If n.Checked <> e.Node.Checked Then
                            n.Checked = e.Node.Checked
                        End If
                        CheckAllKids(n, e.Node.Checked)
                        m_bCheckIt = True
                    Next n
                End If
            End If


            ' AutoCheckParent: the steps below push the change down to contact persons and
            ' representatives and up to the header. When the handler is reached through a guarded
            ' assignment, it returns instead.
            If m_bAutoCheckParent Then
                'die Eltern-Beteiligte wird sofort selektiert oder
                'wenn es der letzte Kind-Beteiligte ist, dessen Elternknoten wird deselektiert

                If m_bCheckIt Then

                    ' A representative's state is copied to the participant at the top of its
                    ' chain. getTopParentItem skips items with a short key, which representatives
                    ' have, and stops at the participant item.
                    If VertreterAnsprechpartnerAnzeigen AndAlso e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso CType(e.Node.Tag, ABTreeItem).ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.GesetzlicherVertreter Then
                        Dim topitem As ABTreeItem = getTopParentItem(CType(e.Node.Tag, ABTreeItem))
                        If topitem IsNot Nothing Then
                            m_bCheckIt = False
                            topitem._node.Checked = e.Node.Checked
                            m_bCheckIt = True
                        End If
                    End If

                    'der Eltern-Beteiligte wird mitselektiert (CheckEvent wird nur für die Kind-Beteiligten ausgelöst)
                    If e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso CType(e.Node.Tag, ABTreeItem).ChildItemCount > 0 Then
                        'Alle Kind-Beteiligte durchlaufen
                        Dim myitem As ABTreeItem = CType(e.Node.Tag, ABTreeItem)
                        ' An AnsprechpartnerListe whose first entry has number 255 marks the
                        ' selection-list case (bauAnsprechtext labels 255 as "Auswahlliste");
                        ' apoffset 1 skips that entry when matching. Example: the list [255, 3]
                        ' gives apoffset 1, so only the contact with number 3 is checked.
                        Dim bena As clsAktenbeteiligter = myitem.ToAktenbeteiligter
                        Dim hasAnsprechpartner As Boolean = False
                        If bena.AnsprechpartnerListe.Count > 0 AndAlso bena.AnsprechpartnerListe(0).AnsprechpartnerNr = 255 Then
                            hasAnsprechpartner = True
                        End If

                        Dim apoffset As Integer = 0
                        If hasAnsprechpartner Then apoffset = 1

                        ' For a checked participant, a contact child is checked when its number
                        ' appears in the list after the offset. If the list has no such entries,
                        ' the first contact child found is checked and the loop ends. Unchecking
                        ' the participant unchecks every contact child. The writes go through
                        ' ABTreeItem.Checked, which clears the guard. Example: the list [255] has
                        ' Count 1, which is not above apoffset 1, so only the first contact is
                        ' checked.
                        For Each kid As ABTreeItem In myitem.ChildItems
                            If kid IsNot Nothing AndAlso kid.ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                                If myitem.Checked Then
                                    If bena.AnsprechpartnerListe.Count > apoffset Then
                                        For i As Integer = apoffset To bena.AnsprechpartnerListe.Count - 1
                                            If bena.AnsprechpartnerListe(i).AnsprechpartnerNr = kid.ToAnsprechpartner.lAnsprechpartnerNr Then
                                                kid.Checked = True
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        kid.Checked = CType(e.Node.Tag, ABTreeItem).Checked
                                        If Not CType(e.Node.Tag, ABTreeItem).Checked Then Continue For
                                        Exit For
                                    End If
                                Else
                                    kid.Checked = CType(e.Node.Tag, ABTreeItem).Checked
                                End If
                            Else
                                ' A representative child passes the participant's state to the
                                ' item that getLastItemByArt returns for it. This assignment does
                                ' not clear the guard, so AfterCheck runs fully for that node.
                                If VertreterAnsprechpartnerAnzeigen AndAlso kid IsNot Nothing AndAlso kid.ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso kid.ToAktenbeteiligter.lBeteiligtenArt = RABeteiligtenArt.GesetzlicherVertreter Then
                                    Dim kidParent As ABTreeItem = getLastItemByArt(kid, RABeteiligtenArt.GesetzlicherVertreter)
                                    If kidParent IsNot Nothing Then
                                        kidParent._node.Checked = e.Node.Checked
                                    End If
                                End If
                            End If
                        Next
                    ElseIf e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Ansprechpartner AndAlso CType(e.Node.Tag, ABTreeItem).Parent IsNot Nothing Then
                        ' A checked contact person checks its parent item; unchecking a contact
                        ' person leaves the parent as it is.
                        If CType(e.Node.Tag, ABTreeItem).Checked Then
                            CType(e.Node.Tag, ABTreeItem).Parent.Checked = True
                        End If
                    ElseIf (e.Node.Tag Is Nothing AndAlso e.Node.Parent Is Nothing) And Not e.Node.Nodes Is Nothing Then
                        'wenn es ein Hauptknoten ist, werden seine Kinder
                        'auch checked bzw. unchecked
                        Dim n As TreeNode
                        For Each n In e.Node.Nodes
                            m_bCheckIt = False
                            n.Checked = e.Node.Checked
                            CheckAllKids(n, e.Node.Checked)
                            m_bCheckIt = True
                        Next n
                    End If

                    'es werden auch die Eltern die eventuell einen andere Farbe haben müssen, bearbeitet
                    If e.Node.Parent IsNot Nothing Then

                        'anpassen der obersten Eltern Knoten falls es die selektierten Kind-Beteiligte mitselektiert werden sollen
                        'die oberste Eltern-Beteiligte wird sofort deselektiert (CheckEvent wird nur für die Kind-Beteiligten ausgelöst)
                        Dim oParent As TreeNode = GetHeaderParent(e.Node.Parent)
                        If oParent IsNot Nothing AndAlso oParent.Nodes IsNot Nothing Then

                            Dim NodesCount As Integer = GetAllKidCount(oParent)
                            Dim NodesCheckedCount As Integer = GetAllKidCount(oParent, True)
                            m_bCheckIt = False
                            If NodesCheckedCount <> NodesCount Then
                                oParent.Checked = False
                            Else
                                oParent.Checked = True
                            End If
                            m_bCheckIt = True
                        End If

                    End If

                    ' Selecting the changed node raises AfterSelect, so the host also receives the
                    ' selection events for it.
                    ABTree.SelectedNode = e.Node
                Else
                    ' A guarded re-entry ends here, so nodes changed under the guard while
                    ' propagating raise no Check events.
                    Exit Sub
                End If
            End If

            ' The generic item event is raised first, then the typed one. An untagged header
            ' raises CheckBeteiligter or UncheckBeteiligter with Nothing. Exceptions thrown by
            ' handlers are discarded.
            Try
                If e.Node.Tag IsNot Nothing Then
                    If e.Node.Checked Then
                        RaiseEvent CheckABItem(CType(e.Node.Tag, ABTreeItem))
                    Else
                        RaiseEvent UncheckABItem(CType(e.Node.Tag, ABTreeItem))
                    End If
                End If
                If e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                    If e.Node.Checked Then
                        RaiseEvent CheckBeteiligter(CType(e.Node.Tag, ABTreeItem).ToAktenbeteiligter)
                    Else
                        RaiseEvent UncheckBeteiligter(CType(e.Node.Tag, ABTreeItem).ToAktenbeteiligter)
                    End If
                ElseIf e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem)._type = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                    If e.Node.Checked Then
                        RaiseEvent CheckAnsprechpartner(CType(e.Node.Tag, ABTreeItem).ToAnsprechpartner)
                    Else
                        RaiseEvent UncheckAnsprechpartner(CType(e.Node.Tag, ABTreeItem).ToAnsprechpartner)
                    End If
                ElseIf e.Node.Checked Then
                    RaiseEvent CheckBeteiligter(Nothing)
                Else
                    RaiseEvent UncheckBeteiligter(Nothing)
                End If

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Ermittelt das oberste Parent (Mandant), welches einer Adressnummer(Ansprechpartner) zugeordnet ist.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    Private Function getLastItemByArt(ByVal item As ABTreeItem, ByVal art As RABeteiligtenArt) As ABTreeItem
        ' Looks at the child items of item. A participant child of a different art returns item
        ' itself, the first child of the given art returns that child, and contact-person children
        ' are skipped. Without such children, item is returned when it has the given art itself,
        ' otherwise Nothing. Example: a representative whose only children are contact persons is
        ' returned itself.
        If item IsNot Nothing AndAlso item.ChildItemCount > 0 Then
            For Each child As ABTreeItem In item.ChildItems
                If child.ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso child.ToAktenbeteiligter.lBeteiligtenArt <> art Then
                    Return item
                Else
                    If child.ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso child.ToAktenbeteiligter.lBeteiligtenArt = art Then
                        getLastItemByArt(child, art)
                        If child IsNot Nothing Then Return child
                    End If
                End If
            Next
        End If

        If item.ToAktenbeteiligter.lBeteiligtenArt = art Then
            Return item
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Ermittelt das oberste Parent, welches bei einem Knotenupdate berücksichtigt werden muss.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    Private Function getTopParentItem(ByVal item As ABTreeItem) As ABTreeItem
        ' Climbs the Parent chain to the first item whose key is longer than three characters,
        ' which are the participant items keyed in BeteiligteAnzeigen; representatives and contact
        ' persons carry an empty key. Example: a representative under participant "rag0001"
        ' resolves to that participant.
        If item IsNot Nothing AndAlso item._key.Length > 3 Then
            Return item
        ElseIf Not item.Parent Is Nothing Then
            Return getTopParentItem(item.Parent)
        End If
        Return Nothing
    End Function


    ' Die rekursive Funktion zählt die Kind-Knoten, deren Checked-Zustand bCheck entspricht.
    Private Function GetAllKidCount(ByVal Node As TreeNode, ByVal bCheck As Boolean) As Integer
        ' Counts the descendants whose Checked equals bCheck, depth first, without counting Node
        ' itself. Example: header → A (checked) → A's contact (unchecked) gives 1 for True and 1
        ' for False.
        Dim NodeCount As Integer = 0
        Dim n As TreeNode
        If Not Node.Nodes Is Nothing Then
            For Each n In Node.Nodes

                If n.Checked = bCheck Then
                    NodeCount = NodeCount + 1
                End If

                NodeCount = NodeCount + GetAllKidCount(n, bCheck)

            Next
        End If
        Return NodeCount
    End Function

    ' Die rekursive Funktion überprüft wie viele Knoten es beim Aufruf des Knotens existieren
    Private Function GetAllKidCount(ByVal Node As TreeNode) As Integer
        Dim NodeCount As Integer = 0
        Dim n As TreeNode
        If Not Node.Nodes Is Nothing Then
            For Each n In Node.Nodes

                NodeCount = NodeCount + 1

                NodeCount = NodeCount + GetAllKidCount(n)

            Next
        End If
        Return NodeCount
    End Function

    ''' <summary>
    ''' Sets the whole subtree to bCheck, assigning only where the state differs. It does not touch
    ''' m_bCheckIt; the callers in ABTree_AfterCheck clear it first.
    ''' </summary>
    Private Sub CheckAllKids(ByVal Node As TreeNode, ByVal bCheck As Boolean)
        Dim n As TreeNode
        If Not Node.Nodes Is Nothing Then
            For Each n In Node.Nodes
                If n.Checked <> bCheck Then
                    n.Checked = bCheck
                End If
                CheckAllKids(n, bCheck)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the root ancestor of node, or node itself at root level. ABTree_AfterCheck passes
    ''' the parent of the changed node, so the result is the group header.
    ''' </summary>
    Private Function GetHeaderParent(ByVal node As TreeNode) As TreeNode

        If node.Parent Is Nothing Then
            Return node
        Else
            Return GetHeaderParent(node.Parent)
        End If

    End Function

    ''' <summary>
    ''' Raises BeteiligterAusgewaehlt only for participant items and ABItemAusgewaehlt for any
    ''' tagged node; headers raise neither. If anything throws, listeners receive
    ''' BeteiligterAusgewaehlt with Nothing.
    ''' </summary>
    Private Sub ABTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ABTree.AfterSelect
        Try
            If e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                RaiseEvent BeteiligterAusgewaehlt(CType(e.Node.Tag, ABTreeItem).ToAktenbeteiligter)
            End If
            If e.Node.Tag IsNot Nothing Then
                RaiseEvent ABItemAusgewaehlt(CType(e.Node.Tag, ABTreeItem))
            End If

        Catch ex As Exception
            RaiseEvent BeteiligterAusgewaehlt(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Checks node when all direct children are checked or it has none. With bSwitch True, it is
    ''' also checked when a child is unchecked, so with bSwitch the node ends up checked in every
    ''' case. The change is made under the guard. Example: children [checked, unchecked] give False,
    ''' or True with bSwitch.
    ''' </summary>
    Private Sub CheckParent(ByVal node As TreeNode, Optional ByVal bSwitch As Boolean = False)
        Dim bCheck As Boolean = True
        Dim Anzahl As Integer = 0
        Dim n As TreeNode

        If Not node.Nodes Is Nothing And node.Nodes.Count > 0 Then
            For Each n In node.Nodes
                If Not n.Checked Then
                    Anzahl = Anzahl + 1
                    bCheck = False
                End If
            Next
        End If
        m_bCheckIt = False
        If bSwitch And Anzahl > 0 Then
            node.Checked = True
        Else
            node.Checked = bCheck
        End If
        m_bCheckIt = True
    End Sub

    Public Sub ClearTree()
        ' Loading an empty Rechtsanwaltsakte resets the current file and clears m_ABTreeItems. Any
        ' header nodes that this load adds are removed afterwards.
        Dim cAkte As New clsAkte()
        cAkte.lAktenTyp = clsAkte.EnumAktentyp.Rechtsanwaltsakte
        Me.BeteiligteAnzeigen(cAkte, eBeteiligtenArten.AlleBeteiligten)
        ABTree.Nodes.Clear()
    End Sub


    ''' <summary>
    ''' Loads the addresses for the given numbers from SQL Server into m_Adressen, then follows
    ''' representative links. Addresses with bKorrespondenzMitVertreter set are queued, and their
    ''' representative (iIDVertreter = 1) is fetched, cached and written into the original's Ver. A
    ''' representative with the same flag is queued for the next round. Rounds end when nothing new
    ''' is found or after MAXGESVERTRETTER rounds. Example: A (flag) → B (flag) → C: round 1 caches
    ''' B and sets A.Ver, round 2 caches C and sets B.Ver.
    ''' </summary>
    Private Sub SetAdressen(ByVal nAdressenNummern() As Integer, Optional ByVal WithAnsprechpartner As Boolean = True)
        Dim sDB As String = "SELVOLIO"
        Using my_Conn As New SqlConnection
            ' The connection string comes from RARuntime.Instance.RAPlatz, using either integrated
            ' Windows login or SQL login with user and password, and a 300-second connect timeout.
            Dim sConn As String = "Data Source=" & RARuntime.Instance.RAPlatz.sSQLServerName & ";" & _
                                        "Initial Catalog=" & sDB & ";" & _
                                        "Connection Timeout=300;"
            If RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.Integrated Then
                sConn &= "Integrated Security=SSPI;" & "Persist Security Info=False"
            Else
                sConn &= "Integrated Security=false;" & _
                        "User ID=" & RARuntime.Instance.RAPlatz.sSQLServerBenutzer & ";" & _
                        "Password=" & RARuntime.Instance.RAPlatz.sSQLServerPWD
            End If
            my_Conn.ConnectionString = sConn

            my_Conn.Open()
            Using my_Command As SqlCommand = my_Conn.CreateCommand
                my_Command.CommandType = CommandType.Text

                Dim nr_vertreter As New List(Of Integer)()
                Dim nr_ver As New List(Of Integer)()

                ' One parameter per number, named @nr0, @nr1 and so on and joined with OR. For the
                ' numbers {5, 9} the text ends "iAdressNummer = @nr0 OR tblAdressen.iAdressNummer
                ' = @nr1".
                Dim strSQl As String = "SELECT tblAdressen.* FROM tblAdressen WHERE "
                For i As Integer = 0 To nAdressenNummern.Count - 1
                    If i > 0 Then strSQl += " OR "
                    strSQl += "tblAdressen.iAdressNummer = @nr" & i
                    my_Command.Parameters.AddWithValue("@nr" & i, nAdressenNummern(i))
                Next
                my_Command.CommandText = strSQl

                Dim my_da As New SqlDataAdapter(my_Command)
                Dim my_dt As New DataTable
                my_da.Fill(my_dt)

                ' Created on first use and kept, so later calls add to the same cache.
                If m_Adressen Is Nothing Then
                    m_Adressen = New Hashtable()
                End If

                For i As Integer = 0 To my_dt.Rows.Count - 1
                    ' Addresses that are already cached are skipped, including their entry in the
                    ' representative queue, so a second call for the same number does not query
                    ' its representatives again.
                    If m_Adressen.ContainsKey(CInt(my_dt.Rows(i)("iAdressNummer"))) = False Then
                        Dim newAdr As Adresse = GetAdresseFromData(my_dt.Rows(i))
                        If CBool(my_dt.Rows(i)("bKorrespondenzMitVertreter")) Then
                            nr_vertreter.Add(CInt(newAdr.Nr))
                        Else
                            nr_ver.Add(CInt(newAdr.Nr))
                        End If

                        m_Adressen.Add(CInt(newAdr.Nr), newAdr)
                    End If
                Next

                If nr_vertreter.Count > 0 Then

                    Dim iErrcount As Integer = 0
                    Do
                        Dim has_result As Boolean = False

                        ' select Vertreter
                        Dim sql1 As String = "SELECT adr0.iAdressNummer as OrigAdressnummer, adr1.iAdressNummer as VertreterNummer, adr1.* FROM ((tblAdressen as adr0 INNER JOIN tblAdressenVertreter ON adr0.GUIDAdresse = tblAdressenVertreter.GUIDAdresse) INNER JOIN tblAdressen as adr1 ON tblAdressenVertreter.GUIDAdresseVertreter = adr1.GUIDAdresse) WHERE tblAdressenVertreter.iIDVertreter = 1"

                        strSQl = "SELECT * FROM (" & sql1 & ") as Ergebnis WHERE "
                        ' The same command object is reused, so the old parameters must be removed
                        ' before the @nr names are assigned again.
                        my_Command.Parameters.Clear()
                        For i As Integer = 0 To nr_vertreter.Count - 1
                            If i > 0 Then strSQl += " OR "
                            strSQl += "Ergebnis.OrigAdressnummer = @nr" & i
                            my_Command.Parameters.AddWithValue("@nr" & i, nr_vertreter(i))
                        Next
                        my_Command.CommandText = strSQl
                        ' The queue is emptied before the rows are read, so afterwards it holds
                        ' only the representatives found in this round.
                        nr_vertreter.Clear()

                        Dim my_da2 As New SqlDataAdapter(my_Command)
                        Dim my_dt2 As New DataTable
                        my_da2.Fill(my_dt2)

                        For i As Integer = 0 To my_dt2.Rows.Count - 1
                            Dim nrvertreter As Integer = CInt(my_dt2.Rows(i)("OrigAdressnummer").ToString)
                            ' Rows are matched back to their originals by OrigAdressnummer. Only
                            ' cached originals with a number get the representative number written
                            ' into Ver.
                            If m_Adressen.ContainsKey(nrvertreter) Then
                                Dim orig_adr As Adresse = CType(m_Adressen(nrvertreter), Adresse)
                                If Not orig_adr Is Nothing AndAlso orig_adr.Nr.Length > 0 Then
                                    orig_adr.Ver = my_dt2.Rows(i)("VertreterNummer").ToString
                                    ' A representative that is already cached is neither added
                                    ' again nor queued, and it does not count as a new result. The
                                    ' loop therefore ends once a chain leads only to known
                                    ' addresses.
                                    If m_Adressen.ContainsKey(CInt(orig_adr.Ver)) = False Then
                                        m_Adressen.Add(CInt(orig_adr.Ver), GetAdresseFromData(my_dt2.Rows(i)))

                                        If CBool(my_dt2.Rows(i)("bKorrespondenzMitVertreter")) Then
                                            nr_vertreter.Add(CInt(orig_adr.Ver))
                                        End If
                                        has_result = True
                                    End If
                                End If
                            End If
                        Next

                        If has_result = False Then Exit Do

                        ' Counts completed rounds. At MAXGESVERTRETTER the loop stops even if
                        ' representatives are still queued.
                        iErrcount += 1 'loop maxanzahl erreicht

                    Loop While iErrcount < MAXGESVERTRETTER
                End If
                my_Conn.Close()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds the address part of a label: Nach_Vorname and, with bMitAdresse, the place and the
    ''' subject line when they are not empty. Example: "Name, Vorname" with Ort "12345 Ort" and
    ''' subject "Kauf" gives "Name, Vorname, 12345 Ort, Kauf".
    ''' </summary>
    Private Function GetBeteiligtenText(ByVal clsAdr As Adresse, Optional ByVal bMitAdresse As Boolean = False, Optional ByVal sBetreff1 As String = Nothing) As String
        Dim sBetText As String
        With clsAdr
            sBetText = .Nach_Vorname
            If bMitAdresse Then
                If Len(Trim(.Ort)) <> 0 Then sBetText = sBetText & "," & " " & .Ort
                If Len(sBetreff1) <> 0 Then sBetText = sBetText & "," & " " & sBetreff1
            End If
        End With
        Return sBetText
    End Function

    ''' <summary>
    ''' Füllt ein Listobject mit den selektierten Beteiligten im Aktenbeteiligtenbaum
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAusgewaehlteABTreeItems() As List(Of ABTreeItem)
        ' Returns a list, not Nothing. In single selection it holds the tagged SelectedNode, or
        ' nothing for a header. In multiple selection it holds every checked tagged node in
        ' depth-first order, contact persons and representatives included.
        Dim Beteiligte As New List(Of ABTreeItem)
        Dim ABTreeItemList As List(Of ABTreeItem)
        Dim Knoten As TreeNode
        GetAusgewaehlteABTreeItems = Nothing

        If m_bMultiselection = False Then ' Einfachauswahl
            If ABTree.SelectedNode IsNot Nothing AndAlso ABTree.SelectedNode.Tag IsNot Nothing Then
                Beteiligte.Add(CType(ABTree.SelectedNode.Tag, ABTreeItem))
            End If
            GetAusgewaehlteABTreeItems = Beteiligte
        Else ' Mehrfachauswahl
            For Each Knoten In ABTree.Nodes
                If Knoten.Checked And Knoten.Tag IsNot Nothing Then
                    Beteiligte.Add(CType(Knoten.Tag, ABTreeItem))
                End If

                If Knoten.Nodes.Count > 0 Then
                    ABTreeItemList = GetAusgewaehlteABTreeItemsFromParent(Knoten)
                    If ABTreeItemList IsNot Nothing Then
                        For Each cItem As ABTreeItem In ABTreeItemList
                            Beteiligte.Add(cItem)
                        Next cItem
                    End If
                End If
            Next Knoten

            GetAusgewaehlteABTreeItems = Beteiligte
        End If
    End Function

    ''' <summary>
    ''' Collects the checked tagged nodes below ParentNode, each parent before its descendants; the
    ''' result is a new list even when it is empty.
    ''' </summary>
    Private Function GetAusgewaehlteABTreeItemsFromParent(ByVal ParentNode As TreeNode) As List(Of ABTreeItem)
        Dim Knoten As TreeNode
        Dim Beteiligte As New List(Of ABTreeItem)
        Dim ABTreeItemList As List(Of ABTreeItem)

        For Each Knoten In ParentNode.Nodes
            If Knoten.Checked And Knoten.Tag IsNot Nothing Then
                Beteiligte.Add(CType(Knoten.Tag, ABTreeItem))
            End If

            If Knoten.Nodes.Count > 0 Then 'Knoten = Parentknoten
                ABTreeItemList = GetAusgewaehlteABTreeItemsFromParent(Knoten)
                If ABTreeItemList IsNot Nothing Then
                    For Each cItem As ABTreeItem In ABTreeItemList
                        Beteiligte.Add(cItem)
                    Next cItem
                End If
            End If
        Next Knoten
        Return Beteiligte
    End Function


    ''' <summary>
    ''' In single selection with a participant selected, returns that participant through
    ''' GetBeteiligter, which also records its checked contact persons. In all other cases,
    ''' including single selection with a contact person or nothing selected, it walks the tree and
    ''' returns the checked participant nodes, representatives included.
    ''' </summary>
    Public Function GetAusgewaehlteBeteiligte() As List(Of clsAktenbeteiligter)
        Dim Beteiligte As List(Of clsAktenbeteiligter)
        Dim Knoten As TreeNode
        Beteiligte = New List(Of clsAktenbeteiligter)
        GetAusgewaehlteBeteiligte = Nothing

        If m_bMultiselection = False AndAlso Not ABTree.SelectedNode Is Nothing AndAlso Not ABTree.SelectedNode.Text.Contains(M_CSZUSATZ_ANSPRECHPARTNER) Then 'Einfachauswahl
            If ABTree.SelectedNode.Tag IsNot Nothing Then
                Beteiligte.Add(GetBeteiligter(ABTree.SelectedNode))
            End If
            GetAusgewaehlteBeteiligte = Beteiligte
        Else ' Mehrfachauswahl
            For Each Knoten In ABTree.Nodes
                If Knoten.Checked And Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                    Beteiligte.Add(GetBeteiligter(Knoten))
                End If

                If Knoten.Nodes.Count > 0 Then
                    Dim ABBeteiligte As List(Of clsAktenbeteiligter) = GetAusgewaehlteBeteiligteFromParent(Knoten)
                    If ABBeteiligte IsNot Nothing Then
                        For Each ABBeteiligter As clsAktenbeteiligter In ABBeteiligte
                            Beteiligte.Add(ABBeteiligter)
                        Next ABBeteiligter
                    End If
                End If
            Next Knoten

            GetAusgewaehlteBeteiligte = Beteiligte
        End If
    End Function

    ''' <summary>
    ''' Recursive helper that returns the checked participant nodes below ParentNode, each passed
    ''' through GetBeteiligter.
    ''' </summary>
    Private Function GetAusgewaehlteBeteiligteFromParent(ByVal ParentNode As TreeNode) As List(Of clsAktenbeteiligter)
        Dim Knoten As TreeNode
        Dim Beteiligte As New List(Of clsAktenbeteiligter)

        For Each Knoten In ParentNode.Nodes
            If Knoten.Checked And Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                Beteiligte.Add(GetBeteiligter(Knoten))
            End If

            If Knoten.Nodes.Count > 0 Then 'Knoten = Parentknoten
                Dim ABBeteiligte As List(Of clsAktenbeteiligter) = GetAusgewaehlteBeteiligteFromParent(Knoten)
                If ABBeteiligte IsNot Nothing Then
                    For Each ABBeteiligter As clsAktenbeteiligter In ABBeteiligte
                        Beteiligte.Add(ABBeteiligter)
                    Next ABBeteiligter
                End If
            End If
        Next Knoten

        Return Beteiligte
    End Function

    ''' <summary>
    ''' Mirror of GetAusgewaehlteBeteiligte for contact persons. Single selection reads SelectedNode
    ''' when its label carries the contact prefix; otherwise the checked contact-person nodes of the
    ''' whole tree are returned.
    ''' </summary>
    Public Function GetAusgewaehlteAnsprechpartner() As List(Of clsAnsprechpartner)
        Dim Ansp As List(Of clsAnsprechpartner)
        Dim Knoten As TreeNode
        Ansp = New List(Of clsAnsprechpartner)
        GetAusgewaehlteAnsprechpartner = Nothing
        If m_bMultiselection = False AndAlso Not ABTree.SelectedNode Is Nothing AndAlso ABTree.SelectedNode.Text.Contains(M_CSZUSATZ_ANSPRECHPARTNER) Then 'Einfachauswahl
            If ABTree.SelectedNode.Tag IsNot Nothing AndAlso CType(ABTree.SelectedNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                Ansp.Add(CType(ABTree.SelectedNode.Tag, ABTreeItem).ToAnsprechpartner)
            End If
            GetAusgewaehlteAnsprechpartner = Ansp
        Else ' Mehrfachauswahl
            For Each Knoten In ABTree.Nodes
                If Knoten.Checked And Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                    Ansp.Add(CType(Knoten.Tag, ABTreeItem).ToAnsprechpartner)
                End If

                If Knoten.Nodes.Count > 0 Then
                    Dim AnspList As List(Of clsAnsprechpartner) = GetAusgewaehlteAnsprechpartnerFromParent(Knoten)
                    If AnspList IsNot Nothing Then
                        For Each Ansprechpartner As clsAnsprechpartner In AnspList
                            Ansp.Add(Ansprechpartner)
                        Next Ansprechpartner
                    End If
                End If
            Next Knoten

            GetAusgewaehlteAnsprechpartner = Ansp
        End If
    End Function

    ''' <summary>
    ''' Recursive helper that collects the checked contact-person nodes below ParentNode.
    ''' </summary>
    Private Function GetAusgewaehlteAnsprechpartnerFromParent(ByVal ParentNode As TreeNode) As List(Of clsAnsprechpartner)
        Dim Knoten As TreeNode
        Dim Ansp As New List(Of clsAnsprechpartner)

        For Each Knoten In ParentNode.Nodes
            If Knoten.Checked And Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                Ansp.Add(CType(Knoten.Tag, ABTreeItem).ToAnsprechpartner)
            End If

            If Knoten.Nodes.Count > 0 Then 'Knoten = Parentknoten
                Dim AnspList As List(Of clsAnsprechpartner) = GetAusgewaehlteAnsprechpartnerFromParent(Knoten)
                If AnspList IsNot Nothing Then
                    For Each Ansprechpartner As clsAnsprechpartner In AnspList
                        Ansp.Add(Ansprechpartner)
                    Next Ansprechpartner
                End If
            End If
        Next Knoten

        Return Ansp
    End Function

    ''' <summary>
    ''' Finds the participant that owns the given contact-person object, compared by reference, by
    ''' searching below each root node; returns Nothing if the object is not in the tree.
    ''' </summary>
    Public Function GetParentBeteiligter(ByVal ChildAnsprechpartner As clsAnsprechpartner) As clsAktenbeteiligter
        Dim Knoten As TreeNode

        For Each Knoten In ABTree.Nodes
            If Knoten.Nodes.Count > 0 Then 'Knoten = Parentknoten
                Dim Beteiligter As clsAktenbeteiligter = GetParentBeteiligter(ChildAnsprechpartner, Knoten)
                If Beteiligter IsNot Nothing Then
                    Return Beteiligter
                End If
            End If
        Next Knoten

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the item above the node that holds the given participant object, compared by
    ''' reference. For a representative this is the participant or representative it hangs under.
    ''' </summary>
    Public Function GetParentBeteiligter(ByVal ChildAktenbeteiligter As clsAktenbeteiligter) As clsAktenbeteiligter
        For Each Knoten As TreeNode In ABTree.Nodes
            If Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                Dim Beteiligter As clsAktenbeteiligter = CType(Knoten.Tag, ABTreeItem).ToAktenbeteiligter
                If Beteiligter Is ChildAktenbeteiligter Then
                    Return CType(Knoten.Parent.Tag, ABTreeItem).ToAktenbeteiligter
                End If
            End If
            If Knoten.Nodes.Count > 0 Then
                Dim bet As clsAktenbeteiligter = GetParentBeteiligter(ChildAktenbeteiligter, Knoten)
                If bet IsNot Nothing Then
                    Return bet
                End If
            End If

        Next Knoten
        Return Nothing
    End Function

    ''' <summary>
    ''' Recursive search for the contact-person node holding this exact object; returns the
    ''' participant of that node's parent.
    ''' </summary>
    Private Function GetParentBeteiligter(ByVal ChildAnsprechpartner As clsAnsprechpartner, ByVal nodeparent As TreeNode) As clsAktenbeteiligter
        For Each Knoten As TreeNode In nodeparent.Nodes
            If Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner AndAlso CType(Knoten.Tag, ABTreeItem).ToAnsprechpartner() Is ChildAnsprechpartner Then
                Return CType(Knoten.Parent.Tag, ABTreeItem).ToAktenbeteiligter()
            End If
            If Knoten.Nodes.Count > 0 Then
                Dim Beteiligter As clsAktenbeteiligter = GetParentBeteiligter(ChildAnsprechpartner, Knoten)
                If Beteiligter IsNot Nothing Then
                    Return Beteiligter
                End If
            End If
        Next Knoten
        Return Nothing
    End Function

    ''' <summary>
    ''' Recursive search for the participant node holding this exact object; returns the participant
    ''' of its parent node when that parent is tagged. A match directly under a header returns
    ''' nothing at this level, and the search goes on.
    ''' </summary>
    Private Function GetParentBeteiligter(ByVal ChildAktenbeteiligter As clsAktenbeteiligter, ByVal nodeparent As TreeNode) As clsAktenbeteiligter
        For Each Knoten As TreeNode In nodeparent.Nodes
            If Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                Dim Beteiligter As clsAktenbeteiligter
                Beteiligter = CType(Knoten.Tag, ABTreeItem).ToAktenbeteiligter
                If Beteiligter Is ChildAktenbeteiligter Then
                    If Not Knoten.Parent Is Nothing AndAlso Not Knoten.Parent.Tag Is Nothing Then
                        Return CType(Knoten.Parent.Tag, ABTreeItem).ToAktenbeteiligter()
                    End If
                End If
            End If
            If Knoten.Nodes.Count > 0 Then
                Dim Beteiligter As clsAktenbeteiligter = GetParentBeteiligter(ChildAktenbeteiligter, Knoten)
                If Beteiligter IsNot Nothing Then
                    Return Beteiligter
                End If
            End If
        Next Knoten
        Return Nothing
    End Function


#Region "Vorschlagen"

    ''' <summary>
    ''' Selects a participant by group and rank, using the key scheme of BeteiligteAnzeigen; a rank
    ''' of 0 is treated as 1. For clients and opponents the key is prefix plus rank, for example
    ''' "rag0002". The insurer and the opponent's representative append "rsv0001" or "gbv0001" to
    ''' the key of the participant with rank lRangfolge, which finds that participant's first-ranked
    ''' entry. Nodes.Find searches all depths, and the first hit is used.
    ''' </summary>
    Public Overloads Sub BeteiligtenVorschlagen(ByVal eBeteiligtenArt As eBeteiligtenArten, ByVal lRangfolge As Long, ByVal lRangfolgeUnterbeteiligter As Long)
        Dim bExpand As Boolean = False
        Dim Schluessel As String = String.Empty
        Dim sBeteiligtenSchluessel As String = String.Empty
        Dim thenode As TreeNode = Nothing
        Dim fndnodes() As TreeNode = Nothing
        Dim cNode As TreeNode = Nothing
        If lRangfolge = 0 Then lRangfolge = 1
        If lRangfolge = 1 Then bExpand = True
        sBeteiligtenSchluessel = lRangfolge.ToString.PadLeft(4, "0"c)


        Try
            With ABTree
                Select Case eBeteiligtenArt
                    Case eBeteiligtenArten.RAMandant, eBeteiligtenArten.RARechtsschutz
                        Schluessel = M_CSKEY_MANDANT & sBeteiligtenSchluessel
                        'Rechtschutzversicherung
                        If eBeteiligtenArt = eBeteiligtenArten.RARechtsschutz Then
                            Schluessel &= M_CSKEY_RECHTSSCHUTZ & "0001"
                            If bExpand Then bExpand = False
                        End If
                    Case eBeteiligtenArten.RAGegnerBevollmächtigter, eBeteiligtenArten.RAGegner
                        Schluessel = M_CSKEY_GEGNER & sBeteiligtenSchluessel
                        'Gegner Bevollmächtigter
                        If eBeteiligtenArt = eBeteiligtenArten.RAGegnerBevollmächtigter Then
                            Schluessel &= M_CSKEY_GEGNERANWALT & "0001"
                            If bExpand Then bExpand = False
                        End If
                    Case eBeteiligtenArten.RAInstanz
                        Schluessel = M_CSKEY_INSTANZ & sBeteiligtenSchluessel
                    Case eBeteiligtenArten.Korrespondenzadressen
                        Schluessel = M_CSKEY_KORRESPONDENZ & sBeteiligtenSchluessel
                End Select

                If String.IsNullOrEmpty(Schluessel) = False Then
                    fndnodes = .Nodes.Find((Schluessel), True)
                End If


                If Not fndnodes Is Nothing AndAlso fndnodes.Length > 0 Then
                    thenode = fndnodes(0)

                    ' For rank 1, except for the insurer and representative keys, the root header
                    ' is scrolled into view instead of the found node. The found node is selected
                    ' in either case.
                    If bExpand = True Then
                        'Zuerst den obersten Knoten suchen (auch wenn's der gesuchte selbst ist)
                        cNode = thenode.Parent
                        While Not cNode Is Nothing
                            thenode = cNode
                            cNode = cNode.Parent
                        End While
                    End If
                    thenode.EnsureVisible() 'für scrollbar, da nicht alle knoten angezeigt werden können
                    .SelectedNode = fndnodes(0)

                End If

                ' Errors while searching are swallowed; after a successful run, scrolling is
                ' switched on.
                .Scrollable = True
            End With
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' -2 checks the participant with normal check propagation; see
    ''' BeteiligterVorschlagenAdresseRekursiv.
    ''' </summary>
    Public Sub BeteiligterVorschlagenAdresse(ByVal lAdressNummer As Long)
        BeteiligterVorschlagenAdresse(lAdressNummer, New Long() {-2})
    End Sub

    ''' <summary>
    ''' Wraps a single contact-person number. -1 checks the participant without propagating to its
    ''' contact persons.
    ''' </summary>
    Public Sub BeteiligterVorschlagenAdresse(ByVal lAdressNummer As Long, ByVal lAnsprechpartnerNummer As Long)
        BeteiligterVorschlagenAdresse(lAdressNummer, New Long() {lAnsprechpartnerNummer})
    End Sub

    ''' <summary>
    ''' Checks all participant nodes with the given address number; when none matches, adds a
    ''' root-level "Sonstiger:" node for the address. With no file loaded and an empty tree nothing
    ''' happens; with a file but an empty tree the "Sonstiger:" node is added at once. Errors are
    ''' shown in a message box.
    ''' </summary>
    Public Sub BeteiligterVorschlagenAdresse(ByVal lAdressNummer As Long, ByVal AnsprechpartnerNummern() As Long)
        Dim thenode As TreeNode
        Dim bFound As Boolean = False
        Try


            If m_CurrentAkte Is Nothing OrElse m_CurrentAkte.sAktennummer Is Nothing OrElse m_CurrentAkte.sAktennummer.Length = 0 Then
                If ABTree.Nodes.Count = 0 Then
                    Exit Sub
                End If
            End If
            If ABTree.Nodes.Count = 0 Then
                SonstigeAdresseHinzufuegen(lAdressNummer)
                Exit Sub
            End If

            ' A previous temporary "Sonstiger:" node is removed first, so the search runs only
            ' over the remaining nodes.
            If m_bSonstiger_als_temporäre_adresse Then
                For Each thenode In ABTree.Nodes
                    If InStr(1, thenode.Text, "Sonstiger:", CompareMethod.Binary) > 0 Then
                        ABTree.Nodes.Remove(thenode)
                        Exit For
                    End If
                Next thenode
            End If

            ' Beteiligte durchsuchen
            If ABTree.Nodes.Count > 0 Then
                Dim Knoten As TreeNode
                For Each Knoten In ABTree.Nodes
                    ' All roots are searched without stopping at the first hit, so every matching
                    ' participant gets checked.
                    If BeteiligterVorschlagenAdresseRekursiv(Knoten, lAdressNummer, eBeteiligtenArten.AlleBeteiligten, AnsprechpartnerNummern) = True Then
                        bFound = True
                    End If
                Next
            End If

            If Not bFound Then
                SonstigeAdresseHinzufuegen(lAdressNummer)
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler ! " & vbCrLf & _
                            "Modul: AktenbeteiligtenBaum" & vbCrLf & _
                            "Funktion: BeteiligterVorschlagenAdresse" & vbCrLf & _
                            "Fehlertext: " & ex.Message & vbCrLf, _
                            "AktenbeteiligtenBaum", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Variant restricted to one participant type and without contact-person handling. With
    ''' bSonstigerAnlegen False, a missing address leaves the tree unchanged.
    ''' </summary>
    Public Sub BeteiligterVorschlagenAdresse(ByVal lAdressNummer As Long, ByVal ebeteiligtenart As eBeteiligtenArten, Optional ByVal bSonstigerAnlegen As Boolean = True)
        Dim thenode As TreeNode
        Dim bFound As Boolean = False
        Try
            If m_CurrentAkte Is Nothing OrElse m_CurrentAkte.sAktennummer Is Nothing OrElse m_CurrentAkte.sAktennummer.Length = 0 Then
                If ABTree.Nodes.Count = 0 Then
                    Exit Sub
                End If
            End If
            If ABTree.Nodes.Count = 0 And bSonstigerAnlegen Then
                SonstigeAdresseHinzufuegen(lAdressNummer)
                Exit Sub
            End If
            If m_bSonstiger_als_temporäre_adresse Then
                For Each thenode In ABTree.Nodes
                    If InStr(1, thenode.Text, "Sonstiger:", CompareMethod.Binary) > 0 Then
                        ABTree.Nodes.Remove(thenode)
                        Exit For
                    End If
                Next thenode
            End If
            'Suchen:
            If ABTree.Nodes.Count > 0 Then
                For Each knoten As TreeNode In ABTree.Nodes
                    If BeteiligterVorschlagenAdresseRekursiv(knoten, lAdressNummer, ebeteiligtenart, Nothing) Then
                        bFound = True
                    End If
                Next
            End If

            If bFound = False And bSonstigerAnlegen Then
                SonstigeAdresseHinzufuegen(lAdressNummer)
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler ! " & vbCrLf & _
                            "Modul: AktenbeteiligtenBaum" & vbCrLf & _
                            "Funktion: BeteiligterVorschlagenAdresse" & vbCrLf & _
                            "Fehlertext: " & ex.Message & vbCrLf, _
                            "AktenbeteiligtenBaum", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Searches below node for participants with the given address number and checks them. The type
    ''' filter maps four eBeteiligtenArten values to RABeteiligtenArt; AlleBeteiligten matches every
    ''' participant type, and any other value leaves lBeteiligtenart at its default.
    ''' </summary>
    Private Function BeteiligterVorschlagenAdresseRekursiv(ByVal node As TreeNode, ByVal lAdressNummer As Long, Optional ByVal ebeteiligtenart As eBeteiligtenArten = eBeteiligtenArten.AlleBeteiligten, Optional ByVal AnsprechpartnerNummern() As Long = Nothing) As Boolean
        Dim bFound As Boolean = False
        Dim lBeteiligtenart As RABeteiligtenArt = Nothing 'Initialisierung durch enumerator

        If ebeteiligtenart = eBeteiligtenArten.RAMandant Then lBeteiligtenart = RABeteiligtenArt.Mandant
        If ebeteiligtenart = eBeteiligtenArten.RAGegner Then lBeteiligtenart = RABeteiligtenArt.Gegner
        If ebeteiligtenart = eBeteiligtenArten.RAInstanz Then lBeteiligtenart = RABeteiligtenArt.Instanz
        If ebeteiligtenart = eBeteiligtenArten.Korrespondenzadressen Then lBeteiligtenart = RABeteiligtenArt.Korrespondenz

        ' Only the children of node are tested, not node itself; the callers pass root nodes.
        If node.Nodes.Count > 0 Then
            For Each deleNode As TreeNode In node.Nodes
                If Not deleNode.Tag Is Nothing AndAlso CType(deleNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso (CType(deleNode.Tag, ABTreeItem).ToAktenbeteiligter.lBeteiligtenArt = lBeteiligtenart Or ebeteiligtenart = eBeteiligtenArten.AlleBeteiligten) Then
                    If CType(deleNode.Tag, ABTreeItem).ToAktenbeteiligter.lAdressnummer = lAdressNummer Then
                        If Not AnsprechpartnerNummern Is Nothing AndAlso AnsprechpartnerNummern.Length > 0 Then
                            ' The number array controls the guard. {-2} sets it again, so the
                            ' participant's check propagates. {-1} keeps it cleared, so nothing
                            ' propagates. Other numbers first check those contact persons and then
                            ' the participant, both without propagation. Nothing leaves the guard
                            ' as it was.
                            m_bCheckIt = False
                            If AnsprechpartnerNummern.Length = 1 And AnsprechpartnerNummern(0) = -2 Then
                                m_bCheckIt = True
                            ElseIf AnsprechpartnerNummern.Length = 1 And AnsprechpartnerNummern(0) = -1 Then
                                'kein Ansprechpartner
                            Else
                                AnsprechpartnerAuswählen(deleNode, AnsprechpartnerNummern)
                            End If
                        End If

                        deleNode.Checked = True
                        m_bCheckIt = True
                        ' The selection events are raised and the node is scrolled into view after
                        ' each match, so with several matches the last one stays visible.
                        RaiseEvent BeteiligterAusgewaehlt(CType(deleNode.Tag, ABTreeItem).ToAktenbeteiligter)
                        RaiseEvent ABItemAusgewaehlt(CType(deleNode.Tag, ABTreeItem))
                        deleNode.EnsureVisible()
                        bFound = True
                    End If
                ElseIf Not deleNode.Tag Is Nothing AndAlso CType(deleNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso CType(deleNode.Tag, ABTreeItem).ToAktenbeteiligter.lAdressnummer = lAdressNummer Then
                    bFound = True
                End If
                ' The recursion continues below every child, matched or not, so representatives
                ' and sub-participants with the same number are handled too.
                If BeteiligterVorschlagenAdresseRekursiv(deleNode, lAdressNummer, ebeteiligtenart, AnsprechpartnerNummern) = True Then
                    bFound = True
                End If
            Next
        End If

        Return bFound
    End Function

    ''' <summary>
    ''' Setzt die Aktenbeteiligte mit den Ansprechpartner-Nummern im Baum auf angewählt!
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="AnsprechpartnerNummern">Ansprechpartner-Nummern die ausgwählt werden sollen, wenn es ein Unterknoten ist.</param>
    ''' <remarks></remarks>
    Private Sub AnsprechpartnerAuswählen(ByVal node As TreeNode, ByVal AnsprechpartnerNummern() As Long)
        ' Checks the direct contact-person children of node whose number is in the list. The
        ' caller has cleared m_bCheckIt, so with AutoCheckParent on these checks do not propagate.
        If Not AnsprechpartnerNummern Is Nothing AndAlso AnsprechpartnerNummern.Length <> 0 Then
            If node.Nodes.Count > 0 Then
                For Each deleNode As TreeNode In node.Nodes
                    If Not deleNode.Tag Is Nothing AndAlso CType(deleNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                        For Each nr As Long In AnsprechpartnerNummern
                            If CType(deleNode.Tag, ABTreeItem).ToAnsprechpartner.lAnsprechpartnerNr = nr Then
                                deleNode.Checked = True
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a root-level node for an address that has no participant node. Any earlier "Sonstiger:"
    ''' node is removed and the name is read through a local AdressenClass. A new
    ''' clsAktenbeteiligter holding only the address number is wrapped in an item, checked, selected
    ''' and reported through the selection events. Example: number 1234 from a temporary address
    ''' gives "Sonstiger: &lt;name&gt; (1234z)"; a number of 0 or below gives "Sonstiger: Adresse
    ''' unbekannt (0)".
    ''' </summary>
    Private Sub SonstigeAdresseHinzufuegen(ByVal lAdressnr As Long)

        Dim NewNode As TreeNode = Nothing
        Dim sBeteiligtentext As String
        Dim clsAdr As Adresse
        Dim SonstigeBeteiligter As String
        Dim NewItem As New ABTreeItem
        Dim NewAktenbeteiligter As New clsAktenbeteiligter

        Dim AdrZusatz As String = ""
        Dim m_Adressroutine As New Adressen.AdressenClass

        Try

            For Each NewNode In ABTree.Nodes
                Try
                    If InStr(1, NewNode.Text, "Sonstiger:", CompareMethod.Binary) > 0 Then
                        ABTree.Nodes.Remove(NewNode)
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
            ' Reset first, so that the flag describes only the node created by this call.
            m_bSonstiger_als_temporäre_adresse = False
            If lAdressnr > 0 Then
                Try
                    clsAdr = New Adresse
                    If m_bTemporaereAdresse Then
                        AdrZusatz = "z"
                        m_bSonstiger_als_temporäre_adresse = True
                    End If
                    ' If the lookup leaves Nr empty or throws, the label becomes "Adresse
                    ' unbekannt".
                    m_Adressroutine.GetAdresse(lAdressnr & AdrZusatz, clsAdr, "", "", False, True)
                    If clsAdr.Nr <> "" Then
                        sBeteiligtentext = clsAdr.Nach_Vorname
                    Else
                        sBeteiligtentext = "Adresse unbekannt"
                    End If
                Catch ex As Exception
                    sBeteiligtentext = "Adresse unbekannt"
                End Try
            Else
                sBeteiligtentext = "Adresse unbekannt"
            End If

            SonstigeBeteiligter = ""
            NewItem._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter
            NewItem.Data = NewAktenbeteiligter
            ' CInt throws for numbers outside the Integer range; the outer handler then reports
            ' the error and no node is added.
            NewAktenbeteiligter.lAdressnummer = CInt(lAdressnr)
            sBeteiligtentext = M_CSZUSATZ_sonstiger & sBeteiligtentext & " (" & lAdressnr & AdrZusatz & ")"
            Try
                ' The node is added with an empty key, so Nodes.Find with participant keys does
                ' not reach it; it is recognised by its text.
                NewNode = ABTree.Nodes.Add(SonstigeBeteiligter, sBeteiligtentext)
            Catch ex As Exception
            End Try
            NewNode.ImageIndex = 6
            NewNode.SelectedImageIndex = 6
            NewItem._node = NewNode
            Try
                NewNode.Tag = NewItem
                ' Checking the node raises AfterCheck with the guard set, so Check events fire for
                ' it as for a user check.
                NewNode.Checked = True
                NewNode.EnsureVisible()
                NewItem._abtree = Me
                m_ABTreeItems.Add(NewItem)
            Catch ex As Exception
            End Try

            Try ' Achtung! Wenn der Baum bereits voll ist, klappt dies nicht, obwohl der Knoten angew.ist
                'Sonst fehlt statt dessen der grüne Hintergrund
                ABTree.SelectedNode = NewNode
            Catch ex As Exception
            End Try

            ' Raised whether or not the node could be selected.
            RaiseEvent BeteiligterAusgewaehlt(NewAktenbeteiligter)
            RaiseEvent ABItemAusgewaehlt(NewItem)

        Catch ex As Exception
            MessageBox.Show("Fehler ! " & vbCrLf & _
                            "Modul: AktenbeteiligtenBaum" & vbCrLf & _
                            "Funktion: SonstigeAdresseHinzufuegen" & vbCrLf & _
                            "Fehlertext: " & ex.Message & vbCrLf, _
                            "AktenbeteiligtenBaum", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Setzt den Adressbeteiligten auf angewählt (Checken kann nur intern durchgeführt werden, da uneinheitliche Selektion
    ''' in einem Baum nicht zulässig ist!)
    ''' </summary>
    ''' <param name="Beteiligter">Der zu selektierende Adressbeteiligte</param>
    ''' <param name="Check"></param>
    ''' <remarks></remarks>
    Public Sub CheckABTreeItem(ByVal Beteiligter As clsAktenbeteiligter, ByVal Check As Boolean)
        ' Sets the check of each node holding this participant object, compared by reference,
        ' under the guard; with AutoCheckParent on, nothing propagates and no Check events fire.
        ' Root-level nodes themselves are not compared, only their descendants.
        If Not ABTree.Nodes Is Nothing AndAlso ABTree.Nodes.Count > 0 Then
            For Each knoten As TreeNode In ABTree.Nodes
                CheckABTreeItem(Beteiligter, knoten, Check)
            Next knoten
        End If
    End Sub

    ''' <summary>
    ''' Setzt den Ansprechpartnern auf angewählt (Checken kann nur intern durchgeführt werden, da uneinheitliche Selektion
    ''' in einem Baum nicht zulässig ist!)
    ''' </summary>
    ''' <param name="Ansprechpartner">Der zu selektierende Ansprechpartner</param>
    ''' <param name="Check"></param>
    ''' <remarks></remarks>
    Public Sub CheckABTreeItem(ByVal Ansprechpartner As clsAnsprechpartner, ByVal Check As Boolean)
        ' Same as the participant overload, for a contact-person object.
        If Not ABTree.Nodes Is Nothing AndAlso ABTree.Nodes.Count > 0 Then
            For Each knoten As TreeNode In ABTree.Nodes
                CheckABTreeItem(Ansprechpartner, knoten, Check)
            Next knoten
        End If
    End Sub

    ''' <summary>
    ''' Recursive walk that compares each child's participant by reference and continues below every
    ''' child.
    ''' </summary>
    Private Sub CheckABTreeItem(ByVal Beteiligter As clsAktenbeteiligter, ByRef node As TreeNode, ByVal Check As Boolean)
        If Not node.Nodes Is Nothing AndAlso node.Nodes.Count > 0 Then
            For Each deleNode As TreeNode In node.Nodes
                If Not deleNode.Tag Is Nothing AndAlso CType(deleNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter AndAlso CType(deleNode.Tag, ABTreeItem).ToAktenbeteiligter Is Beteiligter Then
                    m_bCheckIt = False
                    deleNode.Checked = Check
                    m_bCheckIt = True
                End If
                CheckABTreeItem(Beteiligter, deleNode, Check)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recursive walk that compares each child's contact person by reference and continues below
    ''' every child.
    ''' </summary>
    Private Sub CheckABTreeItem(ByVal Ansprechpartner As clsAnsprechpartner, ByRef node As TreeNode, ByVal Check As Boolean)
        If Not node.Nodes Is Nothing AndAlso node.Nodes.Count > 0 Then
            For Each deleNode As TreeNode In node.Nodes
                If Not deleNode.Tag Is Nothing AndAlso CType(deleNode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner AndAlso CType(deleNode.Tag, ABTreeItem).ToAnsprechpartner Is Ansprechpartner Then
                    m_bCheckIt = False
                    deleNode.Checked = Check
                    m_bCheckIt = True
                End If
                CheckABTreeItem(Ansprechpartner, deleNode, Check)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Used by the ABTreeItem.Checked setter, so that checks set through items do not propagate
    ''' while AutoCheckParent is on.
    ''' </summary>
    Friend Sub CheckABTreeItem(ByVal item As ABTreeItem, ByVal check As Boolean)
        m_bCheckIt = False
        item._node.Checked = check
        m_bCheckIt = True
    End Sub

    ''' <summary>
    ''' Hit-testing limits the reaction to clicks on the label or icon; clicks on the check box or
    ''' the expand glyph are left to the tree. After selecting, ClickABItem reports the item and
    ''' ClickBeteiligter the participant: for a contact person its parent participant, for a
    ''' root-level node Nothing.
    ''' </summary>
    Private Sub ABTree_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ABTree.MouseClick

        If e.Button = MouseButtons.Left Then
            ' Get node at current mouse location

            Dim hti As TreeViewHitTestInfo = ABTree.HitTest(e.Location)

            Dim Knoten As TreeNode = hti.Node

            If Not Knoten Is Nothing Then
                ' Wenn Click auf dem Text des Knoten oder dem Bild
                If hti.Location = TreeViewHitTestLocations.Label OrElse hti.Location = TreeViewHitTestLocations.Image Then
                    ' Select the node. (es wird die Eventabarbeitung aufgerufen)
                    ABTree.SelectedNode = Knoten
                    If Knoten.Tag IsNot Nothing Then
                        RaiseEvent ClickABItem(CType(Knoten.Tag, ABTreeItem))
                    End If
                    If Not Knoten.Parent Is Nothing AndAlso Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                        ' GetBeteiligter also writes the checked contact persons into the
                        ' participant object before it is passed on.
                        RaiseEvent ClickBeteiligter(GetBeteiligter(Knoten))
                    ElseIf Not Knoten.Parent Is Nothing AndAlso Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                        RaiseEvent ClickBeteiligter(CType(Knoten.Tag, ABTreeItem).Parent.ToAktenbeteiligter)
                    Else
                        RaiseEvent ClickBeteiligter(Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click on the label or icon selects the node and raises DoubleClickABItem and then
    ''' DoubleClickBeteiligter. The edit-mode and view-mode branches raise the same events in the
    ''' same order.
    ''' </summary>
    Private Sub ABTree_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ABTree.MouseDoubleClick
        Dim Knoten As TreeNode

        If Not m_bEditModus Then
            If e.Button = MouseButtons.Left Then
                ' Get node at current mouse location
                Dim hti As TreeViewHitTestInfo = ABTree.HitTest(e.Location)

                Knoten = hti.Node

                If Not Knoten Is Nothing AndAlso (hti.Location = TreeViewHitTestLocations.Label OrElse hti.Location = TreeViewHitTestLocations.Image) Then
                    ' Select the node. (es wird die Eventabarbeitung aufgerufen)
                    ABTree.SelectedNode = Knoten
                    If Knoten.Tag IsNot Nothing Then
                        RaiseEvent DoubleClickABItem(CType(Knoten.Tag, ABTreeItem))
                    End If

                    If Not Knoten.Parent Is Nothing AndAlso Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                        RaiseEvent DoubleClickBeteiligter(GetBeteiligter(Knoten))
                    ElseIf Not Knoten.Tag Is Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                        RaiseEvent DoubleClickBeteiligter(CType(Knoten.Tag, ABTreeItem).Parent.ToAktenbeteiligter)
                    Else
                        RaiseEvent DoubleClickBeteiligter(Nothing)
                    End If

                End If
            End If
        Else
            If e.Button = MouseButtons.Left Then
                ' Get node at current mouse location
                Dim hti As TreeViewHitTestInfo = ABTree.HitTest(e.Location)

                Knoten = hti.Node

                If Not Knoten Is Nothing Then


                    ' Wenn Click auf dem Text des Knoten oder dem Bild
                    If hti.Location = TreeViewHitTestLocations.Label OrElse hti.Location = TreeViewHitTestLocations.Image Then
                        ' Select the node. (es wird die Eventabarbeitung aufgerufen)
                        ABTree.SelectedNode = Knoten
                        If Knoten.Tag IsNot Nothing Then
                            RaiseEvent DoubleClickABItem(CType(Knoten.Tag, ABTreeItem))
                        End If

                        'Editmodus

                        If Not Knoten.Parent Is Nothing AndAlso Knoten.Tag IsNot Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                            RaiseEvent DoubleClickBeteiligter(GetBeteiligter(Knoten))
                        ElseIf Not Knoten.Tag Is Nothing AndAlso CType(Knoten.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner Then
                            RaiseEvent DoubleClickBeteiligter(CType(Knoten.Tag, ABTreeItem).Parent.ToAktenbeteiligter)
                        Else
                            RaiseEvent DoubleClickBeteiligter(Nothing)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trace writer, created in BeteiligteAnzeigen if missing and replaced in the Load handler.
    ''' Output is written only while RADebugFlag is set.
    ''' </summary>
    Private m_Debug As galvolin.common.xptrace.XPTrace

    ''' <summary>
    ''' Returns the participant of a participant node after recording its checked contact persons.
    ''' Their numbers go into sAusgewaehlteAnsprechpartner as "n;" entries and lAnsprechpartnerNr
    ''' becomes 255; without a checked contact person, both are reset to 0 and "". Example: contacts
    ''' 2 and 5 checked give "2;5;" and 255. The object from the file is changed in place. node.Tag
    ''' must not be Nothing, and a contact-person node gives Nothing.
    ''' </summary>
    Private Function GetBeteiligter(ByVal node As TreeNode) As clsAktenbeteiligter
        If CType(node.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
            Dim Beteiligter As clsAktenbeteiligter = CType(node.Tag, ABTreeItem).ToAktenbeteiligter
            Dim i As Integer = 0
            Dim AnsprechpartnerNr As String = ""
            If CType(node.Tag, ABTreeItem).ChildItemCount > 0 Then
                For Each cItem As ABTreeItem In CType(node.Tag, ABTreeItem).ChildItems
                    If (Not cItem Is Nothing) AndAlso (cItem.ItemType = ABTreeItem.eABTreeItemType.Ansprechpartner And cItem.Checked) Then
                        AnsprechpartnerNr &= cItem.ToAnsprechpartner.lAnsprechpartnerNr & ";"
                        Beteiligter.lAnsprechpartnerNr = cItem.ToAnsprechpartner.lAnsprechpartnerNr
                        i += 1 'zu schauen ob es mehr als 1 ist 
                    End If
                Next
            End If
            Beteiligter.sAusgewaehlteAnsprechpartner = ""
            If i > 0 Then
                Beteiligter.sAusgewaehlteAnsprechpartner = AnsprechpartnerNr
                Beteiligter.lAnsprechpartnerNr = 255
            ElseIf i = 0 Then
                Beteiligter.lAnsprechpartnerNr = 0
                Beteiligter.sAusgewaehlteAnsprechpartner = ""
            End If
            Return Beteiligter
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the whole tree for Akte, limited to the groups whose bits are set in
    ''' beteiligtenart. It clears the tree and item list, labels the headers by file type,
    ''' optionally bulk-loads addresses, and creates a node and item for each active participant
    ''' under its group or parent participant. It then adds labels, representatives and contact
    ''' persons, attaches the headers with child counts, selects the first client and raises
    ''' BeteiligteLoaded. Errors while building are traced and rethrown to the caller.
    ''' </summary>
    Public Sub BeteiligteAnzeigen(ByVal Akte As clsAkte, Optional ByVal beteiligtenart As eBeteiligtenArten = eBeteiligtenArten.AlleBeteiligten)

        If m_Debug Is Nothing Then m_Debug = New galvolin.common.xptrace.XPTrace("bu.stm", XPtraceAssemblyDebug.XPFormTracing)
        If m_Debug.RADebugFlag() Then m_Debug.Monitor("BeteiligteAnzeigen", "FunktionIn")

        Dim KnotenMand As New TreeNode
        Dim KnotenGegner As New TreeNode
        Dim KnotenInstanz As New TreeNode
        Dim KnotenKorresp As New TreeNode
        Dim thenode As TreeNode, tempnode As TreeNode
        Dim tag_as_abtreeitem As ABTreeItem
        Dim sBeteiligtenart As String
        Dim sBeteiligtennummer As String

        m_CurrentAkte = Akte
        ' Hidden while rebuilding; shown again on the early return and after the headers are
        ' attached.
        ABTree.Visible = False
        ABTree.Nodes.Clear()

        If m_ABTreeItems Is Nothing Then
            m_ABTreeItems = New List(Of ABTreeItem)
        End If
        m_ABTreeItems.Clear()

        If m_Debug.RADebugFlag Then
            If m_CurrentAkte Is Nothing Then
                m_Debug.Monitor("BeteiligteAnzeigen", "Akte ist null")
            ElseIf m_CurrentAkte.colAktenbeteiligte Is Nothing Then
                m_Debug.Monitor("BeteiligteAnzeigen", "Aktenbeteiligte ist null")
            End If
        End If
        ' Without a file or a participant collection the tree stays empty, but m_CurrentAkte is
        ' still replaced.
        If m_CurrentAkte Is Nothing OrElse m_CurrentAkte.colAktenbeteiligte Is Nothing Then
            ABTree.Visible = True
            Exit Sub
        End If

        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Aktennummer: " & m_CurrentAkte.sAktennummer)


        If Not m_CurrentAkte Is Nothing Then
            If m_CurrentAkte.lAktenTyp = clsAkte.EnumAktentyp.Rechtsanwaltsakte Then
                ' Bit test against the flags value. Example: AlleBeteiligten (63) includes 1, 8,
                ' 16 and 32, so all four headers get labels; RAMandant Or RAInstanz (17) labels
                ' only the client and authority headers.
                If (beteiligtenart And eBeteiligtenArten.RAMandant) <> 0 Then KnotenMand = New TreeNode("Mandanten/Auftraggeber")
                If (beteiligtenart And eBeteiligtenArten.RAGegner) <> 0 Then KnotenGegner = New TreeNode("Gegner")
                If (beteiligtenart And eBeteiligtenArten.RAInstanz) <> 0 Then KnotenInstanz = New TreeNode("Behörden/Gerichte")
                If (beteiligtenart And eBeteiligtenArten.Korrespondenzadressen) <> 0 Then KnotenKorresp = New TreeNode("Weitere Beteiligte")
                If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Akte ist Rechtsanwaltsakte")
            ElseIf m_CurrentAkte.lAktenTyp = clsAkte.EnumAktentyp.Insolvensakte Then
                If (beteiligtenart And eBeteiligtenArten.RAMandant) <> 0 Then KnotenMand = New TreeNode("Schuldner")
                If (beteiligtenart And eBeteiligtenArten.RAGegner) <> 0 Then KnotenGegner = New TreeNode("Gläubiger")
                If (beteiligtenart And eBeteiligtenArten.RAInstanz) <> 0 Then KnotenInstanz = New TreeNode("Behörden/Gerichte")
                If (beteiligtenart And eBeteiligtenArten.Korrespondenzadressen) <> 0 Then KnotenKorresp = New TreeNode("Weitere Beteiligte")

                If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Akte ist Insolvensakte")
            ElseIf m_CurrentAkte.lAktenTyp = clsAkte.EnumAktentyp.Notarakte Then
                ' Notary files have no opponent group; with KnotenGegner set to Nothing, opponent
                ' entries are skipped below.
                KnotenGegner = Nothing
                If (beteiligtenart And eBeteiligtenArten.RAMandant) <> 0 Then KnotenMand = New TreeNode("Beteiligte")
                If (beteiligtenart And eBeteiligtenArten.RAInstanz) <> 0 Then KnotenInstanz = New TreeNode("Grundbuch/HR")
                If (beteiligtenart And eBeteiligtenArten.Korrespondenzadressen) <> 0 Then KnotenKorresp = New TreeNode("Weitere Beteiligte")

                If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Akte ist Notarakte")
            End If
        End If

        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Icons", "In")
        Try
            If Not KnotenMand Is Nothing Then
                KnotenMand.ImageIndex = 10 : KnotenMand.SelectedImageIndex = 10
            End If
            If Not KnotenGegner Is Nothing Then
                KnotenGegner.ImageIndex = 10 : KnotenGegner.SelectedImageIndex = 10
            End If
            If Not KnotenInstanz Is Nothing Then
                KnotenInstanz.ImageIndex = 10 : KnotenInstanz.SelectedImageIndex = 10
            End If
            If Not KnotenKorresp Is Nothing Then
                KnotenKorresp.ImageIndex = 10 : KnotenKorresp.SelectedImageIndex = 10
            End If
        Catch ex As Exception
            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Icons", "Fehler", ex.Message)
            Throw ex
        End Try

        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Icons", "Out")


        ' When the runtime reports the conversion state Welche710Version and RADat(283) contains
        ' "V6.10", the distinct address numbers of all participants are loaded in one pass.
        ' UpdateNodeInfo and AddGVToBeteiligterNode test the same condition and then read from
        ' m_Adressen. Deactivated participants are included in this list.
        If (galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Welche710Version) And _
            galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V6.10")) AndAlso Akte.colAktenbeteiligte.Count > 0 Then
            Dim adresses As New List(Of Integer)()
            For Each item As clsAktenbeteiligter In Akte.colAktenbeteiligte
                If Not adresses.Contains(item.lAdressnummer) Then
                    adresses.Add(item.lAdressnummer)
                End If
            Next
            SetAdressen(adresses.ToArray, True)
        End If


        If Akte.colAktenbeteiligte.Count > 0 Then
            For Each item As clsAktenbeteiligter In Akte.colAktenbeteiligte
                ' Deactivated participants get no node.
                If Not item.bDeaktiviert Then
                    If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Beteiligter hinzufügen", "In", "Adressnummer: " & item.lAdressnummer.ToString & ", Beteiligtenart: " & item.lBeteiligtenArt.ToString & ", Rangfolge: " & item.lRangfolge)

                    thenode = Nothing
                    tempnode = Nothing
                    sBeteiligtenart = ""
                    sBeteiligtennummer = ""
                    If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Beteiligten bearbeiten", "In")
                    Try
                        Select Case item.lBeteiligtenArt

                            Case RABeteiligtenArt.Mandant ' Die Mandanten
                                If (KnotenMand IsNot Nothing) Then
                                    sBeteiligtenart = M_CSKEY_MANDANT
                                    ' The four-digit rank is the tail of "0000" & rank. Example:
                                    ' rank 3 gives "00003", read from index 1 as "0003"; a
                                    ' five-digit rank keeps only its last four digits.
                                    sBeteiligtennummer = sBeteiligtenart & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    ' Unterbeteiligte?
                                    If item.lUnterbeteiligte > 0 Then ' Ja, hänge den Schlüssel der Unterbeteiligten ans Ende
                                        ' A sub-client gets the parent's key plus "ram" and its
                                        ' own number, for example "ram0003ram0001", and its parent
                                        ' is looked up as "ram0003". The parent must come earlier
                                        ' in colAktenbeteiligte; otherwise Nodes returns Nothing
                                        ' and the entry gets no node.
                                        sBeteiligtenart = sBeteiligtennummer
                                        sBeteiligtennummer = sBeteiligtenart & M_CSKEY_MANDANT & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                    End If
                                    If sBeteiligtenart = M_CSKEY_MANDANT Then
                                        thenode = KnotenMand
                                    Else
                                        thenode = KnotenMand.Nodes(sBeteiligtenart)
                                    End If
                                    If Not thenode Is Nothing Then
                                        ' The new node goes directly under the client header even
                                        ' for a sub-client. thenode only decides whether the node
                                        ' is created and supplies the Parent item link below.
                                        tempnode = KnotenMand.Nodes.Add(sBeteiligtennummer, "")
                                    End If
                                End If


                            Case RABeteiligtenArt.RechtschutzversicherungMandant ' Die Bevollmächter der Mandanten
                                If (beteiligtenart And eBeteiligtenArten.RARechtsschutz) <> 0 Then 'Rechtsschutzversicherung
                                    ' An insurer belongs to the client whose rank is
                                    ' lUnterbeteiligte and is numbered by its own rank:
                                    ' lUnterbeteiligte 1 and rank 2 give "ram0001rsv0002" under
                                    ' the node "ram0001". It requires the RARechtsschutz bit.
                                    sBeteiligtenart = M_CSKEY_MANDANT & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                    sBeteiligtennummer = sBeteiligtenart & M_CSKEY_RECHTSSCHUTZ & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    thenode = KnotenMand.Nodes(sBeteiligtenart)
                                    If Not thenode Is Nothing Then
                                        tempnode = thenode.Nodes.Add(sBeteiligtennummer, "")
                                    End If
                                End If

                            Case RABeteiligtenArt.RARechtsschutzversicherungMandant
                                ' Same placement with the "rka" prefix, without a flag check.
                                sBeteiligtenart = M_CSKEY_MANDANT & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                sBeteiligtennummer = sBeteiligtenart & M_CSKEY_Korranwalt & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                thenode = KnotenMand.Nodes(sBeteiligtenart)
                                If Not thenode Is Nothing Then
                                    tempnode = thenode.Nodes.Add(sBeteiligtennummer, "")
                                End If

                            Case RABeteiligtenArt.SonstigerMandant
                                ' PadLeft gives the same four digits for short numbers but keeps
                                ' longer numbers whole, unlike the Substring pattern.
                                sBeteiligtenart = M_CSKEY_MANDANT & item.lUnterbeteiligte.ToString().PadLeft(4, "0"c)
                                sBeteiligtennummer = sBeteiligtenart & M_CSKEY_SonstUnter & item.lRangfolge.ToString().PadLeft(4, "0"c)
                                thenode = KnotenMand.Nodes(sBeteiligtenart)
                                If Not thenode Is Nothing Then
                                    tempnode = thenode.Nodes.Add(sBeteiligtennummer, String.Empty)
                                End If

                            Case RABeteiligtenArt.Gegner ' Die Gegner
                                If (KnotenGegner IsNot Nothing) Then
                                    sBeteiligtenart = M_CSKEY_GEGNER
                                    sBeteiligtennummer = sBeteiligtenart & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    ' Unterbeteiligte?
                                    If item.lUnterbeteiligte > 0 Then ' Ja, dann leg sie als Unterbeteiligten dem Gegner unter
                                        ' Unlike a sub-client, a sub-opponent is added under its
                                        ' parent opponent node.
                                        sBeteiligtenart = sBeteiligtennummer
                                        sBeteiligtennummer = sBeteiligtenart & M_CSKEY_GEGNER & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                    End If
                                    If sBeteiligtenart = M_CSKEY_GEGNER Then
                                        thenode = KnotenGegner
                                    Else
                                        thenode = KnotenGegner.Nodes(sBeteiligtenart)
                                    End If
                                    If Not thenode Is Nothing Then
                                        tempnode = thenode.Nodes.Add(sBeteiligtennummer, "")
                                    End If
                                End If

                            Case RABeteiligtenArt.GegnerAuftraggeber ' Die Bevollmächter der Gegner
                                If (Not KnotenGegner Is Nothing) And (beteiligtenart And eBeteiligtenArten.RAGegnerBevollmächtigter) <> 0 Then 'Gegner-Bevollmächtigter
                                    ' An opponent's representative goes under the opponent with
                                    ' rank lUnterbeteiligte and is keyed with "gbv". It requires
                                    ' the RAGegnerBevollmächtigter bit and an opponent group.
                                    sBeteiligtenart = M_CSKEY_GEGNER & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                    sBeteiligtennummer = sBeteiligtenart & M_CSKEY_GEGNERANWALT & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    thenode = KnotenGegner.Nodes(sBeteiligtenart)
                                    If Not thenode Is Nothing Then
                                        tempnode = thenode.Nodes.Add(sBeteiligtennummer, "")
                                    End If
                                End If

                            Case RABeteiligtenArt.SonstigerGegner ' Die sonstigen Beteiligter von Gegner 
                                If (Not KnotenGegner Is Nothing) Then
                                    sBeteiligtenart = M_CSKEY_GEGNER & ("0000" & item.lUnterbeteiligte.ToString).Substring(item.lUnterbeteiligte.ToString.Length)
                                    sBeteiligtennummer = sBeteiligtenart & M_CSKEY_SonstUnter & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    thenode = KnotenGegner.Nodes(sBeteiligtenart)
                                    If Not thenode Is Nothing Then
                                        tempnode = thenode.Nodes.Add(sBeteiligtennummer, "")
                                    End If
                                End If

                            Case RABeteiligtenArt.Instanz ' Die Instanzen
                                If (Not KnotenInstanz Is Nothing) Then
                                    sBeteiligtenart = M_CSKEY_INSTANZ
                                    sBeteiligtennummer = sBeteiligtenart & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    ' Instance nodes are added with the bare prefix "rai" as
                                    ' TreeNode key, while the item keeps the ranked number in
                                    ' _key.
                                    tempnode = KnotenInstanz.Nodes.Add(sBeteiligtenart, "")
                                End If

                            Case RABeteiligtenArt.Korrespondenz ' Die Adressen für den Korrespondenzdruck
                                If (Not KnotenKorresp Is Nothing) Then
                                    sBeteiligtenart = M_CSKEY_KORRESPONDENZ
                                    sBeteiligtennummer = sBeteiligtenart & ("0000" & item.lRangfolge.ToString).Substring(item.lRangfolge.ToString.Length)
                                    tempnode = KnotenKorresp.Nodes.Add(sBeteiligtennummer, "")
                                End If

                            Case RABeteiligtenArt.SonstigerNichtKorrespondenzmäßiger
                                sBeteiligtenart = M_CSKEY_KORRESPONDENZ & item.lUnterbeteiligte.ToString().PadLeft(4, "0"c)
                                sBeteiligtennummer = sBeteiligtenart & M_CSKEY_SonstUnter & item.lRangfolge.ToString().PadLeft(4, "0"c)
                                ' Placed under the correspondence entry whose rank is
                                ' lUnterbeteiligte.
                                thenode = KnotenKorresp.Nodes(sBeteiligtenart)
                                If Not thenode Is Nothing Then
                                    tempnode = thenode.Nodes.Add(sBeteiligtennummer, String.Empty)
                                End If

                            ' These types get no node.
                            Case RABeteiligtenArt.Schiedsrichter
                            Case RABeteiligtenArt.ReportAdresse 'Adresse für Report
                            Case RABeteiligtenArt.fremdenameAdresse 'Adresse für Fremden Namen

                        End Select
                    Catch ex As Exception
                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Beteiligten bearbeiten", "Fehler", ex.Message)
                        Throw ex
                    End Try

                    If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Beteiligten bearbeiten", "Out")
                    If Not tempnode Is Nothing Then
                        ' The item links data, node and key. The Parent link and the parent's
                        ' child array are set only when thenode carries an item, so entries
                        ' directly under a header have no Parent item.
                        Dim ABItem As New ABTreeItem
                        ABItem.Data = item
                        ABItem._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter
                        ABItem._node = tempnode
                        ABItem._key = sBeteiligtennummer
                        tempnode.Tag = ABItem
                        If Not thenode Is Nothing AndAlso Not thenode.Tag Is Nothing Then
                            tag_as_abtreeitem = CType(thenode.Tag, ABTreeItem)
                            ABItem.Parent = tag_as_abtreeitem
                            If Not tag_as_abtreeitem Is Nothing Then
                                If Not tag_as_abtreeitem._childs Is Nothing Then
                                    ' ReDim Preserve to the old length adds one slot: an array
                                    ' with indexes 0–1 grows to 0–2, and the new item goes into
                                    ' the last slot.
                                    ReDim Preserve tag_as_abtreeitem._childs(tag_as_abtreeitem._childs.Length)
                                Else
                                    ReDim Preserve tag_as_abtreeitem._childs(0)

                                End If

                                tag_as_abtreeitem._childs(tag_as_abtreeitem._childs.Length - 1) = ABItem
                            End If
                        End If
                        ABItem._abtree = Me
                        m_ABTreeItems.Add(ABItem)

                        Try
                            ' Label and address must be set before representatives and contact
                            ' persons are added, because both read the Adresse stored on the item.
                            UpdateNodeInfo(tempnode)
                        Catch ex2 As Exception
                            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "UpdateNodeInfo", "Fehler", ex2.Message)
                            Throw ex2
                        End Try

                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Vertreter hinzufügen", "In")
                        Try
                            Dim LastGVNode As TreeNode = Nothing
                            ' When representatives were added, the participant's
                            ' lAnsprechpartnerNr is set to zero, so its own contact persons then
                            ' come only from AnsprechpartnerListe. With
                            ' VertreterAnsprechpartnerAnzeigen on, the last representative of the
                            ' cached chain gets 255 and thus the full contact list of its address.
                            If AddGVToBeteiligterNode(tempnode, LastGVNode) Then
                                If DirectCast(tempnode.Tag, ABTreeItem).ItemType = ABTreeItem.eABTreeItemType.Aktenbeteiligter Then
                                    DirectCast(tempnode.Tag, ABTreeItem).ToAktenbeteiligter.lAnsprechpartnerNr = 0
                                End If
                                If Not LastGVNode Is Nothing AndAlso m_bVertreterAnsprechpartnerAnzeigen Then
                                    DirectCast(LastGVNode.Tag, ABTreeItem).ToAktenbeteiligter.lAnsprechpartnerNr = 255
                                    AddAnsprechpartnerToBeteiligterNode(LastGVNode)
                                End If
                            End If
                        Catch ex As Exception
                            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Vertreter anzeigen", "Fehler", ex.Message)
                            Throw ex
                        End Try

                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Vertreter hinzufügen", "Out")

                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Ansprechpartner hinzufügen", "In")
                        ' Contact persons are attached after the representatives, so they appear
                        ' below them.
                        AddAnsprechpartnerToBeteiligterNode(tempnode) 'Ansprechpartner dranhängen
                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Ansprechpartner hinzufügen", "Out")

                        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "UpdateNodeInfo", "Out")

                    End If
                End If
            Next
        End If

        Try

            ' Headers enter the tree only after they are filled. The count in brackets is the
            ' number of direct children, for example "Gegner (2)".
            If (KnotenMand IsNot Nothing) Then
                If ((KnotenMand.Nodes IsNot Nothing) AndAlso (KnotenMand.Nodes.Count > 0)) Then
                    KnotenMand.Text = KnotenMand.Text & " (" & KnotenMand.Nodes.Count.ToString & ")"
                End If
                ABTree.Nodes.Add(KnotenMand)
            End If
            If (KnotenGegner IsNot Nothing) Then
                If ((KnotenGegner.Nodes IsNot Nothing) AndAlso (KnotenGegner.Nodes.Count > 0)) Then
                    KnotenGegner.Text = KnotenGegner.Text & " (" & KnotenGegner.Nodes.Count.ToString & ")"
                End If
                ABTree.Nodes.Add(KnotenGegner)
            End If
            If (KnotenInstanz IsNot Nothing) Then
                If ((KnotenInstanz.Nodes IsNot Nothing) AndAlso (KnotenInstanz.Nodes.Count > 0)) Then
                    KnotenInstanz.Text = KnotenInstanz.Text & " (" & KnotenInstanz.Nodes.Count.ToString & ")"
                End If
                ABTree.Nodes.Add(KnotenInstanz)
            End If
            If (KnotenKorresp IsNot Nothing) Then
                If ((KnotenKorresp.Nodes IsNot Nothing) AndAlso (KnotenKorresp.Nodes.Count > 0)) Then
                    KnotenKorresp.Text = KnotenKorresp.Text & " (" & KnotenKorresp.Nodes.Count.ToString & ")"
                End If
                ABTree.Nodes.Add(KnotenKorresp)
            End If
            ABTree.Visible = True

        Catch ex As Exception
            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Anzahl der Beteiligte anzeigen", "Fehler", ex.Message)
            Throw ex
        End Try
        Try
            If Not KnotenMand Is Nothing Then
                ' Selecting the first client raises AfterSelect, so the host receives
                ' BeteiligterAusgewaehlt for it right after loading.
                If Not KnotenMand.Nodes Is Nothing And KnotenMand.Nodes.Count > 0 Then
                    ABTree.SelectedNode = KnotenMand.Nodes(0)
                Else
                    ABTree.SelectedNode = KnotenMand
                End If
            End If
        Catch ex As Exception
            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Mandant selektieren", "Fehler", ex.Message)
            Throw ex
        End Try
        ABTree.Refresh()
        If m_bAlleAusklappen = True Then
            ABTree.ExpandAll()
        End If

        ' Raised after the tree is visible and, if requested, expanded.
        RaiseEvent BeteiligteLoaded()
        If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "FunktionOut")
    End Sub

    ''' <summary>
    ''' Sets the label and icon of a participant node from its type, and appends the address text
    ''' and number when the address number is above 0; the Adresse read is stored on the item.
    ''' Called while building and from ABTreeItem.ReloadAdress.
    ''' </summary>
    Private Sub UpdateNodeInfo(ByRef Node As TreeNode)
        Dim clsAdr As Adresse
        Dim clsBeteiligter As clsAktenbeteiligter

        If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "FunktionIn")
        If (Node.Tag IsNot Nothing) AndAlso (Node.Tag.GetType Is GetType(ABTreeItem)) Then

            clsBeteiligter = CType(Node.Tag, ABTreeItem).ToAktenbeteiligter
            Dim sKennzeichen As String = Trim(Replace(clsBeteiligter.sKennzeichen, "xx", "")) ' bei xx wird als Kennzeichen nichts eingetragen
            Dim sSachgebietSchluessel As String
            Dim nIndex As Integer
            Dim sSachgebiet As String

            If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "NodeText schreiben", "In")
            'Selektionsname der Adresse holen
            Try
                Select Case clsBeteiligter.lBeteiligtenArt
                    ' The client label is "M" plus the rank, followed by the subject area found
                    ' for the Kennzeichen in the CB_Temp list. The matched entry is split with
                    ' RASplitABC at a tab, cut to 15 characters plus "...", and bracketed.
                    ' Examples: rank 2 with a matching entry gives "M2 (<area>): "; a Kennzeichen
                    ' without a match gives "M2 <Kennzeichen>: "; no Kennzeichen gives "M2: ".
                    Case RABeteiligtenArt.Mandant
                        sSachgebiet = ""
                        If Len(sKennzeichen) > 0 Then
                            If (m_CurrentAkte.bNotarAkte) Then
                                CB_Temp.Maske = Common.contracts.XPMasken.SACHGEBIETE_NotarAkte
                            Else
                                CB_Temp.Maske = Common.contracts.XPMasken.SACHGEBIETE_RA_MAND
                            End If
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                If Len(sSachgebiet) > 15 Then sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                If Len(sSachgebiet) > 0 Then sSachgebiet = " (" & sSachgebiet & ")"
                            End If
                            If Len(sSachgebiet) = 0 Then sSachgebiet = " " & sKennzeichen
                        End If
                        Node.Text = "M" & clsBeteiligter.lRangfolge & sSachgebiet & ": "
                        Node.ImageIndex = 0 : Node.SelectedImageIndex = 0

                    ' When RADat(697) contains "I", the label is the Kennzeichen followed by the
                    ' bracketed list text of its match; with no Kennzeichen the label stays unset.
                    ' Otherwise the fixed text "Rechtsschutz: " is used.
                    Case RABeteiligtenArt.RechtschutzversicherungMandant
                        Dim sharedSG As String = Nothing
                        If RARuntime.Instance.RADat(697).Contains("I") Then 'Inadat wird in Akte.Sachgebiet gespeichert
                            If sKennzeichen.Length > 0 Then
                                sharedSG = sKennzeichen
                                CB_Temp.Maske = Common.contracts.XPMasken.RECHTSSCHUTZVERSICHERUNG
                                nIndex = CB_Temp.FindString(0, sKennzeichen)
                                If nIndex > -1 Then
                                    sSachgebiet = String.Empty
                                    ' UseOnlyFirstCol is switched off while the entry text is read
                                    ' and restored afterwards, so CB_Temp keeps its setting.
                                    Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                    sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                    If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                    RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                    Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                    If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                                End If
                                Node.Text = sharedSG & ": "
                            End If
                        Else
                            Node.Text = "Rechtsschutz: "
                        End If
                        Node.ImageIndex = 2 : Node.SelectedImageIndex = 2

                    Case RABeteiligtenArt.RARechtsschutzversicherungMandant
                        Dim sharedSG As String = Nothing
                        If RARuntime.Instance.RADat(697).Contains("I") Then 'Inadat wird in Akte.Sachgebiet gespeichert
                            If sKennzeichen.Length > 0 Then
                                sharedSG = sKennzeichen
                                CB_Temp.Maske = Common.contracts.XPMasken.RECHTSSCHUTZVERSICHERUNG
                                nIndex = CB_Temp.FindString(0, sKennzeichen)
                                If nIndex > -1 Then
                                    sSachgebiet = String.Empty
                                    Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                    sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                    If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                    RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                    Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                    If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                                End If
                                Node.Text = sharedSG & ": "
                            End If
                        Else
                            Node.Text = "Korrespondenzanwalt: "
                        End If
                        Node.ImageIndex = 2 : Node.SelectedImageIndex = 2
                    ' No RADat check here: the Kennzeichen label is built in either case, and the
                    ' list text is cut to 15 characters only when RADat(697) lacks "I".
                    Case RABeteiligtenArt.SonstigerMandant
                        Dim sharedSG As String = Nothing


                        If sKennzeichen.Length > 0 Then
                            sharedSG = sKennzeichen
                            CB_Temp.Maske = Common.contracts.XPMasken.RECHTSSCHUTZVERSICHERUNG
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebiet = String.Empty
                                Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                If RARuntime.Instance.RADat(697).Contains("I") = False AndAlso sSachgebiet.Length > 15 Then
                                    sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                End If
                                If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                            End If
                            Node.Text = sharedSG & ": "
                        End If

                        Node.ImageIndex = 2 : Node.SelectedImageIndex = 2
                    ' The opponent label is "G" plus the rank, built like the client label from
                    ' the opponent subject list.
                    Case RABeteiligtenArt.Gegner
                        sSachgebiet = ""
                        If Len(sKennzeichen) > 0 Then
                            CB_Temp.Maske = Common.contracts.XPMasken.SACHGEBIETE_RA_GEG
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                If Len(sSachgebiet) > 15 Then sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                If Len(sSachgebiet) > 0 Then sSachgebiet = " (" & sSachgebiet & ")"
                            End If
                            If Len(sSachgebiet) = 0 Then sSachgebiet = " " & sKennzeichen
                        End If
                        Node.Text = "G" & clsBeteiligter.lRangfolge & sSachgebiet & ": "
                        Node.ImageIndex = 1 : Node.SelectedImageIndex = 1

                    ' Same rule as for the insurer, using the opponent representative list and the
                    ' fallback "Bevollmächt.: ".
                    Case RABeteiligtenArt.GegnerAuftraggeber
                        Dim sharedSG As String = Nothing
                        If RARuntime.Instance.RADat(697).Contains("I") Then 'Inadat wird in Akte.Sachgebiet gespeichert
                            If sKennzeichen.Length > 0 Then
                                sharedSG = sKennzeichen
                                CB_Temp.Maske = Common.contracts.XPMasken.GEGNERVERTRETER_RA
                                nIndex = CB_Temp.FindString(0, sKennzeichen)
                                If nIndex > -1 Then
                                    sSachgebiet = String.Empty
                                    Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                    sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                    If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                    RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                    Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                    If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                                End If
                                Node.Text = sharedSG & ": "
                            End If
                        Else
                            Node.Text = "Bevollmächt.: "
                        End If
                        Node.ImageIndex = 3 : Node.SelectedImageIndex = 3
                    Case RABeteiligtenArt.SonstigerGegner
                        Dim sharedSG As String = Nothing


                        If sKennzeichen.Length > 0 Then
                            sharedSG = sKennzeichen
                            CB_Temp.Maske = Common.contracts.XPMasken.GEGNERVERTRETER_RA
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebiet = String.Empty
                                Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                If RARuntime.Instance.RADat(697).Contains("I") = False AndAlso sSachgebiet.Length > 15 Then
                                    sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                End If
                                If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                            End If
                            Node.Text = sharedSG & ": "
                        End If

                        Node.ImageIndex = 3 : Node.SelectedImageIndex = 3

                    Case RABeteiligtenArt.Instanz
                        Dim sharedSG As String = Nothing
                        If sKennzeichen.Length > 0 Then
                            sharedSG = sKennzeichen
                            CB_Temp.Maske = Common.contracts.XPMasken.BEHOERDEN_GERICHTE
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebiet = String.Empty
                                Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                If RARuntime.Instance.RADat(697).Contains("I") = False AndAlso sSachgebiet.Length > 15 Then
                                    sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                End If
                                If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                            End If
                            Node.Text = sharedSG & ": "
                        End If
                        Node.ImageIndex = 4 : Node.SelectedImageIndex = 4
                    Case RABeteiligtenArt.Korrespondenz
                        Dim sharedSG As String = Nothing
                        If sKennzeichen.Length > 0 Then
                            sharedSG = sKennzeichen
                            ' Notary files use a different list for the Kennzeichen lookup.
                            If (m_CurrentAkte.bNotarAkte) Then
                                CB_Temp.Maske = Common.contracts.XPMasken.ADRESSFEIN_NOTAR
                            Else
                                CB_Temp.Maske = Common.contracts.XPMasken.ADRESSFEIN_RA
                            End If
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebiet = String.Empty
                                Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                If RARuntime.Instance.RADat(697).Contains("I") = False AndAlso sSachgebiet.Length > 15 Then
                                    sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                End If
                                If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                            End If
                            Node.Text = sharedSG & ": "
                        End If
                        Node.ImageIndex = 5 : Node.SelectedImageIndex = 5

                    Case RABeteiligtenArt.SonstigerNichtKorrespondenzmäßiger
                        Dim sharedSG As String = Nothing
                        If sKennzeichen.Length > 0 Then
                            sharedSG = sKennzeichen
                            CB_Temp.Maske = Common.contracts.XPMasken.ADRESSFEIN_RA
                            nIndex = CB_Temp.FindString(0, sKennzeichen)
                            If nIndex > -1 Then
                                sSachgebiet = String.Empty
                                Dim tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = CB_Temp.UseOnlyFirstCol : If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = False
                                sSachgebietSchluessel = CB_Temp.Items(nIndex).ToString
                                If tmpXPC_bUseOnlyFirstCol_BooleanFromXPC = True Then CB_Temp.UseOnlyFirstCol = True
                                RARuntime.Instance.RASplitABC(sSachgebietSchluessel, sSachgebiet, vbTab)
                                Dim sSachgebiet2 As String = String.Empty : RARuntime.Instance.RASplitABC(sSachgebiet, sSachgebiet2, vbTab) ' ab dem zweiten Wort geht's um die dem Sachgebiet zugeordneten Bereiche
                                If RARuntime.Instance.RADat(697).Contains("I") = False AndAlso sSachgebiet.Length > 15 Then
                                    sSachgebiet = sSachgebiet.Substring(0, 15) & "..."
                                End If
                                If sSachgebiet.Length > 0 Then sharedSG &= " (" & sSachgebiet & ")"
                            End If
                            Node.Text = sharedSG & ": "
                        End If
                        Node.ImageIndex = 7 : Node.SelectedImageIndex = 7

                    ' No label prefix for these types.
                    Case RABeteiligtenArt.Schiedsrichter
                    Case RABeteiligtenArt.ReportAdresse 'Adresse für Report
                    Case RABeteiligtenArt.fremdenameAdresse 'Adresse für Fremden Namen
                End Select
            Catch ex As Exception
                If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "NodeText schreiben", "Fehler", ex.Message)
                Throw ex
            End Try
            If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "NodeText schreiben", "Out")

            'Adresstext holen
            Try
                If clsBeteiligter.lAdressnummer > 0 Then
                    clsAdr = New Adresse

                    ' Same condition as in BeteiligteAnzeigen: the address is read from the cache
                    ' filled there, otherwise through AdressenClass.
                    If (galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Welche710Version) And _
                        galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V6.10")) Then 'Korrespondenz mit Vertreter rausholen
                        clsAdr = GetAdresse(CInt(clsBeteiligter.lAdressnummer.ToString()))
                    Else
                        m_Adressroutine.GetAdresse(clsBeteiligter.lAdressnummer.ToString, clsAdr, "", "", True, True)
                    End If

                    ' Example: prefix "M1: ", address "Name, Vorname, 12345 Ort" and number 1234
                    ' give "M1: Name, Vorname, 12345 Ort (1234)"; with AdressenAnzeigen off the
                    ' label is "M1: Name, Vorname (1234)".
                    Dim sBetreffAdrText As String = GetBeteiligtenText(clsAdr, m_bShowAdresse, clsBeteiligter.sBetreffzeile1)
                    Node.Text = Node.Text & sBetreffAdrText & " (" & clsBeteiligter.lAdressnummer.ToString & ")"
                    CType(Node.Tag, ABTreeItem)._adresse = clsAdr
                End If
            Catch ex As Exception
                If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "Adressen lesen", "Fehler", ex.Message)
                Throw ex
            End Try
            If m_Debug.RADebugFlag Then m_Debug.Monitor("UpdateNodeInfo", "FunktionOut")
        End If
    End Sub

    ''' <summary>
    ''' Label for one contact person of Adr. Number 255 gives "Auswahlliste"; otherwise the contact
    ''' is taken from colAnsprechpartner at that number. A contact with its own address number is
    ''' named from that address, with the salutation from AnsprechpartnerAdresseAnrede; otherwise
    ''' its sAnsprechpartner text is used. A non-empty result gets the contact prefix. Example:
    ''' salutation key "2" and "Vorname Name" give "Ansprechpartner: Frau Vorname Name"; an unknown
    ''' key gives "Ansprechpartner: Vorname Name".
    ''' </summary>
    Private Function bauAnsprechtext(ByVal lAnsprechpartnerNr As Long, ByVal Adr As Adresse) As String
        Dim anrede As String = String.Empty
        If lAnsprechpartnerNr = 255 Then
            anrede = "Auswahlliste"
        Else
            Dim clAnsp As clsAnsprechpartner = Adr.colAnsprechpartner(CInt(lAnsprechpartnerNr))
            If clAnsp IsNot Nothing Then
                If clAnsp.lAdressnummer > 0 Then ' hier wurde eine verweisadresse beim Ansprechpartner angegeben und muss als Adresse geladen werden um die Anrede und aus Vor- und Nachname zu ermitteln.
                    Dim YAdr As New Adresse
                    m_Adressroutine.GetAdresse(clAnsp.lAdressnummer.ToString(), YAdr, "", "", True, False)
                    If Not String.IsNullOrEmpty(YAdr.Nr) Then
                        ' Anrede  Setzen
                        anrede = (AnsprechpartnerAdresseAnrede(YAdr.AnrSchl) & " ").TrimStart()
                        anrede &= YAdr.Vor_Nachname
                    End If
                Else
                    anrede = clAnsp.sAnsprechpartner
                End If
            End If
        End If
        If Not String.IsNullOrEmpty(anrede) Then
            anrede = M_CSZUSATZ_ANSPRECHPARTNER & " " & anrede
        End If
        Return anrede
    End Function

    ''' <summary>
    ''' Adds contact-person children to a participant or representative node, using the Adresse
    ''' stored on its item. With lAnsprechpartnerNr 255, or a list starting with 255, and not in
    ''' edit mode, every contact person of the address is added. Otherwise the contacts in
    ''' AnsprechpartnerListe are added (entries with 255 skipped) or, without a list, the single
    ''' lAnsprechpartnerNr. Each child gets an item linked into the parent's child array and into
    ''' m_ABTreeItems. Errors are traced and rethrown.
    ''' </summary>
    Private Function AddAnsprechpartnerToBeteiligterNode(ByRef node As TreeNode) As Boolean
        Try
            Dim NodeAddItem As ABTreeItem = CType(node.Tag, ABTreeItem)
            Dim myAktBet As clsAktenbeteiligter = NodeAddItem.ToAktenbeteiligter
            ' And evaluates both sides, so AnsprechpartnerListe is read even when contact display
            ' is off.
            If m_bAnsprechpartner And (myAktBet.lAnsprechpartnerNr > 0 OrElse myAktBet.AnsprechpartnerListe.Count > 0) Then
                Dim Adr As New Adresse
                Dim AdrAnsp As New Adresse
                Dim anrede As String
                Dim hasauswahlliste As Boolean = False
                If myAktBet.AnsprechpartnerListe.Count > 0 AndAlso myAktBet.AnsprechpartnerListe(0).AnsprechpartnerNr = 255 Then
                    hasauswahlliste = True 'zuvor durch CB_Ansprechpartner.TextList(1) die 1. Zeile "Auswahlliste" ins Feld geholt
                End If


                'Am Baum werden Ansprechpartner angezeigt, wenn sie zu einem Beteiligten angelegt sind
                If (myAktBet.lAnsprechpartnerNr = 255 OrElse hasauswahlliste) And Not (m_bEditModus) Then
                    Adr = NodeAddItem.Adresse
                    'die Liste dran hängen
                    If Not (Adr.colAnsprechpartner Is Nothing) Then
                        For Each item As clsAnsprechpartner In Adr.colAnsprechpartner
                            anrede = String.Empty
                            ' A contact with its own address number takes salutation and name from
                            ' that address. If the lookup leaves Nr empty, the label stays empty
                            ' and the contact is not shown.
                            If item.lAdressnummer > 0 Then ' hier wurde eine verweisadresse beim Ansprechpartner angegeben und muss als Adresse geladen werden um die Anrede und aus Vor- und Nachname zu ermitteln.
                                m_Adressroutine.GetAdresse(item.lAdressnummer.ToString(), AdrAnsp, "", "", True, False)
                                If Not String.IsNullOrEmpty(AdrAnsp.Nr) Then
                                    ' Anrede  Setzen
                                    anrede = (AnsprechpartnerAdresseAnrede(AdrAnsp.AnrSchl) & " ").TrimStart()
                                    anrede &= AdrAnsp.Vor_Nachname

                                End If
                            Else
                                anrede = item.sAnsprechpartner
                            End If
                            If Not String.IsNullOrEmpty(anrede) Then
                                ' "Herrn " is shortened to "Herr " in the label.
                                anrede = M_CSZUSATZ_ANSPRECHPARTNER & " " & anrede.Replace("Herrn ", "Herr ")
                                Dim NewNode As New TreeNode

                                Dim SubNewItem As New ABTreeItem
                                SubNewItem._type = ABTreeItem.eABTreeItemType.Ansprechpartner
                                SubNewItem._node = NewNode
                                SubNewItem.Data = item
                                SubNewItem._parent = NodeAddItem
                                ' The child's Adresse is built from the contact data or from its
                                ' linked address; see GetAdresseFromData.
                                SubNewItem._adresse = GetAdresseFromData(item)
                                NewNode.Tag = SubNewItem
                                NewNode.Text = anrede
                                NewNode.ImageIndex = 10 : NewNode.SelectedImageIndex = 10

                                node.Nodes.Add(NewNode)

                                If Not NodeAddItem._childs Is Nothing Then
                                    ReDim Preserve NodeAddItem._childs(NodeAddItem._childs.Length)
                                Else
                                    ReDim Preserve NodeAddItem._childs(0)

                                End If

                                NodeAddItem._childs(NodeAddItem._childs.Length - 1) = SubNewItem
                                SubNewItem._abtree = Me
                                m_ABTreeItems.Add(SubNewItem)


                            End If
                        Next
                    End If
                Else 'wenn andere Ansprechpartner angezeigt werden sollen
                    Adr = NodeAddItem.Adresse
                    If Not (Adr.colAnsprechpartner Is Nothing) And Adr.colAnsprechpartner.Count > 0 Then
                        If myAktBet.AnsprechpartnerListe.Count > 0 Then
                            For Each x As clsAktenbeteiligterAnsprechpartner In myAktBet.AnsprechpartnerListe
                                If x.AnsprechpartnerNr <> 255 Then
                                    ' Listed contacts are labelled and looked up in
                                    ' colAnsprechpartner by their number.
                                    anrede = bauAnsprechtext(x.AnsprechpartnerNr, Adr)
                                    If Not String.IsNullOrEmpty(anrede) Then

                                        Dim SubNewItem As New ABTreeItem
                                        Dim NewNode As New TreeNode
                                        SubNewItem._type = ABTreeItem.eABTreeItemType.Ansprechpartner
                                        SubNewItem._node = NewNode
                                        SubNewItem.Data = Adr.colAnsprechpartner(x.AnsprechpartnerNr)
                                        SubNewItem._parent = NodeAddItem
                                        SubNewItem._adresse = GetAdresseFromData(TryCast(SubNewItem.Data, clsAnsprechpartner))
                                        NewNode.Text = anrede
                                        NewNode.Tag = SubNewItem
                                        NewNode.ImageIndex = 10 : NewNode.SelectedImageIndex = 10
                                        node.Nodes.Add(NewNode)
                                        If Not NodeAddItem._childs Is Nothing Then
                                            ReDim Preserve NodeAddItem._childs(NodeAddItem._childs.Length)
                                        Else
                                            ReDim Preserve NodeAddItem._childs(0)

                                        End If
                                        NodeAddItem._childs(NodeAddItem._childs.Length - 1) = SubNewItem
                                        SubNewItem._abtree = Me
                                        m_ABTreeItems.Add(SubNewItem)
                                    End If
                                End If
                            Next
                        Else
                            ' Without a list, the single lAnsprechpartnerNr decides. An empty
                            ' label resets it to 0, so later reads of the participant see no
                            ' contact person.
                            anrede = bauAnsprechtext(myAktBet.lAnsprechpartnerNr, Adr)
                            If anrede <> "" Then
                                Dim NewNode As New TreeNode
                                Dim SubNewItem As New ABTreeItem
                                SubNewItem._type = ABTreeItem.eABTreeItemType.Ansprechpartner
                                SubNewItem._node = NewNode
                                SubNewItem.Data = Adr.colAnsprechpartner(myAktBet.lAnsprechpartnerNr)
                                SubNewItem._parent = NodeAddItem
                                SubNewItem._adresse = GetAdresseFromData(TryCast(SubNewItem.Data, clsAnsprechpartner))
                                NewNode.Text = anrede.Replace(" Herrn ", " Herr ")
                                NewNode.Tag = SubNewItem
                                NewNode.ImageIndex = 10 : NewNode.SelectedImageIndex = 10
                                node.Nodes.Add(NewNode)
                                If Not NodeAddItem._childs Is Nothing Then
                                    ReDim Preserve NodeAddItem._childs(NodeAddItem._childs.Length)
                                Else
                                    ReDim Preserve NodeAddItem._childs(0)

                                End If
                                NodeAddItem._childs(NodeAddItem._childs.Length - 1) = SubNewItem
                                SubNewItem._abtree = Me
                                m_ABTreeItems.Add(SubNewItem)
                            Else
                                myAktBet.lAnsprechpartnerNr = 0
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If m_Debug.RADebugFlag Then m_Debug.Monitor("BeteiligteAnzeigen", "Ansprechpartner hinzufügen", "Fehler", ex.Message)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Adds the legal representatives of a participant node and returns whether any were added.
    ''' With the address cache in use, the Ver chain is followed up to MAXGESVERTRETTER times, each
    ''' representative hanging under the previous one, and lastGVNode returns the deepest node.
    ''' Otherwise the participant's address is read through AdressenClass and
    ''' AddRepresentativesToNode handles its Ver list. Any exception returns False, and nodes added
    ''' up to that point stay in the tree.
    ''' </summary>
    Private Function AddGVToBeteiligterNode(ByRef node As TreeNode, Optional ByRef lastGVNode As TreeNode = Nothing) As Boolean
        Dim i As Integer = 0
        Dim clsAdr As Adresse = Nothing

        Dim NrVert1 As String = ""
        Dim sBeteiligtentext As String = ""

        Dim thenode As TreeNode = node
        Dim hasGV As Boolean = False

        Dim joinpoint As Integer = 0

        Try


            If (galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Welche710Version) And _
                galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("V6.10")) Then

                clsAdr = CType(thenode.Tag, ABTreeItem).Adresse
                Dim parentItem As ABTreeItem = CType(thenode.Tag, ABTreeItem)
                Dim bena As ABTreeItem = parentItem

                'Vertreter werden aus der Adressen-Tabelle gelesen
                Do While clsAdr.Ver.Length > 0 And i < MAXGESVERTRETTER

                    '1. Vertreter auslesen und zum Baum hinzufügen
                    NrVert1 = clsAdr.Ver
                    ' Example: A.Ver "20", address 20 with Ver "30" and address 30 with an empty
                    ' Ver give participant → Vertreter 20 → Vertreter 30, with lastGVNode pointing
                    ' to the node for 30.
                    clsAdr = GetAdresse(CInt(NrVert1))

                    sBeteiligtentext = M_CSZUSATZ_GESETZLICHERVERTRETER & " " & clsAdr.Nach_Vorname
                    If m_bShowAdresse = True Then
                        If Len(clsAdr.Ort) > 0 Then
                            sBeteiligtentext = sBeteiligtentext & ", " & clsAdr.Ort
                        End If
                    End If
                    sBeteiligtentext = sBeteiligtentext & " (" & clsAdr.Nr & ")"

                    ' Representatives become new clsAktenbeteiligter objects of type
                    ' GesetzlicherVertreter, with the participant's subject lines copied; they are
                    ' not added to colAktenbeteiligte.
                    Dim cBet_Ver As New clsAktenbeteiligter
                    cBet_Ver.lAdressnummer = CInt(clsAdr.Nr)
                    cBet_Ver.lBeteiligtenArt = RABeteiligtenArt.GesetzlicherVertreter
                    If parentItem.ToAktenbeteiligter IsNot Nothing Then
                        cBet_Ver.sBetreffzeile1 = parentItem.ToAktenbeteiligter.sBetreffzeile1
                        cBet_Ver.sBetreffzeile2 = parentItem.ToAktenbeteiligter.sBetreffzeile2
                        cBet_Ver.sBetreffzeile3 = parentItem.ToAktenbeteiligter.sBetreffzeile3
                    End If

                    Dim NewNode As New TreeNode(sBeteiligtentext)
                    Dim ABtreeitem As New ABTreeItem
                    ABtreeitem._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter
                    ABtreeitem._node = NewNode
                    ABtreeitem.Data = cBet_Ver
                    ABtreeitem._adresse = clsAdr
                    ABtreeitem._parent = parentItem

                    If bena._childs IsNot Nothing Then
                        ReDim Preserve bena._childs(bena._childs.Length)
                    Else
                        ReDim Preserve bena._childs(0)
                    End If

                    bena._childs(bena._childs.Length - 1) = ABtreeitem
                    ABtreeitem._abtree = Me
                    parentItem._childs(parentItem._childs.Length - 1) = ABtreeitem
                    m_ABTreeItems.Add(ABtreeitem)
                    parentItem = ABtreeitem
                    NewNode.Tag = ABtreeitem
                    NewNode.ImageIndex = 10 : NewNode.SelectedImageIndex = 10

                    ' The first representative goes to index 0 when the participant node already
                    ' has children; later ones go into the new, empty representative node.
                    If (thenode Is node) And (thenode.Nodes.Count > 0) Then
                        thenode.Nodes.Insert(0, NewNode)
                        hasGV = True
                    Else
                        thenode.Nodes.Add(NewNode)
                        hasGV = True
                    End If
                    thenode = NewNode
                    lastGVNode = thenode
                    bena = ABtreeitem
                    i += 1
                Loop

            Else
                Dim telc As Integer


                m_Adressroutine.GetAdresse(CType(thenode.Tag, ABTreeItem).ToAktenbeteiligter.lAdressnummer.ToString, clsAdr, "", "", True, False)

                ' A non-numeric or empty Nr counts as 0, so no representatives are read.
                If (Int32.TryParse(clsAdr.Nr, telc) = False) Then telc = 0
                If telc > 0 Then
                    If AddRepresentativesToNode(thenode, clsAdr.Ver, joinpoint) Then
                        hasGV = True
                    End If
                End If

            End If

        Catch ex As Exception
            Return False
        End Try
        Return hasGV
    End Function

    ''' <summary>
    ''' Reads the participant's address again through AdressenClass. If the lookup throws or leaves
    ''' Nothing, the item's current Adresse is kept.
    ''' </summary>
    Private Function GetReloadAdresse(ByVal item As ABTreeItem) As Adresse
        Dim retAdr As Adresse = Nothing
        Try
            m_Adressroutine.GetAdresse(item.ToAktenbeteiligter.lAdressnummer.ToString(), retAdr, "", "", True, False)
        Catch ex As Exception
            retAdr = Nothing
        End Try
        If retAdr Is Nothing Then retAdr = item.Adresse
        Return retAdr
    End Function

    ''' <summary>
    ''' Builds an Adresse for a contact person. Nothing gives an empty Adresse, and a contact with
    ''' an address number gives that address. Otherwise the contact fields are copied and the name
    ''' forms derived: Nam "Name" and Vor "Vorname" give Nach_Vorname "Name, Vorname" and
    ''' Vor_Nachname "Vorname Name", and an empty Nam gives "Vorname" for both. Errors return
    ''' Nothing.
    ''' </summary>
    Private Function GetAdresseFromData(ByVal anspr As clsAnsprechpartner) As Adresse
        Try
            If anspr Is Nothing Then Return New Adresse
            Dim newadr As New Adresse
            If anspr.lAdressnummer > 0 Then
                m_Adressroutine.GetAdresse(anspr.lAdressnummer.ToString, newadr, "", "", True, False)
            Else
                newadr.Code = anspr.sAnrede
                newadr.Bem = anspr.sBemerkung
                newadr.fax = anspr.sFax
                newadr.IAnr = anspr.sBriefanrede
                newadr.MAIL = anspr.E_Mail
                newadr.Vor = anspr.sVorname
                newadr.Nam = anspr.sNachname
                newadr.sAdelsprädikat = anspr.sAdelspraedikat
                newadr.sAkademischerTitel = anspr.sTitel
                newadr.sMobilTelefon = anspr.sMobilTelefon
                newadr.Tel = anspr.sTelefon1
                newadr.Tel_2 = anspr.sTelefon2

                newadr.Nach_Vorname = newadr.Nam.Trim
                If newadr.Vor.Length > 0 Then
                    If newadr.Nach_Vorname.Length > 0 Then
                        newadr.Nach_Vorname = (newadr.Nach_Vorname & ", " & newadr.Vor).Trim
                    Else
                        newadr.Nach_Vorname = (newadr.Vor).Trim
                    End If
                End If
                newadr.Vor_Nachname = (newadr.Vor & " " & newadr.Nam).Trim
            End If
            Return newadr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads an address from m_Adressen. Without a cache, or with an empty one, a new empty Adresse
    ''' is returned. A number not in the cache makes the Hashtable indexer return Nothing, which is
    ''' passed on to the caller.
    ''' </summary>
    Private Function GetAdresse(ByVal nAdressenNummer As Integer) As Adresse
        Try
            If m_Adressen Is Nothing Then Return New Adresse
            If m_Adressen.Count = 0 Then Return New Adresse
            Return CType(m_Adressen.Item(nAdressenNummer), Adresse)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return New Adresse
        End Try
    End Function

    ''' <summary>
    ''' Maps one row of tblAdressen, or of the representative query with the same columns, to an
    ''' Adresse and derives the display fields. Ort is the postcode and place, prefixed with the
    ''' country code and "-", for example "D-12345 Ort". A missing column throws, and the method
    ''' returns Nothing.
    ''' </summary>
    Private Function GetAdresseFromData(ByVal dr As DataRow) As Adresse
        Try
            Dim newadr As New Adresse

            newadr.Adr1 = dr("sErsteAdresszeile").ToString
            newadr.Alkz = dr("sLänderkennzeichen").ToString
            newadr.Code = dr("sAnrede").ToString
            newadr.Bem = dr("sBemerkung").ToString
            newadr.Ber = dr("sBeruf").ToString
            newadr.fax = dr("sTelefax").ToString
            newadr.GNam = dr("sGeburtsname").ToString
            newadr.HandelRegisterNr = dr("sRegisterNummer").ToString
            newadr.HomePage = dr("sHomepage").ToString
            newadr.IAnr = dr("sBriefanrede").ToString
            newadr.MAIL = dr("sEMail").ToString
            newadr.Nam = dr("sNachname").ToString
            newadr.Notiz = dr("sAdressNotiz").ToString
            newadr.Nr = dr("iAdressNummer").ToString
            newadr.OrtNam = dr("sOrt").ToString
            newadr.PLZ = dr("sPLZ").ToString
            newadr.Postfach_Nr = dr("sPostfachNummer").ToString
            newadr.Postfach_Ort = dr("sPostfachOrt").ToString
            newadr.Postfach_PLZ = dr("sPostfachPLZ").ToString
            newadr.Registergericht = dr("sRegistergericht").ToString
            newadr.RSV = dr("sVersicherungsNummer").ToString
            newadr.sAdelsprädikat = dr("sAdelsprädikat").ToString
            newadr.sAkademischerTitel = dr("sTitel").ToString
            newadr.Sel = dr("sAdressKennzeichen").ToString
            newadr.Selektion2 = dr("sAdressKennzeichen2").ToString
            newadr.sGeburtsOrt = dr("sGeburtsOrt").ToString
            newadr.sMobilTelefon = dr("sMobiltelefon").ToString
            newadr.sInternetTelefon = dr("sInternettelefon").ToString
            newadr.sRechtsform = dr("sRechtsform").ToString
            newadr.sStaatangehörigkeit = dr("sStaatsangehörigkeit").ToString
            newadr.Stra = dr("sStraße").ToString
            newadr.Tel = dr("sTelefon").ToString
            newadr.Tel_2 = dr("sTelefon2").ToString
            newadr.Vor = dr("sVorname").ToString
            newadr.sUSt_ID_Nummer = dr("sUStIdNR").ToString
            newadr.sVermerkeZusaetze = dr("sVermerkeZusätze").ToString
            newadr.Zus = dr("sAdresszusatz").ToString
            newadr.sSteuernummer = dr("ssteuernummer").ToString

            newadr.Ort = (newadr.PLZ & " " & newadr.OrtNam).Trim
            If newadr.Alkz.Length > 0 Then newadr.Ort = newadr.Alkz & "-" & newadr.Ort

            newadr.Nach_Vorname = newadr.Nam.Trim
            If newadr.Vor.Length > 0 Then
                If newadr.Nach_Vorname.Length > 0 Then
                    newadr.Nach_Vorname = (newadr.Nach_Vorname & ", " & newadr.Vor).Trim
                Else
                    newadr.Nach_Vorname = (newadr.Vor).Trim
                End If
            End If
            newadr.Vor_Nachname = (newadr.Vor & " " & newadr.Nam).Trim
            Return newadr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the representatives listed in Representatives under ParentNode. The list must start
    ''' with "A", followed by comma-separated address numbers, so "A20,30" adds two sibling
    ''' representatives, 20 and 30. Each is read through AdressenClass, labelled, linked as a child
    ''' item of the parent, and recursed into with its own Ver at Level + 1. The recursion stops
    ''' when a list lacks the "A" or Level reaches MAXGESVERTRETTER. A representative without
    ''' representatives of its own gets the contact persons of its address when
    ''' VertreterAnsprechpartnerAnzeigen is set.
    ''' </summary>
    Private Function AddRepresentativesToNode(ByVal ParentNode As TreeNode, ByVal Representatives As String, ByVal Level As Integer) As Boolean
        Dim RepAdr As Adresse = Nothing
        Dim bAdded As Boolean = False
        Dim nAdrNr As Integer
        Dim sFunktion As String = "AddRepresentativesToNode"

        If m_Debug.RADebugFlag() Then m_Debug.Monitor(sFunktion, "in", Representatives, Level.ToString())

        If Representatives.IndexOf("A") = 0 AndAlso Level < MAXGESVERTRETTER Then
            Dim sBeteiligtentext As String
            Dim parentItem As ABTreeItem = CType(ParentNode.Tag, ABTreeItem)
            Level += 1
            For Each sNr As String In Representatives.Substring(1).Split(","c)
                sNr = sNr.Trim()
                If sNr.Length > 0 Then
                    m_Adressroutine.GetAdresse(sNr, RepAdr, "", "", True, False)
                    ' Unknown or non-numeric numbers give 0 and are skipped.
                    If Not Integer.TryParse(RepAdr.Nr, nAdrNr) Then nAdrNr = 0
                    If nAdrNr > 0 Then
                        sBeteiligtentext = M_CSZUSATZ_GESETZLICHERVERTRETER & " " & RepAdr.Nach_Vorname
                        If m_bShowAdresse AndAlso RepAdr.Ort.Length > 0 Then
                            sBeteiligtentext = sBeteiligtentext & ", " & RepAdr.Ort
                        End If
                        sBeteiligtentext = sBeteiligtentext & " (" & RepAdr.Nr & ")"

                        Dim cBet_Ver As New clsAktenbeteiligter
                        cBet_Ver.lAdressnummer = nAdrNr
                        cBet_Ver.lBeteiligtenArt = RABeteiligtenArt.GesetzlicherVertreter
                        If parentItem.ToAktenbeteiligter IsNot Nothing Then
                            cBet_Ver.sBetreffzeile1 = parentItem.ToAktenbeteiligter.sBetreffzeile1
                            cBet_Ver.sBetreffzeile2 = parentItem.ToAktenbeteiligter.sBetreffzeile2
                            cBet_Ver.sBetreffzeile3 = parentItem.ToAktenbeteiligter.sBetreffzeile3
                        End If

                        Dim NewNode As New TreeNode(sBeteiligtentext)
                        Dim NewItem As New ABTreeItem
                        NewItem._type = ABTreeItem.eABTreeItemType.Aktenbeteiligter
                        NewItem._node = NewNode
                        NewItem.Data = cBet_Ver
                        NewItem._adresse = RepAdr
                        NewItem._parent = parentItem
                        NewItem._abtree = Me
                        NewNode.Tag = NewItem
                        NewNode.ImageIndex = 10 : NewNode.SelectedImageIndex = 10

                        Dim nInsertPos As Integer
                        If parentItem._childs IsNot Nothing Then
                            ReDim Preserve parentItem._childs(parentItem._childs.Length)
                        Else
                            ReDim Preserve parentItem._childs(0)
                        End If
                        parentItem._childs(parentItem._childs.Length - 1) = NewItem
                        m_ABTreeItems.Add(NewItem)

                        ' The insert position is 0 when no child label starts with the
                        ' representative prefix, and 1 when one does. Example: children
                        ' ["Vertreter: X", "Vertreter: Y"] give position 1, so the new
                        ' representative goes between X and Y.
                        If ParentNode.Nodes.Count > 0 Then
                            nInsertPos = 0
                            For Each child As TreeNode In ParentNode.Nodes
                                If child.Text.StartsWith(M_CSZUSATZ_GESETZLICHERVERTRETER) Then
                                    nInsertPos += 1
                                    Exit For
                                End If
                            Next
                            ParentNode.Nodes.Insert(nInsertPos, NewNode)
                            bAdded = True
                        Else
                            ParentNode.Nodes.Add(NewNode)
                            bAdded = True
                        End If

                        ' Level is passed by value, so siblings share the same depth count.
                        If Not AddRepresentativesToNode(NewNode, RepAdr.Ver, Level) AndAlso m_bVertreterAnsprechpartnerAnzeigen Then
                            CType(NewNode.Tag, ABTreeItem).ToAktenbeteiligter.lAnsprechpartnerNr = 255
                            AddAnsprechpartnerToBeteiligterNode(NewNode)
                        End If
                    End If
                End If
            Next
        End If

        If m_Debug.RADebugFlag() Then m_Debug.Monitor(sFunktion, "out", bAdded.ToString())
        Return bAdded
    End Function

    ''' <summary>
    ''' Maps the salutation keys handled here to text. Other keys give an empty string, which the
    ''' callers trim away together with the following space.
    ''' </summary>
    Private Function AnsprechpartnerAdresseAnrede(ByVal Index As String) As String
        Dim sAnrede As String = String.Empty
        Select Case Index
            Case "1"
                sAnrede = "Herr"
            Case "2"
                sAnrede = "Frau"
            Case "3"
                sAnrede = "Herr Notar"
            Case "5"
                sAnrede = "Herr Rechtsanwalt"
            Case "7"
                sAnrede = "Frau Rechtsanwältin"
            Case "10"
                sAnrede = "Frau Notarin"
        End Select
        Return sAnrede
    End Function

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Enabled follows MigrationHelp.bSELVOLIO(); XPABTree_EnabledChanged copies that state and
        ' a matching background colour to the tree.
        Me.Enabled = MigrationHelp.bSELVOLIO()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ABTree.Dock = DockStyle.Fill
        m_ABTreeItems = New List(Of ABTreeItem)
        ' Binds ABTree.Scrollable to this control's Scrollable property.
        ABTree.DataBindings.Add("Scrollable", Me, "Scrollable")
    End Sub

    ''' <summary>
    ''' Wraps one tree entry. _data holds a clsAktenbeteiligter or clsAnsprechpartner, and _node is
    ''' the TreeNode whose Tag points back to this item. _parent and _childs form the item
    ''' hierarchy, _adresse is the address read for the entry, _abtree the owning control, and _key
    ''' the node key for participants built from the file. _childs grows by one slot per appended
    ''' child.
    ''' </summary>
    Public Class ABTreeItem
        Protected Friend _type As eABTreeItemType = ABTreeItem.eABTreeItemType.Keiner
        Protected Friend _data As Object
        Protected Friend _parent As ABTreeItem
        Protected Friend _childs() As ABTreeItem
        Protected Friend _node As TreeNode
        Protected Friend _adresse As Adresse
        Protected Friend _abtree As XPABTree
        Protected Friend _key As String = ""

        Public Enum eABTreeItemType
            Keiner
            Aktenbeteiligter
            Ansprechpartner
        End Enum

        Property Parent() As ABTreeItem
            Get
                Return Me._parent
            End Get
            Set(ByVal value As ABTreeItem)
                Me._parent = value
            End Set
        End Property

        ''' <summary>
        ''' Length of _childs, or 0 while no child has been appended.
        ''' </summary>
        ReadOnly Property ChildItemCount() As Long
            Get
                If _childs Is Nothing Then
                    Return 0
                Else
                    Return CType(_childs.Length, Long)
                End If
            End Get
        End Property

        ''' <summary>
        ''' The internal array itself, or Nothing when there are no children.
        ''' </summary>
        ReadOnly Property ChildItems() As ABTreeItem()
            Get
                Return Me._childs
            End Get
        End Property

        ''' <summary>
        ''' Keiner whenever no data object is set, whatever _type holds.
        ''' </summary>
        ReadOnly Property ItemType() As eABTreeItemType
            Get
                If _data Is Nothing Then
                    Return eABTreeItemType.Keiner
                Else
                    Return _type
                End If
            End Get
        End Property

        ''' <summary>
        ''' Without a stored address, a new empty Adresse is returned on each call, so changes made
        ''' to it are not kept.
        ''' </summary>
        ReadOnly Property Adresse() As Adresse
            Get
                If _adresse Is Nothing Then
                    Return New Adresse
                Else
                    Return _adresse
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads the node's state. Writes go through XPABTree.CheckABTreeItem, which clears the
        ''' guard flag. Without a node, reads give False and writes do nothing.
        ''' </summary>
        Property Checked() As Boolean
            Get
                If _node Is Nothing Then
                    Return False
                Else
                    Return _node.Checked
                End If
            End Get
            Set(ByVal value As Boolean)
                If _node IsNot Nothing Then
                    _abtree.CheckABTreeItem(Me, value)
                End If

            End Set
        End Property

        Property Data() As Object
            Get
                Return _data
            End Get
            Set(ByVal value As Object)
                _data = value
            End Set
        End Property

        ReadOnly Property Label() As String
            Get
                If _node Is Nothing Then
                    Return ""
                Else
                    Return _node.Text
                End If
            End Get
        End Property

        ''' <summary>
        ''' Exact type comparison, so an instance of a subclass gives Nothing. Data must be set,
        ''' because GetType is called on it.
        ''' </summary>
        Public Function ToAktenbeteiligter() As clsAktenbeteiligter
            If Me._data.GetType Is GetType(clsAktenbeteiligter) Then
                Return CType(_data, clsAktenbeteiligter)
            End If
            Return Nothing
        End Function

        Public Function ToAnsprechpartner() As clsAnsprechpartner
            If Me._data.GetType Is GetType(clsAnsprechpartner) Then
                Return CType(_data, clsAnsprechpartner)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the address again and rebuilds the node label; applies only to participant items.
        ''' </summary>
        Public Sub ReloadAdress()
            If Me._data.GetType Is GetType(clsAktenbeteiligter) Then
                Me._adresse = _abtree.GetReloadAdresse(Me)
                _abtree.UpdateNodeInfo(Me._node)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Flags that select groups for BeteiligteAnzeigen and serve as filters for the Vorschlagen
    ''' methods. AlleBeteiligten (63) is 1 + 2 + 4 + 8 + 16 + 32, so the values from 64 upward are
    ''' not part of it.
    ''' </summary>
    <Flags()> _
    Public Enum eBeteiligtenArten As Integer
        AlleBeteiligten = 63
        RAMandant = 1
        RARechtsschutz = 2
        RAGegnerBevollmächtigter = 4
        RAGegner = 8
        RAInstanz = 16
        Korrespondenzadressen = 32
        RSVVorschlagen = 64
        InstanzVorschlagen = 128
        ZVStammdaten = 256
        KeinAuswahlmodus = 512
        pAlle = AlleBeteiligten
        pVertreter = RAGegnerBevollmächtigter
    End Enum

    ''' <summary>
    ''' Events ------------------------------------------------------------------
    ''' </summary>
    ''' <param name="cBeteiligter">Der selektierte Adressbeteiligte</param>
    ''' <remarks></remarks>
    Public Event BeteiligterAusgewaehlt(ByVal cBeteiligter As clsAktenbeteiligter)
    ''' <summary>
    ''' Raised on a single click on the label or icon, with the clicked participant, the parent
    ''' participant of a contact person, or Nothing.
    ''' </summary>
    Public Event ClickBeteiligter(ByVal Beteiligter As clsAktenbeteiligter)
    Public Event DoubleClickBeteiligter(ByVal Beteiligter As clsAktenbeteiligter)
    ''' <summary>
    ''' The Check and Uncheck events come from ABTree_AfterCheck; with AutoCheckParent on, changes
    ''' made under the guard raise none.
    ''' </summary>
    Public Event CheckBeteiligter(ByVal Beteiligter As clsAktenbeteiligter)
    Public Event UncheckBeteiligter(ByVal Beteiligter As clsAktenbeteiligter)
    Public Event CheckAnsprechpartner(ByVal Ansprechpartner As clsAnsprechpartner)
    Public Event UncheckAnsprechpartner(ByVal Ansprechpartner As clsAnsprechpartner)
    ''' <summary>
    ''' Raised at the end of each BeteiligteAnzeigen run that finds a participant collection and
    ''' finishes without an exception.
    ''' </summary>
    Public Event BeteiligteLoaded()

    ''' <summary>
    ''' The item events accompany the typed events for every tagged node, contact persons and
    ''' representatives included.
    ''' </summary>
    Public Event ABItemAusgewaehlt(ByVal item As ABTreeItem)
    Public Event ClickABItem(ByVal item As ABTreeItem)
    Public Event DoubleClickABItem(ByVal item As ABTreeItem)
    Public Event CheckABItem(ByVal item As ABTreeItem)
    Public Event UncheckABItem(ByVal item As ABTreeItem)

#Region "Border"
    ''' <summary>
    ''' Property Border
    ''' borderstyle übergeordnet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(BorderStyle.FixedSingle)> _
    Public Shadows Property BorderStyle() As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property

#End Region

#Region "Baum-Events"

    ''' <summary>
    ''' Passes key presses of the inner tree to this control's OnKeyDown, so KeyDown handlers on the
    ''' control see them. KeyCode carries no modifier flags, so the forwarded event reports no
    ''' Shift, Ctrl or Alt.
    ''' </summary>
    Private Sub ABTree_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles ABTree.PreviewKeyDown
        MyBase.OnKeyDown(New KeyEventArgs(e.KeyCode))
    End Sub

    ''' <summary>
    ''' Keeps the tree's enabled state in step with the control and gives a disabled tree a lighter
    ''' background.
    ''' </summary>
    Private Sub XPABTree_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        ABTree.Enabled = Me.Enabled
        If ABTree.Enabled Then
            ABTree.BackColor = System.Drawing.SystemColors.Window
        Else
            ABTree.BackColor = System.Drawing.SystemColors.ControlLight
        End If
    End Sub

    Private Sub Aktenbeteiligtenbaum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The settings are read only when the control is enabled. m_Debug is created anew here,
        ' replacing any instance made earlier.
        If Me.Enabled Then galvolin.common.ramain.RARuntime.Instance.RAReadPlatz_Benutzerini()
        ABTree.Dock = DockStyle.Fill
        m_Debug = New galvolin.common.xptrace.XPTrace("bu.stm", XPtraceAssemblyDebug.XPFormTracing)
    End Sub

#End Region


End Class
End Namespace
