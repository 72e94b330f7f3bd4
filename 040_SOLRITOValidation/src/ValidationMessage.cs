/*
 * Holds one validation result (an ID, a validation type, text and optional property names), with
 * values set only through its constructors; two messages count as equal when their type, numeric
 * ID and text match, and they sort by numeric ID.
 */
using System;
using SOLRITO.Contracts;

namespace SOLRITO.Validation
{
    internal struct ValidationMessage : IValidationMessage, IComparable<IValidationMessage>
    {
        /// <summary>
        /// The call to this() gives every auto-property its default before the three given values
        /// are set, so PropertyName and DepencyProperty stay null on this path.
        /// </summary>
        public ValidationMessage(EValidationMessageID id, EValidationType type, string message) : this()
        {
            this.ValidationID = id;
            this.Type = type;
            this.Text = message;
        }
        public ValidationMessage(EValidationMessageID id, EValidationType type, string message, string propertyName, string depencyProperty) : this(id, type, message)
        {
            this.PropertyName = propertyName;
            this.DepencyProperty = depencyProperty;
        }

        /// <summary>
        /// The enum's underlying number, which Equals and CompareTo use.
        /// </summary>
        public int ID => (int)this.ValidationID;
        public EValidationType Type { get; private set; }
        public string Text { get; private set; }
        public string DepencyProperty { get; private set; }
        public string PropertyName { get; private set; }
        public EValidationMessageID ValidationID { get; private set; }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as IValidationMessage);
        }

        /// <summary>
        /// PropertyName and DepencyProperty are ignored, so messages differing only there are
        /// equal; string.Equals compares text ordinally and treats two null texts as equal.
        /// </summary>
        public bool Equals(IValidationMessage obj)
        {
            return obj != null 
                && this.Type == obj.Type
                && this.ID == obj.ID
                && string.Equals(this.Text, obj.Text);
        }

        /// <summary>
        /// Only ID is compared, so messages with the same ID but different text sort as equal.
        /// </summary>
        public int CompareTo(IValidationMessage other)
        {
            return this.ID.CompareTo(other.ID);
        }
    }
}
