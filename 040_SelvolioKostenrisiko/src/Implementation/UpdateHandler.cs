using Selvolio.Kostenrisiko.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
// This file contains implementations that shall not be used outside of ths assembly

namespace Selvolio.Kostenrisiko.Implementation
{
    /// <summary>
    /// Encapsulates information about an action described by source properties
    /// and the resulting target properties which are changed during execution.
    /// </summary>
    internal class UpdateHandler
    {
        #region Properties (3)  

        public Action Action { get; }

        public IDictionary<INotifyPropertyChanged, List<string>> Inputs { get; }

        public IDictionary<INotifyPropertyChanged, List<string>> Outputs { get; }

        #endregion Properties

        #region Constructors (1)  

        public UpdateHandler(Action action, IDictionary<INotifyPropertyChanged, List<string>> inputs, IDictionary<INotifyPropertyChanged, List<string>> outputs)
        {
            // Inputs is used before its null check, so null inputs throw NullReferenceException
            // rather than ArgumentNullException.
            if (inputs.Values.Any(list => list == null || !list.Any() || list.Any(prop => string.IsNullOrWhiteSpace(prop))))
            {
                throw new ArgumentException("inputs contains empty entries.");
            }

            // Outputs may skip this check only to reach the null throw below; a handler with no
            // outputs needs an empty dictionary.
            if (outputs != null)
            {
                if (outputs.Values.Any(list => list == null || !list.Any() || list.Any(prop => string.IsNullOrWhiteSpace(prop))))
                {
                    throw new ArgumentException("outputs contains empty entries.");
                }
            }

            Action = action ?? throw new ArgumentNullException("action");
            Inputs = inputs ?? throw new ArgumentNullException("inputs");
            Outputs = outputs ?? throw new ArgumentNullException("outputs");
        }

        #endregion Constructors

        #region Methods (3)  

        /// <summary>
        /// Determines whether this instance contains a certain property
        /// determined by a notification source and the property name.
        /// </summary>
        /// <param name="notifyPropertyChanged">The source of the property.</param>
        /// <param name="property">The name of the property.</param>
        /// <returns>
        /// <c>True</c> if this instance contains the specified property; false otherwise.
        /// </returns>
        public bool IsFunctionOf(INotifyPropertyChanged notifyPropertyChanged, string property)
        {
            List<string> inputProperties;
            // Matching is by source reference and exact, case-sensitive property name.
            return Inputs.TryGetValue(notifyPropertyChanged, out inputProperties) && inputProperties.Contains(property);
        }

        /// <summary>
        /// Determines if this instance directly follows another handler
        /// meaning there is a connecting property over the input/output
        /// relationship
        /// </summary>
        /// <param name="other">The handler configuartion to test against.</param>
        /// <returns>
        /// <c>True</c> if this instance is function of <paramref name="other"/>.
        /// </returns>
        public bool FollowsDirectlyOn(UpdateHandler other)
        {
            // True when any property written by other is read by this handler, which makes this
            // handler run after other.
            foreach (INotifyPropertyChanged outputNotifyPropertychanged in other.Outputs.Keys)
            {
                List<string> properties;
                if (Inputs.TryGetValue(outputNotifyPropertychanged, out properties) && properties.Any(p => other.Outputs[outputNotifyPropertychanged].Contains(p)))
                {
                    // An input has a connected output of the other configuration
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns a string that represents the current configuration.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String"/> that represents the current configuration.
        /// </returns>
        public override string ToString()
        {
            // Lists only the source objects, not the property names.
            return string.Format("{0} ([{1}] -> [{2}])", Action.Method, string.Join(", ", Inputs.Keys), string.Join(", ", Outputs.Keys));
        }

        #endregion Methods
    }
}
