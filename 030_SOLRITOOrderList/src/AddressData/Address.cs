/*
 * Stores one contact (name, street, postal code, person, phone and fax) as strings and converts it
 * to and from XML. GetXMLValues builds a fragment by appending one XML.ValueString piece per
 * field. SetXMLValues reads the same six element names back from the children of a node. The two
 * methods share only the private fields, which all start as String.Empty. Because the setters are
 * internal, code outside the assembly fills the object only through SetXMLValues.
 */
using System;
using System.Text;
using System.Xml;
using SOLRITO.Contracts;
using SellaVia;
using SellaVia.Data;

namespace SOLRITO.OrderList.AddressData
{
    class Address : IAddress, IDataXMLValues
    {
        #region Private Fields

        private string fax = String.Empty;

        private string name = String.Empty;

        private string person = String.Empty;

        private string phone = String.Empty;

        private string postalCode = String.Empty;

        private string street = String.Empty;

        #endregion Private Fields



        #region Public Properties


        public string Fax
        {
            get { return this.fax; }

            internal set { this.fax = value; }
        }

        public string Name
        {
            get { return this.name; }

            internal set { this.name = value; }
        }

        public string Person
        {
            get { return this.person; }

            internal set { this.person = value; }
        }

        public string Phone
        {
            get { return this.phone; }

            internal set { this.phone = value; }
        }

        public string PostalCode
        {
            get { return this.postalCode; }

            internal set { this.postalCode = value; }
        }

        public string Street
        {
            get { return this.street; }

            internal set { this.street = value; }
        }

        #endregion Public Properties


        #region Konstruktoren

        public Address()
        {
        }

        #endregion Konstruktoren


        #region Public Methods

        /// <summary>
        /// Fields are appended in the fixed order Name, Street, PostalCode, Person, Phone, Fax.
        /// Each element name must match the one SetXMLValues selects, or that value is not found
        /// when the fragment is read back.
        /// </summary>
        public string GetXMLValues()
        {
            StringBuilder builder = new StringBuilder();

            builder.Append(XML.ValueString("Name", this.name));

            builder.Append(XML.ValueString("Street", this.street));

            builder.Append(XML.ValueString("PostalCode", this.postalCode));

            builder.Append(XML.ValueString("Person", this.person));

            builder.Append(XML.ValueString("Phone", this.phone));

            builder.Append(XML.ValueString("Fax", this.fax));

            return builder.ToString();
        }

        public void SetXMLValues(XmlNode xmlNode)
        {
            // A null node leaves every field as it was instead of clearing it.
            if (xmlNode != null)
            {
                // Each child is looked up by name, so element order in the input does not matter.
                // string.Empty is passed to XML.GetAttributes as the fallback for a value that is
                // not read.
                this.name = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Name"), "value", string.Empty);
                this.street = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Street"), "value", string.Empty);
                this.postalCode = XML.GetAttributes<string>(xmlNode.SelectSingleNode("PostalCode"), "value", string.Empty);
                this.person = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Person"), "value", string.Empty);
                this.phone = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Phone"), "value", string.Empty);
                this.fax = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Fax"), "value", string.Empty);
            }
        }

        #endregion Public Methods
    }
}
