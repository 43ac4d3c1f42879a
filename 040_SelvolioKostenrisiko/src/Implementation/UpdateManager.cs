using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.ComponentModel;

namespace Selvolio.Kostenrisiko.Implementation
{
    /// <summary>
    /// Manages updates triggered by notify property changes
    /// that can be connected to each other over an interconnection
    /// between input and output (sub-)properties that affects
    /// the number of members/properties and the order of notifications.
    /// </summary>
    /*
     Updating the manager needs minimal effort, as a flag
     approach is used. When an input is updated, the flag
     is set for all possibly affected handler (outputs).
     Not tested flags will not trigger an update. Each handler
     is updated as long as flags of the handlers (chain)
     are set.
    */
    internal class UpdateManager
    {
        #region Fields (4)  

        /// <summary>
        /// Sorting by ascending depth makes handlers run before the handlers that consume their
        /// outputs.
        /// </summary>
        private static readonly IComparer<UpdateNode> _nodeComparer = Comparer<UpdateNode>.Create((x, y) => x.Depth - y.Depth);

        /// <summary>
        /// Marks a run in progress so that nested or concurrent triggers only set flags and the
        /// current loop handles them.
        /// </summary>
        private bool _updateActive;

        private const bool _useDebugOut = false;

        /// <summary>
        /// The handlers to manage
        /// </summary>
        private List<UpdateNode> _updateNodes = new List<UpdateNode>();

        #endregion Fields


        #region Constructors (2)  

        public UpdateManager()
        {
        }

        public UpdateManager(IEnumerable<UpdateHandler> updateHandlers)
            : this()
        {
            foreach (UpdateHandler handler in updateHandlers)
            {
                AddHandler(handler);
            }
        }

        #endregion Constructors

        #region Methods (7)

        // Public Methods (4)  
        /// <summary>
        /// Registers the specified update handler.
        /// </summary>
        /// <param name="handler">The handler.</param>
        public void AddHandler(UpdateHandler handler)
        {
            if (handler == null)
            {
                throw new ArgumentNullException("handler");
            }

            UpdateNode newNode = new UpdateNode(handler);

            foreach (UpdateNode existingUpdateNode in _updateNodes)
            {
                // Links the new node to each existing node in whichever direction their inputs and
                // outputs connect, which may raise depths.
                newNode.Connect(existingUpdateNode);
            }

            _updateNodes.Add(newNode);
            // Sort again because connecting can raise the depth of existing nodes, not only the
            // new one.
            _updateNodes.Sort(_nodeComparer);
        }

        /// <summary>
        /// Identifies a multiple update requests of the same property. 
        /// Even in case of no loop existing this is not desired, as it might updated by loop calls.
        /// </summary>
        /// <returns>True if no property is traversed by multiple update decks, false otherwise.</returns>
        internal bool IsEachPropSetOnlyOnceToUpdate()
        {
            Dictionary<INotifyPropertyChanged, HashSet<string>> visited = new Dictionary<INotifyPropertyChanged, HashSet<string>>();

            // Returns false as soon as any two handlers declare the same output property on the
            // same source.
            foreach (IDictionary<INotifyPropertyChanged, List<string>> x in _updateNodes.Select(node => node.UpdateHandler.Outputs))
            {
                foreach (KeyValuePair<INotifyPropertyChanged, List<string>> y in x)
                {
                    foreach (string z in y.Value)
                    {
                        if (!visited.ContainsKey(y.Key))
                        {
                            visited[y.Key] = new HashSet<string>();
                        }

                        if (!visited[y.Key].Add(z))
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Performs the update of all flagged property chains over the handlers.
        /// </summary>
        /// <param name="notifyPropertyChanged">The notify property changed object.</param>
        /// <param name="property">The property.</param>
        public void PerformUpdates(INotifyPropertyChanged notifyPropertyChanged, string property)
        {
            if (notifyPropertyChanged == null)
            {
                throw new ArgumentNullException("notifyPropertyChanged");
            }

            if (string.IsNullOrWhiteSpace(property))
            {
                throw new ArgumentException("message", "property");
            }

            // Generate flags for property change
            foreach (UpdateNode node in _updateNodes.Where(node => node.UpdateHandler.IsFunctionOf(notifyPropertyChanged, property)))
            {
                // Flags only the handlers that read this exact property; dependent handlers get
                // flagged later through PropertyChanged events raised by their inputs' actions.
                node.NeedsUpdate = true;
            }


            // Check (start) updateHandling
            bool handle = false;
            // Only the first caller drives the loop; reentrant calls from inside an action return
            // at once after flagging.
            lock (_activeHandlerLock)
            {
                if (!_updateActive)
                {
                    handle = true;
                    _updateActive = true;
                }
            }

            if (handle)
            {
                WorkUpdateHandler();
            }
        }

        /// <summary>
        /// Performs the complete update of all by flagged property chains over the handlers.
        /// </summary>
        public void PerformCompleteUpdate()
        {
            bool performUpdate = false;
            lock (_activeHandlerLock)
            {
                // Generate flags for property change
                foreach (UpdateNode node in _updateNodes)
                {
                    node.NeedsUpdate = true;
                }


                // Check (start) updateHandling
                if (!_updateActive)
                {
                    performUpdate = true;
                    _updateActive = true;
                }
            }

            if (performUpdate)
            {
                WorkUpdateHandler();
            }
        }

        // Private Methods (3) 

        /// <summary>
        /// Handles the next update step.
        /// </summary>
        private void WorkUpdateHandler()
        {
            // Each pass picks the shallowest flagged node again, so nodes flagged during an action
            // still run in depth order.
            while (true)
            {
                UpdateNode node;
                lock (_activeHandlerLock)
                {
                    node = GetNextNodeToHandle();
                    if (node == null)
                    {
                        _updateActive = false;
                        break;
                    }

                    // The flag is cleared before the action runs, so an action that changes its
                    // own inputs flags itself again and may loop.
                    node.NeedsUpdate = false;
                }

                // Runs outside the lock so the action can call PerformUpdates again without
                // blocking.
                node.UpdateHandler.Action();
            }
        }

        /// <summary>
        /// Gets the next node that is flagged to perform an update.
        /// </summary>
        /// <returns>
        /// An node that has to be updated or null if nothing is to do.
        /// </returns>
        private UpdateNode GetNextNodeToHandle()
        {
            // The list is sorted by depth, so the first flagged node is the shallowest one.
            return _updateNodes.FirstOrDefault(n => n.NeedsUpdate);
        }

        /// <summary>
        /// simple recursive implementation to get all children and children's children of a node
        /// </summary>
        /// <param name="node">the node to get all children and children's children for</param>
        /// <returns></returns>
        private IEnumerable<UpdateNode> GetAllChildren(UpdateNode node)
        {
            IEnumerable<UpdateNode> childNodes = node.OutputNodes.SelectMany(child => GetAllChildren(child));
            // Distinct removes nodes reached by more than one path; a cycle in the graph would
            // recurse without end.
            return node.OutputNodes.Concat(childNodes).Distinct();
        }

        class UpdateNode
        {
            #region Fields (1)

            private int _depth;

            #endregion Fields


            #region Properties (4)

            public bool NeedsUpdate { get; set; }

            public HashSet<UpdateNode> InputNodes { get; } = new HashSet<UpdateNode>();

            public HashSet<UpdateNode> OutputNodes { get; } = new HashSet<UpdateNode>();

            public UpdateHandler UpdateHandler { get; }

            #endregion Properties

            #region Constructors (1)

            public UpdateNode(UpdateHandler updateHandler)
            {
                UpdateHandler = updateHandler ?? throw new ArgumentNullException("updateHandler");
            }

            #endregion Constructors

            #region Methods (5)  

            /// <summary>
            /// Connects this with another node.
            /// </summary>
            /// <param name="other">The other node.</param>
            public void Connect(UpdateNode other)
            {
                // Only one direction is linked; if both handlers feed each other, only the first
                // branch applies.
                if (UpdateHandler.FollowsDirectlyOn(other.UpdateHandler))
                {
                    AddInputNode(other);
                    other.AddOutputNode(this);
                }
                else if (other.UpdateHandler.FollowsDirectlyOn(UpdateHandler))
                {
                    AddOutputNode(other);
                    other.AddInputNode(this);
                }
            }

            /// <summary>
            /// Adds the input node.
            /// </summary>
            /// <param name="node">The node.</param>
            public void AddInputNode(UpdateNode node)
            {
                InputNodes.Add(node);
                // Keeps the depth of each node above all of its inputs, e.g. input depth 2 makes
                // this node depth 3.
                if (Depth <= node.Depth)
                {
                    Depth = node.Depth + 1;
                }
            }

            /// <summary>
            /// Adds the output node.
            /// </summary>
            /// <param name="node">The node.</param>
            public void AddOutputNode(UpdateNode node)
            {
                OutputNodes.Add(node);
                if (node.Depth <= Depth)
                {
                    node.Depth = Depth + 1;
                }
            }

            /// <summary>
            /// Gets or sets the depth in the update cycle.
            /// </summary>
            /// <value>
            /// The depth.
            /// </value>
            public int Depth
            {
                get
                {
                    return _depth;
                }
                private set
                {
                    // Raising the depth pushes every output that is not already deeper to depth +
                    // 1, recursively; a cycle would never end.
                    if (value != _depth)
                    {
                        _depth = value;

                        // update the depth on all connected nodes:
                        foreach (UpdateNode node in OutputNodes.Where(n => n.Depth <= _depth))
                        {
                            node.Depth = _depth + 1;
                        }
                    }
                }
            }

            private void RefreshDepth()
            {
                // Throws InvalidOperationException when there are no input nodes, because Max has
                // nothing to work on.
                Depth = InputNodes.Max(node => node.Depth) + 1;
            }

            /// <summary>
            /// Gets the depth in the update cycle.
            /// </summary>
            /// <returns>
            /// The depth.
            /// </returns>
            public int GetDepth()
            {
                // Recomputed from inputs each time; nodes with no inputs have depth 0.
                if (!InputNodes.Any())
                {
                    return 0;
                }
                return this.InputNodes.Max(node => node.GetDepth()) + 1;
            }
            #endregion Methods
        }

        #region Debug-Write (1)

        [Conditional("DEBUG")]
        private static void DebugOut(string str)
        {
            // Output happens only in DEBUG builds and only when _useDebugOut is true.
            if (_useDebugOut)
            {
                Debug.Write(str);
            }
        }

        #endregion Debug-Write Region

        #region Threading (2) 

        object _activeHandlerLock = new object();
        object _needUpdateLock = new object();

        #endregion Threading Region

        #endregion Methods
    }
}
