using Selvolio.Kostenrisiko.Data;
using System;
using System.Collections.Generic;

using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Selvolio.Kostenrisiko.Implementation
{
    /// <summary>
    /// Handles access to classes that couple notification and update handling.
    /// </summary>
    public class NotificationHandler
    {
        #region Fields (2)

        /// <summary>
        /// Keyed by source, then property name; every predicate in the list must accept the new
        /// value or the change is cancelled.
        /// </summary>
        private Dictionary<IBeforePropertyChanging, Dictionary<string, List<Predicate<object>>>> _validators =
                new Dictionary<IBeforePropertyChanging, Dictionary<string, List<Predicate<object>>>>();

        private UpdateManager _updateManager = new UpdateManager();

        #endregion Fields

        #region Properties (2)

        /// <summary>
        /// Gets or sets a value indicating whether the update of all handler is activated.
        /// </summary>
        /// <returns>True if all handler are supposed to be updated, false if the handler shall be passive.</returns>
        public bool IsUpdatingEnabled { get; set; } = true;

        /// <summary>
        /// Gets or sets a value indicating whether validations added to the handler are active.
        /// </summary>
        public bool IsValidationEnabled { get; set; } = true;

        #endregion Properties

        #region Methods (8)

        // Public Methods (4) 

        /// <summary>
        /// Activates all handler once.
        /// </summary>
        /// <remarks>
        /// All handler are supposed to be activated on direct calls, only.
        /// If used, ensure that no handler is called during validations 
        /// and update activations of other handler. This can cause
        /// instable behaviours of the overall notification.
        /// </remarks>
        public void UpdateAll()
        {
            // Flags every handler, then runs them in depth order; a call arriving while updates
            // are already running only adds flags to that run.
            _updateManager.PerformCompleteUpdate();
        }

        /// <summary>  
        /// Assigns an update handler.
        /// </summary>
        /// <param name="updateHandler">Update handler.</param>
        internal void AddUpdateHandler(UpdateHandler updateHandler)
        {
            // Removing before adding keeps one subscription per source, so registering several
            // handlers on the same source does not trigger updates twice.
            foreach (INotifyPropertyChanged x in updateHandler.Inputs.Keys)
            {
                // Want to receive a message on input properties to update the handler
                x.PropertyChanged -= NotifyPropertyChanged_PropertyChanged;
                x.PropertyChanged += NotifyPropertyChanged_PropertyChanged;
            }

            // This is an input and shall have its update trigger on change
            _updateManager.AddHandler(updateHandler);
        }

        /// <summary>
        /// Add an handler that calls an action to update a set of properties (outputs) by a set of input properties
        /// </summary>
        /// <param name="action">Action that will update output properties</param>
        /// <param name="inputs">Dictionary with datasources as key and a list of  property names as values</param>
        /// <param name="outputs">Dictionary with datasources as key and a list of property names as values</param>
        public void AddUpdateHandler(Action action, IDictionary<INotifyPropertyChanged, List<string>> inputs, IDictionary<INotifyPropertyChanged, List<string>> outputs)
        {
            // The UpdateHandler constructor throws on null action, null inputs, null outputs, or
            // empty or blank property lists.
            AddUpdateHandler(new UpdateHandler(action, inputs, outputs));
        }

        /// <summary>
        /// Adds a validation to a property.
        /// </summary>
        /// <param name="beforePropertyChanging">The source of the properties.</param>
        /// <param name="validation">The validation.</param>
        /// <param name="properties">List of properties whose property changed events are subject to be denied.</param>
        public void AddValidationHandler(IBeforePropertyChanging beforePropertyChanging, Predicate<object> validation, params string[] properties)
        {
            // Unsubscribing first prevents duplicate event handlers when several validations
            // target the same source.
            beforePropertyChanging.BeforePropertyChanging -= BeforePropertyChanging_BeforePropertyChanging;
            beforePropertyChanging.BeforePropertyChanging += BeforePropertyChanging_BeforePropertyChanging;

            // The same predicate is added to each named property; calling this twice with the same
            // predicate stores it twice, and both copies are run.
            foreach (string x in properties)
            {
                if (!_validators.ContainsKey(beforePropertyChanging))
                {
                    _validators[beforePropertyChanging] = new Dictionary<string, List<Predicate<object>>>();
                }

                if (!_validators[beforePropertyChanging].ContainsKey(x))
                {
                    _validators[beforePropertyChanging][x] = new List<Predicate<object>>();
                }

                _validators[beforePropertyChanging][x].Add(validation);
            }
        }

        // Internal Methods (1) 

        /// <summary>
        /// Identifies a multiple update requests of the same property. 
        /// Even in case of no loop existing this is not desired, as it might updated by loop calls.
        /// </summary>
        /// <returns>True if no property is traversed by multiple update decks, false otherwise.</returns>
        internal bool IsEachPropSetOnlyOnceToUpdate()
        {
            return _updateManager.IsEachPropSetOnlyOnceToUpdate();
        }

        // Private Methods (2) 

        /// <summary>
        /// Validation handling
        /// </summary>
        private void BeforePropertyChanging_BeforePropertyChanging(object sender, BeforePropertyChangingEventArgs e)
        {
            // A sender that is not registered, or a property without validators, passes unchecked.
            Dictionary<string, List<Predicate<object>>> validatingProperties;
            List<Predicate<object>> validations;

            // The as-cast yields null for other senders, and Dictionary.TryGetValue throws
            // ArgumentNullException on a null key.
            if (_validators.TryGetValue(sender as IBeforePropertyChanging, out validatingProperties) && validatingProperties.TryGetValue(e.PropertyName, out validations))
            {
                // All predicates run even after one fails; any single failure cancels the change,
                // and no predicate can undo that.
                validations.ForEach(isValid =>
                {
                    if (!isValid(e.NewValue))
                    {
                        // No change
                        e.Cancel = true;
                    }
                });
            }
        }

        /// <summary>
        /// Update handling
        /// </summary>
        private void NotifyPropertyChanged_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // When disabled, changes are dropped rather than queued; UpdateAll is needed
            // afterwards to bring outputs back in line.
            if (IsUpdatingEnabled)
            {
                INotifyPropertyChanged theNotifyPropertyChanged = sender as INotifyPropertyChanged;

                if (theNotifyPropertyChanged != null)
                {
                    // Runs synchronously on the thread that raised PropertyChanged; outputs set by
                    // actions raise this event again and can flag more handlers.
                    _updateManager.PerformUpdates(theNotifyPropertyChanged, e.PropertyName);
                }
            }
        }

        #endregion Methods
    }
}
