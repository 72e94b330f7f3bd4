/*
 * A settable validation message whose ordering looks only at ID and ignores the text, type and
 * property names.
 */
using SOLRITO.Contracts;
using System;

namespace SOLRITO.DependencyRules {
    public class ValidationMessage : IValidationMessage, IComparable<IValidationMessage> {
        public ValidationMessage() {}
        public string DepencyProperty { get;  set; }
        public int ID { get;  set; }
        public string PropertyName { get;  set; }
        public string Text { get;  set; }
        public EValidationType Type { get;  set; }

        /// <summary>
        /// Sorts ascending by ID, so messages with equal IDs compare as 0 even when their texts
        /// differ.
        /// </summary>
        public int CompareTo(IValidationMessage other) {
            return ID.CompareTo(other.ID);
        }
    }
}
