/*
 * Shows the participants of a case file as a grouped tree. Setting RaAkte rebuilds ItemsSource
 * from the file's non-deactivated participants. AddParticipant appends one extra top-level entry,
 * loaded by address number. RaAkteChanged sorts participants under four header nodes, and
 * CreateParty turns each one into a Party node with its label, contact persons, representative
 * chain and nested subordinate participants. All address loading goes through one static service.
 * The static constructor must run first: it makes sure an Application exists, merges the icon
 * dictionary and caches the icons that every node builder reads.
 */
using Infragistics.Controls.Menus;
using Selvolio.MasterData.DataProvider.Model;
using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.stm;
using galvolin.ui;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Selvolio.MasterData.View.Controls
{
    public class RaPartyTree : Shared.View.Controls.RaDataTree
    {
        #region construction

        /// <summary>
        /// Runs once per type before any instance is created. It prepares the application-level
        /// resources that the static icon fields and the node builders depend on.
        /// </summary>
        static RaPartyTree() {

            // Both the dictionary merge and the icon lookups below go through Application.Current,
            // so one is created when none exists, for example when hosted outside a WPF
            // application. OnExplicitShutdown keeps this Application from shutting down when
            // windows close.
            if (Application.Current == null) {
                var application = new Application();
                application.ShutdownMode = ShutdownMode.OnExplicitShutdown;
            }

            // Makes WPF look up the control's default theme style under RaPartyTree instead of the
            // base tree type.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaPartyTree), new FrameworkPropertyMetadata(typeof(RaPartyTree)));
            _service = new DataProvider.Service.AddressS();            

            // The dictionary must be merged before the TryFindResource calls below, or they find
            // nothing. Because this is the static constructor, the dictionary is added only once.
            Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary()
            {
                Source = new Uri("/Selvolio.MasterData.View;component/Resources/VectorGraphics/VectorGraphics.xaml", UriKind.Relative)
            });
                        
            // TryFindResource returns null for a missing key, and the "as" cast yields null for a
            // resource of another type. Any icon field can therefore be null, and nodes built with
            // it show no icon.
            _navigateRight = Application.Current.TryFindResource("NavigateRight") as DrawingImage;
            _navigateDown = Application.Current.TryFindResource("NavigateDown") as DrawingImage;
            _mandant = Application.Current.TryFindResource("Mandant") as DrawingImage;
            _untermandant = Application.Current.TryFindResource("Untermandant") as DrawingImage;
            _gegner = Application.Current.TryFindResource("Gegner") as DrawingImage;
            _sonstiger = Application.Current.TryFindResource("Sonstiger") as DrawingImage;
            _untergegner = Application.Current.TryFindResource("Untergegner") as DrawingImage;
            _briefpartner = Application.Current.TryFindResource("Mail") as DrawingImage;
            _gericht = Application.Current.TryFindResource("Gericht") as DrawingImage;
            _ansprechpartner = Application.Current.TryFindResource("Ansprechpartner") as DrawingImage;
            _rechtsschutz = Application.Current.TryFindResource("Rechtsschutz") as DrawingImage;
            _untergegner_sonstige = Application.Current.TryFindResource("Untergegner_sonstige") as DrawingImage;            
        }


        #endregion construction

        #region members

        /// <summary>
        /// Icons cached by the static constructor and shared by every tree and every node. Each
        /// stays null if its resource was not found.
        /// </summary>
        private static readonly DrawingImage _navigateRight;
        private static readonly DrawingImage _navigateDown;
        private static readonly DrawingImage _gegner;
        private static readonly DrawingImage _sonstiger;
        private static readonly DrawingImage _untergegner;
        private static readonly DrawingImage _mandant;
        private static readonly DrawingImage _untermandant;
        private static readonly DrawingImage _briefpartner;        
        private static readonly DrawingImage _gericht;
        private static readonly DrawingImage _ansprechpartner;
        private static readonly DrawingImage _rechtsschutz;
        private static readonly DrawingImage _untergegner_sonstige;

        /// <summary>
        /// One address service shared by all instances and by every static helper. Each LoadAddress
        /// call takes the address number as a string.
        /// </summary>
        private static readonly DataProvider.Service.AddressS _service;

        #endregion members

        #region properties        

        /// <summary>
        /// Changing this value runs RaAkteChanged, which replaces the whole ItemsSource.
        /// </summary>
        public static readonly DependencyProperty RaAkteProperty = DependencyProperty.Register(nameof(RaAkte),
           typeof(clsAkte), typeof(RaPartyTree), new PropertyMetadata((object)null,
           new PropertyChangedCallback(RaAkteChanged)));

        /// <summary>
        /// Registered without metadata, so its default is false and changing it runs no callback.
        /// </summary>
        public static readonly DependencyProperty ExpandAllOnInitProperty = DependencyProperty.Register(nameof(ExpandAllOnInit),typeof(bool), typeof(RaPartyTree));


        /// <summary>
        /// The changed callback runs only when the value actually changes. AddParticipant always
        /// assigns a newly created Party, so each valid call appends one node.
        /// </summary>
        public static readonly DependencyProperty ParticipantProperty = DependencyProperty.Register(nameof(Participant), 
            typeof(Party), typeof(RaPartyTree), new PropertyMetadata((object)null, 
            new PropertyChangedCallback(ParticipantChanged)));

        public static readonly DependencyProperty CaseFileProperty = DependencyProperty.Register(nameof(CaseFile), typeof(DataProvider.Model.CaseFileM),typeof(RaPartyTree),
            new PropertyMetadata(null)
         );

        /// <summary>
        /// Private. It is set only by AddParticipant, and serves as the trigger for
        /// ParticipantChanged.
        /// </summary>
        private Party Participant {
            get {
                return (Party)GetValue(ParticipantProperty);
            }
            set {
                SetValue(ParticipantProperty, value);
            }
        }

        /// <summary>
        /// Appends the new Participant to the current top-level list rather than rebuilding it, so
        /// the groups created by RaAkteChanged stay in place.
        /// </summary>
        private static void ParticipantChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
           var tree = d as RaPartyTree;
           var list = tree.ItemsSource as List<Party>;

            // If ItemsSource is null or is not a List<Party>, a new list is started. In that case
            // the tree shows only the added participant.
            if (list is null) list = new List<Party>();

            list.Add(tree.Participant);
            // List<Party> raises no collection-change notification. Clearing ItemsSource before
            // assigning the same list again makes the tree rebuild its nodes, including the new
            // one.
            tree.ItemsSource = null;
            tree.ItemsSource = list;
            
        }



        /// <summary>
        /// The case file whose participants are shown. Setting it rebuilds the tree; setting null
        /// empties it.
        /// </summary>
        public clsAkte RaAkte {
            get { return (clsAkte)GetValue(RaAkteProperty); }            
            set { SetValue(RaAkteProperty, value); }
        }
        public bool ExpandAllOnInit {
            get { return (bool)GetValue(ExpandAllOnInitProperty); }
            set { SetValue(ExpandAllOnInitProperty, value); }
        }

        #endregion properties

        #region methods

        /// <summary>
        /// Builds the tree in two steps. First it sorts each qualifying participant of the file
        /// into one of four group lists. Then it wraps each list in a header Party and expands
        /// every resulting node.
        /// </summary>
        private static void RaAkteChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {

            var tree = d as RaPartyTree;
            var akte = e.NewValue as clsAkte;

            // A null or non-clsAkte value clears the tree and skips the grouping.
            if(akte is null) {
                tree.ItemsSource = null;
                return;
            }            

            // Four fixed groups, keyed by the kind whose header label CreateParty(ba) supplies.
            // The tree therefore always gets exactly four top-level headers, even when a group is
            // empty.
            var groups = new Dictionary<RABeteiligtenArt, List<Party>>();

            groups.Add(RABeteiligtenArt.raBEMANDANT, new List<Party>());
            groups.Add(RABeteiligtenArt.raBEGEGNER, new List<Party>()); //Gegner;Untergegner
            groups.Add(RABeteiligtenArt.raBEGERICHT, new List<Party>());                        
            groups.Add(RABeteiligtenArt.raBEBRIEFPARTNER, new List<Party>());

            foreach(clsAktenbeteiligter aktenbeteiligter in akte.colAktenbeteiligte)
            {
                // Deactivated entries are dropped. So are the five kinds listed here, because
                // CreateParty nests those kinds as children under the Mandant or Gegner entry
                // whose lRangfolge matches their lUnterbeteiligte.
                if (!aktenbeteiligter.bDeaktiviert && aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEGEGNERVERTRETER 
                                                   && aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEUNTERGEGNER
                                                   && aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEANWALT_2
                                                   && aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBERSA 
                                                   && aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEANWALT_3)
                {
                    // CreateParty is called before the kind is checked. A kind with no case below,
                    // for example raBEVERSICHERUNG, still has its address loaded, but the
                    // resulting node is dropped.
                    var party = CreateParty(aktenbeteiligter, akte.colAktenbeteiligte, akte.bNotarAkte);
                   
                    // Maps each participant kind onto one of the four group keys. For example,
                    // raBEBEHOERDE and raBESTAATSANWALT both land under raBEGERICHT.
                    switch(aktenbeteiligter.lBeteiligtenArt)
                    {
                        case RABeteiligtenArt.raBEMANDANT:
                            { groups[RABeteiligtenArt.raBEMANDANT].Add(party);
                                break; 
                            }
                        case RABeteiligtenArt.raBEGEGNER:
                        case RABeteiligtenArt.raBEGEGNERVERTRETER:
                        case RABeteiligtenArt.raBEUNTERGEGNER:
                            { groups[RABeteiligtenArt.raBEGEGNER].Add(party);
                                break;
                            }
                      
                        case RABeteiligtenArt.raBEGERICHT:
                        case RABeteiligtenArt.raBEBEHOERDE:
                        case RABeteiligtenArt.raBEBSTELLER:
                        case RABeteiligtenArt.raBEBESCHLGEBER:
                        case RABeteiligtenArt.raBESTAATSANWALT:
                            {
                                groups[RABeteiligtenArt.raBEGERICHT].Add(party);
                                break;
                            }
                        case RABeteiligtenArt.raBEBRIEFPARTNER:
                        case RABeteiligtenArt.raBEANWALT_2:
                            {
                                groups[RABeteiligtenArt.raBEBRIEFPARTNER].Add(party);
                                break;
                            }
                        case RABeteiligtenArt.raBEANWALT_3:
                            {
                                groups[RABeteiligtenArt.raBEMANDANT].Add(party);
                                break;
                            } 
                        default:
                            break;
                    }
                }
            }

            var list = new List<Party>();

            // Each header is a childless Party from CreateParty(ba). Its children are the grouped
            // parties, and it gets the right/down arrow icons for its collapsed and expanded
            // states.
            foreach(var group in groups) {

                var groupParty = CreateParty(group.Key);
                groupParty.CollapsedIcon = _navigateRight;
                groupParty.ExpandIcon = _navigateDown;

                foreach(var party in group.Value) {
                    groupParty.Children.Add(party);
                }

                // The header name gets the number of its children. For example, three Gegner
                // entries give "Gegner (3)". An empty group keeps its plain label.
                if(group.Value.Count() > 0) {
                    groupParty.Name = groupParty.Name + @" (" + group.Value.Count().ToString() + @")";
                }
                list.Add(groupParty);
            }


            // Assigning a new list makes the tree create its nodes. The loop below walks them
            // straight after this assignment.
            tree.ItemsSource = list;

            // Every header and every descendant is expanded. selectLast is false, so the expansion
            // state stored in each Party is ignored here.
            foreach(var node in tree.Nodes) {
                node.IsExpanded = true;
                if(node.HasChildren) {
                    ExpandAllNodes(node, tree, false);
                }
            }
        }

        /// <summary>
        /// Walks the subtree of node depth-first. With selectLast false, it expands every node.
        /// With selectLast true, it copies each node's IsExpanded from its Party data and scrolls
        /// the tree's last top-level node into view.
        /// </summary>
        private static void ExpandAllNodes(XamDataTreeNode node, RaPartyTree raPartyTree, bool selectLast) {

          

            foreach(var n in node.Nodes) {

                // Every descendant's Data is read as a Party. In this mode the node state follows
                // the model, so an expansion stored on the Party survives the rebinding done in
                // ParticipantChanged.
                if (selectLast) 
                {
                    var party = n.Data as Party;
                    n.IsExpanded = party.IsExpanded;                
                }
                else { n.IsExpanded = true; }

                if (n.HasChildren) {
                    ExpandAllNodes(n, raPartyTree, selectLast);
                }
            }

            
            // This runs at each level of the recursion. The same last top-level node is scrolled
            // into view once per visited node that has children.
            if(selectLast) {
                raPartyTree.ScrollNodeIntoView(raPartyTree.Nodes.Last());                
            }

        }

      

        /// <summary>
        /// Convenience overload. A null or empty number is ignored. Otherwise the address is loaded
        /// and handed to the Adresse overload, which also handles a null result from the service.
        /// </summary>
        public void AddParticipant(string adressnumber, RaPartyTree raPartyTree)
        {

            if (!string.IsNullOrEmpty(adressnumber)) {


                var adr = _service.LoadAddress(adressnumber.ToString());
                AddParticipant(adr, raPartyTree);
            }
            
        }

        /// <summary>
        /// Adds the address as a new top-level node only when it is non-null and has an Nr that is
        /// neither blank nor "0". The expansion restore and the selection of the last node run in
        /// every case, including when nothing was added.
        /// </summary>
        public void AddParticipant(Adresse adresse, RaPartyTree raPartyTree) {

            if(adresse is not null && !String.IsNullOrWhiteSpace(adresse.Nr) && adresse.Nr != "0") 
            {                    

                // Assigning Participant runs ParticipantChanged, which appends this Party to this
                // control's ItemsSource and rebinds it. The node walk below acts on the tree
                // passed in as raPartyTree.
                Participant = new Party()
                {
                    Icon = _sonstiger,
                    IconVisibility = Visibility.Visible,
                    Name = GetAddressString(adresse, null),
                    IsChecked = true,
                    Margin = "21,0,0,0"
                };
            }

            // After the rebind, each node's expansion is taken from its Party's IsExpanded.
            // Descendants are handled by ExpandAllNodes in selectLast mode.
            foreach (var node in raPartyTree.Nodes) {

                var party = node.Data as Party;
                node.IsExpanded = party.IsExpanded;                
                if (node.HasChildren) {
                    ExpandAllNodes(node, raPartyTree, true);
                }
            }

            // Nodes.Last() needs at least one top-level node. After a successful add, that node is
            // the new participant, which becomes active, selected, expanded and visible.
            var lastNode = raPartyTree.Nodes.Last();
            lastNode.IsActive = true;
            lastNode.IsSelected = true;
            lastNode.IsExpanded = true;            
            raPartyTree.ScrollNodeIntoView(lastNode);
        }

        /// <summary>
        /// Returns the header Party for a group key. Several kinds share a header; for example,
        /// raBEANWALT_3 gets the same "Mandant/Auftraggeber" header as raBEMANDANT.
        /// </summary>
        private static Party CreateParty(RABeteiligtenArt ba) {

            switch(ba) {
                case RABeteiligtenArt.raBEGEGNER:
                case RABeteiligtenArt.raBEGEGNERVERTRETER: 
                    {
                        return new Party(null, "Gegner");
                    }
                case RABeteiligtenArt.raBEGERICHT:
                case RABeteiligtenArt.raBEBEHOERDE:
                case RABeteiligtenArt.raBEBSTELLER:
                case RABeteiligtenArt.raBEBESCHLGEBER:
                case RABeteiligtenArt.raBESTAATSANWALT:
                    {
                        return new Party(null, "Behörden/Gerichte");
                    }
                case RABeteiligtenArt.raBEBRIEFPARTNER:
                case RABeteiligtenArt.raBEANWALT_2:
                    {
                        return new Party(null, "Weitere Beteiligte");
                    }
                case RABeteiligtenArt.raBEMANDANT:
                case RABeteiligtenArt.raBEANWALT_3:
                    {
                        return new Party(null, "Mandant/Auftraggeber");
                    }
                case RABeteiligtenArt.raBERSA:
                    {
                        return new Party(null, "Rechtsschutz");
                    }
                 // A kind without a header gives null. RaAkteChanged only passes its four keys,
                 // and each of those has a case here.
                 default:
                    {
                        return null;
                    }

            }
        }

        /// <summary>
        /// Builds one participant node. The node is labelled from the loaded address, with a
        /// kind-specific prefix. Its children are, in this order: the matching contact persons, the
        /// chain of representatives, and the subordinate participants of the same file that point
        /// to this entry's lRangfolge.
        /// </summary>
        private static Party CreateParty(clsAktenbeteiligter aktenbeteiligter, colAktenbeteiligte listAktenbeteiligete, bool isNotarakte) {

            // The icon depends only on the kind. GetIcon returns null for kinds such as
            // raBEBEHOERDE, so those nodes show no icon.
            var icon = GetIcon(aktenbeteiligter.lBeteiligtenArt);
            var party = new Party(icon);

            // If no address is found, everything inside the if is skipped. The node then has no
            // name and no children, and only gets the arrow icons and the leaf margin below.
            var adresse = _service.LoadAddress(aktenbeteiligter.lAdressnummer.ToString());

            if(adresse is not null) {

                party.Name = GetAddressString(adresse, aktenbeteiligter);

                // Adds a prefix to the address text. For example, a Gegner with lRangfolge 2,
                // whose GetBezeichnung returns " (K)", becomes "G2 (K): " followed by the
                // GetAddressString result.
                switch(aktenbeteiligter.lBeteiligtenArt) 
                {
                    case RABeteiligtenArt.raBEGEGNER:
                        {                                              
                            party.Name = "G" + aktenbeteiligter.lRangfolge.ToString() + GetBezeichnung(aktenbeteiligter, isNotarakte) + ": " + party.Name;
                            break;
                        }
                    case RABeteiligtenArt.raBEGEGNERVERTRETER:
                        {                            
                            party.Name = GetBezeichnung(aktenbeteiligter, isNotarakte) + ":  " + party.Name;
                            break;
                        }
                    case RABeteiligtenArt.raBEGERICHT:
                        {                            
                            // Checked in order: an sKennzeichen starting with "I1" or "I2" decides
                            // the instance label first. Only if neither matches does an lRangfolge
                            // of 1 or 2 decide it. Any other court entry gets sKennzeichen plus
                            // GetBezeichnung.
                            if (aktenbeteiligter.sKennzeichen.StartsWith("I1")) {
                                party.Name = aktenbeteiligter.sKennzeichen + " (1.Instanz): " + party.Name;
                            }
                            else if (aktenbeteiligter.sKennzeichen.StartsWith("I2")) {
                                party.Name = aktenbeteiligter.sKennzeichen + " (2.Instanz): " + party.Name;
                            }
                            // Zuweisung von 1./2. Instanz über die Rangfolge
                            else if (aktenbeteiligter.lRangfolge == 1 || aktenbeteiligter.lRangfolge == 2) {
                                party.Name = aktenbeteiligter.sKennzeichen + " (" + aktenbeteiligter.lRangfolge.ToString() + ".Instanz): " + party.Name;
                            }
                            else {
                                party.Name = aktenbeteiligter.sKennzeichen + GetBezeichnung(aktenbeteiligter, isNotarakte) + ": " + party.Name;
                            }                            

                            break;
                        }
                    case RABeteiligtenArt.raBEMANDANT:
                    case RABeteiligtenArt.raBEANWALT_3:
                        {                            
                            party.Name = "M" + aktenbeteiligter.lRangfolge.ToString() + GetBezeichnung(aktenbeteiligter, isNotarakte) + ": " + party.Name;
                            break;
                        }
                    case RABeteiligtenArt.raBERSA:
                        {                            
                            party.Name = GetBezeichnung(aktenbeteiligter, isNotarakte) + ": " + party.Name;
                            break;
                        }
                    default:
                        {
                            if(!string.IsNullOrEmpty(aktenbeteiligter.sKennzeichen)) {
                                party.Name = aktenbeteiligter.sKennzeichen + GetBezeichnung(aktenbeteiligter, isNotarakte) + ": " + party.Name;
                            }

                            break;
                        }
                }                                            

                // Keeps a contact when its number matches the participant's lAnsprechpartnerNr, or
                // when any entry in AnsprechpartnerListe has that number. A value of 255, either
                // on the participant or in any list entry, keeps every contact of the address.
                foreach(clsAnsprechpartner ansprechParterner in adresse.colAnsprechpartner.Where(
                            x => x.lAnsprechpartnerNr == aktenbeteiligter.lAnsprechpartnerNr || aktenbeteiligter.lAnsprechpartnerNr == 255 ||
                                 aktenbeteiligter.AnsprechpartnerListe.Where(y => y.AnsprechpartnerNr == x.lAnsprechpartnerNr || y.AnsprechpartnerNr == 255).Count() > 0
                        )
                       )
                {
                    // A contact with lAdressnummer 0 has no address of its own and is shown by its
                    // stored text. An empty text adds no child. "Herrn " is rewritten to "Herr "
                    // in the shown text.
                    if(ansprechParterner.lAdressnummer == 0) {
                        if(!string.IsNullOrEmpty(ansprechParterner.sAnsprechpartner)) {
                            var bp = new Party()
                            {                                
                                Name = "Ansprechpartner: " + ansprechParterner.sAnsprechpartner.Replace("Herrn ","Herr "),
                                IconVisibility = Visibility.Hidden,
                                Margin ="20,0,0,0"
                            };

                            party.Children.Add(bp);
                        }
                    }
                    else {
                        // A contact that has its own address is loaded again through the service,
                        // and is shown as Code plus Vor_Nachname.
                        var newBrp = _service.LoadAddress(ansprechParterner.lAdressnummer.ToString());
                        var brp = new Party()
                        {
                            Name = "Ansprechpartner: " + ( newBrp.Code + " " + newBrp.Vor_Nachname).Replace("Herrn ", "Herr "),
                            IconVisibility = Visibility.Hidden,
                            Margin = "20,0,0,0"
                        };

                        party.Children.Add(brp);
                    }
                }
             
                // refParty starts as this node. AddVertreter may move refParty to a deeper
                // representative node so that the next link of the chain nests there, while party
                // keeps pointing at the participant node.
                var refParty = party;
                var address = AddVertreter(adresse, ref refParty, 0);
                
                // Follows the representative chain for at most five calls in total: the first call
                // plus i = 1 to 4. The loop stops earlier as soon as AddVertreter returns null.
                for (int i=1; address != null && i < 5; i++) {
                    
                    address = AddVertreter(address,ref refParty, i);                    
                }

                // Applies only when this entry is a Mandant. It attaches the Rechtsschutz,
                // Versicherung and unknown-party entries whose lUnterbeteiligte equals this
                // Mandant's lRangfolge. Entries whose address does not load are skipped.
                foreach (var rs in listAktenbeteiligete.Where(x => x.lBeteiligtenArt == RABeteiligtenArt.raBERSA || x.lBeteiligtenArt == RABeteiligtenArt.raBEVERSICHERUNG || x.lBeteiligtenArt == RABeteiligtenArt.raBEPARTEIUNBEKANNT)
                                    .Where(x => x.lUnterbeteiligte == aktenbeteiligter.lRangfolge && 
                                                aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.raBEMANDANT).ToList())
                {
                    var adrRs = _service.LoadAddress(rs.lAdressnummer.ToString());
                    if (adrRs != null) {
                        var p = new Party(_rechtsschutz)
                        {
                            Name = GetBezeichnung(rs, isNotarakte) + ": " + GetAddressString(adrRs, rs),
                            Margin = "20,0,0,0"
                        };

                        // Same margin rule as the other nested nodes: a node without contacts
                        // keeps a positive left margin, and a node with contact children gets
                        // "-1,0,0,0".
                        AddAnsprechpartner(adrRs, rs, ref p, "40,0,0,0");
                        if(p.Children.Count > 0) {
                            p.Margin = "-1,0,0,0";
                        }
                        party.Children.Add(p);

                    }
                }

                // raBEANWALT_3 entries linked to this Mandant by rank. They are shown with
                // sKennzeichen plus GetBezeichnung, and without their contacts.
                foreach (var bj in listAktenbeteiligete.Where(x => x.lBeteiligtenArt == RABeteiligtenArt.raBEANWALT_3)
                                    .Where(x => x.lUnterbeteiligte == aktenbeteiligter.lRangfolge && 
                                                aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.raBEMANDANT).ToList())
                {
                    var adrBj = _service.LoadAddress(bj.lAdressnummer.ToString());
                    if (adrBj != null) {
                        var p = new Party(_rechtsschutz)
                        {
                            Name = bj.sKennzeichen + GetBezeichnung(bj, isNotarakte) + ": " + GetAddressString(adrBj, bj),
                            Margin = "20,0,0,0"
                        };
                        party.Children.Add(p);
                    }
                }

                // raBEANWALT_2 entries linked to this Mandant by rank. The name is built directly
                // rather than through GetAddressString, so ", Ort" and " (Nr)" always appear, even
                // when empty, and sBetreffzeile1 is never added.
                foreach (var o in listAktenbeteiligete.Where(x => x.lBeteiligtenArt == RABeteiligtenArt.raBEANWALT_2)
                                    .Where(x => x.lUnterbeteiligte == aktenbeteiligter.lRangfolge && 
                                                aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.raBEMANDANT).ToList())
                {
                    var adrO = _service.LoadAddress(o.lAdressnummer.ToString());
                    if (adrO is not null) {
                        var rs = new Party(_rechtsschutz);                        
                        rs.Name = GetBezeichnung(o, isNotarakte) + ": " + adrO.Nach_Vorname + ", " + adrO.Ort + " (" + adrO.Nr + ")";
                        rs.Margin = "20,0,0,0";
                        party.Children.Add(rs);
                    }
                }

                // Applies only when this entry is a Gegner. It attaches the Untergegner and
                // Gegnervertreter entries whose lUnterbeteiligte equals this Gegner's lRangfolge,
                // each with its matching contacts.
                foreach (var ug in listAktenbeteiligete.Where(x => x.lBeteiligtenArt == RABeteiligtenArt.raBEUNTERGEGNER 
                                                                || x.lBeteiligtenArt == RABeteiligtenArt.raBEGEGNERVERTRETER)
                                    .Where(x => x.lUnterbeteiligte == aktenbeteiligter.lRangfolge && 
                                                aktenbeteiligter.lBeteiligtenArt == RABeteiligtenArt.raBEGEGNER).ToList())
                {
                    var adrUg = _service.LoadAddress(ug.lAdressnummer.ToString());
                    if (adrUg != null) {
                        var p = new Party(_untergegner_sonstige);

                        // Only these two kinds can reach this point, because of the filter above.
                        // Each gets its own name pattern.
                        switch(ug.lBeteiligtenArt) {
                            case RABeteiligtenArt.raBEGEGNERVERTRETER:
                                {
                                    p.Name = "Bevollmächtigter: " + GetAddressString(adrUg, ug);
                                    break;
                                }
                            case RABeteiligtenArt.raBEUNTERGEGNER:
                                {                                    
                                    p.Name = "UBG" + GetBezeichnung(ug, isNotarakte) + ": " + GetAddressString(adrUg, ug);
                                    break;
                                }
                        }

                        p.Margin = "20,0,0,0";
                        AddAnsprechpartner(adrUg, ug, ref p, "40,0,0,0");
                        if(p.Children.Count>0) {
                            p.Margin = "-1,0,0,0";
                        }
                        party.Children.Add(p);
                    }
                }

            }
            // Set even when no address was found, so every participant node has arrow icons for
            // its collapsed and expanded states.
            party.CollapsedIcon = _navigateRight;
            party.ExpandIcon = _navigateDown;

            // Leaf nodes get a 21-pixel left margin, the same value AddParticipant gives a single
            // added entry.
            if(party.Children.Count == 0) {
                party.Margin = "21,0,0,0";
            }


            return party;
        }

        /// <summary>
        /// Reads the representative list of an address and adds one "Vertreter" child per
        /// representative found, along with all of that representative's contacts. It returns the
        /// last listed representative's address to let the caller continue the chain, or null when
        /// the chain ends here.
        /// </summary>
        private static Adresse AddVertreter(Adresse adresse, ref Party party, int counter) 
        {

            // Only a Ver value starting with "A" is read. The rest is a comma-separated list of
            // address numbers, so for example "A12,34" gives "12" and "34".
            if (adresse.Ver != string.Empty && adresse.Ver.StartsWith("A")) {

                string[] split = adresse.Ver.Remove(0,1).Split(',');
                // i counts every list entry, including ones that fail to load. If the last entry
                // does not load, no address is returned and the caller's chain ends.
                int i = 1;
                foreach(var adr in split) {

                    var vertreter = _service.LoadAddress(adr);
                   
                    if(vertreter is not null && !string.IsNullOrEmpty(vertreter.Nr)) {
                        var p = new Party()
                        {
                            Name = "Vertreter: " + vertreter.Nach_Vorname + ", " + vertreter.Ort + " (" + vertreter.Nr + ")",                    
                            Margin = "20,0,0,0"
                        };

                        party.Children.Add(p);

                        // party always has a child at this point, so this check depends only on
                        // counter. From the second link of a chain on, the node that receives
                        // representatives gets a 10-pixel margin.
                        if(party.Children.Count > 0 && counter != 0) {
                            party.Margin = "10,0,0,0";
                        }

                        // Passing null for the participant disables the contact filter, so every
                        // contact of the representative is added.
                        AddAnsprechpartner(vertreter, null, ref p, "40,0,0,0");
                        
                        if(p.Children.Count > 0) {
                            p.Margin = "-1,0,0,0";
                        }

                        // For the last listed entry, party is moved to that representative's node
                        // and its address is returned. The caller's next call then adds that
                        // representative's own representatives one level deeper.
                        if (split.Count() == i) {
                            party = p;
                            return vertreter;
                        }
                        else {

                            // For an earlier entry, that representative's own chain is followed
                            // here, again for at most five calls. Because party is passed by ref,
                            // a nested call that reaches its last entry moves party. Later entries
                            // of this list then attach to that deeper node.
                            var a = AddVertreter(vertreter, ref party, 0);
                            
                            for (int j = 1; a != null && j < 5; a = AddVertreter(a, ref party, j), j++) {
                            }
                        }
                    }
                    i++;
                }
            }
           
            // Reached when Ver holds no list, when no entry loads, or when the last entry fails to
            // load.
            return null;
        }

        /// <summary>
        /// Adds the contacts of an address as children of party, each using the given margin. With
        /// a non-null participant, the selection rule is the same as in CreateParty, including 255
        /// matching every contact. With null, every contact is added. party is never reassigned
        /// here.
        /// </summary>
        private static void AddAnsprechpartner(Adresse adresse, clsAktenbeteiligter aktenbeteiligter, ref Party party, string margin)
        {
            foreach(clsAnsprechpartner ansprechParterner in adresse.colAnsprechpartner.Where(
                        x => aktenbeteiligter == null ? true : x.lAnsprechpartnerNr == aktenbeteiligter.lAnsprechpartnerNr || aktenbeteiligter.lAnsprechpartnerNr == 255 ||
                             aktenbeteiligter.AnsprechpartnerListe.Where(y => y.AnsprechpartnerNr == x.lAnsprechpartnerNr || y.AnsprechpartnerNr == 255).Count() > 0
                    )
                   )
            {
                if(ansprechParterner.lAdressnummer == 0) {
                    if(!string.IsNullOrEmpty(ansprechParterner.sAnsprechpartner)) {
                        var bp = new Party()
                        {                            
                            Name = "Ansprechpartner: " + ansprechParterner.sAnsprechpartner.Replace("Herrn ", "Herr "),
                            IconVisibility = Visibility.Hidden,
                            Margin = margin
                        };

                        party.Children.Add(bp);
                    }
                }
                else {
                    var newBrp = _service.LoadAddress(ansprechParterner.lAdressnummer.ToString());
                    var brp = new Party()
                    {
                        Name = "Ansprechpartner: " + (newBrp.Code + " " + newBrp.Vor_Nachname).Replace("Herrn ", "Herr "),
                        IconVisibility = Visibility.Hidden,
                        Margin = margin
                    };

                    party.Children.Add(brp);
                }
            }

        }

        /// <summary>
        /// Builds "Nach_Vorname, Ort, Betreffzeile (Nr)" and leaves out empty parts. For example,
        /// Nach_Vorname "X", an empty Ort, sBetreffzeile1 "B" and Nr "7" give "X, B (7)". A null
        /// participant skips the Betreffzeile.
        /// </summary>
        private static string GetAddressString(Adresse adr, clsAktenbeteiligter aktenbeteiligter) {

            var sb = new System.Text.StringBuilder();

            sb.Append(adr.Nach_Vorname);

            if(!string.IsNullOrEmpty(adr.Ort)) {
                sb.AppendFormat(", {0}", adr.Ort);
            }
            
            if(aktenbeteiligter != null && !string.IsNullOrEmpty(aktenbeteiligter.sBetreffzeile1)) {
                sb.AppendFormat(", {0}", aktenbeteiligter.sBetreffzeile1);
            }

            if(!string.IsNullOrEmpty(adr.Nr)) {
                sb.AppendFormat(" ({0})", adr.Nr);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Picks the node icon by kind. Kinds without a case, and raBEBEHOERDE-type kinds grouped
        /// under courts, get null.
        /// </summary>
        private static DrawingImage GetIcon(RABeteiligtenArt ba) {

            switch(ba) {
                case RABeteiligtenArt.raBEGEGNER:
                case RABeteiligtenArt.raBEGEGNERVERTRETER:
                case RABeteiligtenArt.raBEUNTERGEGNER:
                    {
                        return _gegner;
                    }
                case RABeteiligtenArt.raBEGERICHT:
                    {
                        return _gericht;
                    }
                case RABeteiligtenArt.raBEBRIEFPARTNER:
                case RABeteiligtenArt.raBEANWALT_2:
                    {
                        return _briefpartner;
                    }
                case RABeteiligtenArt.raBEMANDANT:
                case RABeteiligtenArt.raBEANWALT_3:
                    {
                        return _mandant;
                    }
                case RABeteiligtenArt.raBERSA:
                    {
                        return _rechtsschutz;
                    }
                default:
                    {
                        return null;
                    }

            }
        }

        /// <summary>
        /// Returns the short label shown after a prefix, in the form " (label)". It returns an
        /// empty string when sKennzeichen is empty or the code is not found in the chosen mask
        /// list. For three kinds it can instead return a fixed word without parentheses.
        /// </summary>
        private static string GetBezeichnung(clsAktenbeteiligter aktenbeteiligter, bool isNotarakte) {

            string sKuerzel = string.Empty;
            if (!string.IsNullOrEmpty(aktenbeteiligter.sKennzeichen))
            {
                var rmd = new RAclsMaskData();

                switch (aktenbeteiligter.lBeteiligtenArt)
                {

                    case RABeteiligtenArt.raBEMANDANT:
                        {
                            if (isNotarakte)
                            {
                                rmd.Maske = XPMasken.aEINSTNAKTEN;
                            }
                            else
                            {
                                rmd.Maske = XPMasken.aEINSTAKTEN;
                            }
                            break;
                        }
                    case RABeteiligtenArt.raBEGEGNER:
                        {
                            rmd.Maske = XPMasken.aEINSTGEGNER;
                            break;
                        }
                    case RABeteiligtenArt.raBEGEGNERVERTRETER:
                        {
                            // When the runtime value read with get_RADat(697) does not contain
                            // "I", this kind skips the mask lookup and returns its fixed label.
                            // The same check is used for raBERSA and raBEANWALT_2.
                            if (!RARuntime.Instance.get_RADat(697).Contains("I"))
                            {
                                return "Bevollmächtigter";
                            }
                            else
                            {
                                rmd.Maske = XPMasken.aEINSTGVERTRETER;
                            }
                            break;
                        }
                    case RABeteiligtenArt.raBERSA:
                        {
                            if (!RARuntime.Instance.get_RADat(697).Contains("I"))
                            {
                                return "Rechtsschutz";
                            }
                            else
                            {
                                rmd.Maske = XPMasken.aEINSTRSA;
                            }
                            break;
                        }
                    case RABeteiligtenArt.raBEANWALT_2:
                        {
                            if (!RARuntime.Instance.get_RADat(697).Contains("I"))
                            {
                                return "Korrespondenzanwalt";
                            }
                            else
                            {
                                rmd.Maske = XPMasken.aEINSTRSA;
                            }
                            break;
                        }
                    case RABeteiligtenArt.raBEUNTERGEGNER:
                        {
                            rmd.Maske = XPMasken.aEINSTGVERTRETER;
                            break;
                        }
                    case RABeteiligtenArt.raBEANWALT_3:
                        {
                            rmd.Maske = XPMasken.aEINSTRSA;
                            break;
                        }
                    case RABeteiligtenArt.raBEGERICHT:
                        {
                            rmd.Maske = XPMasken.aEINSTBEHOERDE;
                            break;
                        }
                    case RABeteiligtenArt.raBEBRIEFPARTNER:
                        {
                            if (isNotarakte)
                            {
                                rmd.Maske = XPMasken.aEINSTNOTAR;
                            }
                            else
                            {
                                rmd.Maske = XPMasken.aEINSTBRIEFPARTNER;
                            }
                            break;
                        }
                    case RABeteiligtenArt.raBEBENEFICIARY:
                        {
                            rmd.Maske = XPMasken.aEINSTBRIEFPARTNER;
                            break;
                        }
                    default:

                        break;
                }

                // Looks up the participant's sKennzeichen in the list of the mask selected above.
                // A negative index leaves sKuerzel empty.
                var idx = rmd.FindString(0, aktenbeteiligter.sKennzeichen);

                if (idx > -1)
                {

                    // The row is read with all its columns, and the flag is then put back to its
                    // earlier value.
                    var old = rmd.UseOnlyFirstCol;
                    if (old) { rmd.UseOnlyFirstCol = false; }

                    var str = rmd.List(idx);

                    if (old) { rmd.UseOnlyFirstCol = true; }

                    RARuntime.Instance.RASplitABC(ref str, ref sKuerzel, "\t");  // kz abschneiden

                    // The first split leaves the tab-separated remainder in sKuerzel. For kinds
                    // other than Mandant, Gegner and Gegnervertreter, a second split on that
                    // remainder runs before the result is used.
                    if (aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEMANDANT && 
                        aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEGEGNER &&
                        aktenbeteiligter.lBeteiligtenArt != RABeteiligtenArt.raBEGEGNERVERTRETER)
                    {
                        string sBez = string.Empty;
                        RARuntime.Instance.RASplitABC(ref sKuerzel, ref sBez, "\t"); // bezeichung bei Gegnervertretern abschneiden

                    }

                    // A non-empty result is wrapped so callers can insert it directly. For
                    // example, "K" becomes " (K)", and "M1" + " (K)" + ": " gives "M1 (K): ".
                    if (!string.IsNullOrEmpty(sKuerzel)) { sKuerzel = " (" + sKuerzel + ")"; }

                }

            }

            return sKuerzel;
        }

        /// <summary>
        /// Gets or sets the case file
        /// </summary>
        public DataProvider.Model.CaseFileM CaseFile {
            get {
                return (DataProvider.Model.CaseFileM)GetValue(CaseFileProperty);
            }
            set {
                SetValue(CaseFileProperty, (object)value);                
            }
        }

        /// <summary>
        /// Dependency-property wrapper with a default of "". Nothing shown here reads it.
        /// </summary>
        public string CaseFileNumber {
            get {                
                return (string)GetValue(CaseFileNumberProperty);
            }
            set {
                SetValue(CaseFileNumberProperty, value);
            }
        }

        public static readonly DependencyProperty CaseFileNumberProperty = DependencyProperty.Register(nameof(CaseFileNumber), typeof(string), typeof(RaPartyTree),
               new PropertyMetadata(""));

        /// <summary>
        /// Runs once the control template is applied, when the named template parts exist. It wires
        /// the expander visibility, sets single selection and registers the layout that shows
        /// Party.Name.
        /// </summary>
        public override void OnApplyTemplate() {

            base.OnApplyTemplate();

            // Only the first descendant named "ExpansionIndicator" is bound. Its Visibility
            // follows ShouldShowExpander on the Party of the nearest XamDataTreeNodeControl
            // ancestor: true gives Visible and false gives Collapsed.
            var row = Infragistics.Windows.Utilities.GetDescendantFromName(this, "ExpansionIndicator") as Infragistics.Controls.Primitives.ExpansionIndicator;

            if (row != null) {
                row.SetBinding(UIElement.VisibilityProperty, new System.Windows.Data.Binding("Node.Data.ShouldShowExpander") {

                    RelativeSource = new System.Windows.Data.RelativeSource(System.Windows.Data.RelativeSourceMode.FindAncestor, typeof(XamDataTreeNodeControl), 1),
                    Converter = new System.Windows.Controls.BooleanToVisibilityConverter()
                });
            }

            // Allows only one selected node at a time, which matches AddParticipant selecting just
            // the last node.
            SelectionSettings.NodeSelection = TreeSelectionType.Single;

            // Tells the tree to render objects of type Party by their Name, at every level of the
            // hierarchy.
            var nodeLayout = new NodeLayout()
            {
                Key = "beteiligtenLayout",
                TargetTypeName = "Party",
                DisplayMemberPath = "Name"
            };

            GlobalNodeLayouts.Add(nodeLayout);

        }

        #endregion methods

    }
}
