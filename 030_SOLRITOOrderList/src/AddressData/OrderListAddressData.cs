/*
 * Groups an order list's list number, drawing number and two addresses (company and delivery), and
 * converts them to and from XML. GetXMLValues writes the two numbers, then wraps each address's
 * own GetXMLValues output in a Company or Delivery element. SetXMLValues reverses this: it selects
 * those two elements and hands each one to the matching address's SetXMLValues. Both addresses
 * start as new Address instances, so they are non-null unless replaced through the internal
 * setters.
 */
using System;
using System.Text;
using System.Xml;
using SOLRITO.Contracts;
using SellaVia;
using SellaVia.Data;

namespace SOLRITO.OrderList.AddressData
{
    class OrderListAddressData : IOrderListAddressData, IDataXMLValues
    {
        #region Private Fields

        private IAddress company = new Address();

        private IAddress delivery = new Address();

        private string drawingNo = String.Empty;

        private string listNo = string.Empty;

        #endregion Private Fields



        #region Public Properties

        public IAddress Company
        {
            get { return this.company; }

            internal set { this.company = value; }
        }

        public IAddress Delivery
        {
            get { return this.delivery; }

            internal set { this.delivery = value; }
        }

        public string DrawingNo
        {
            get { return this.drawingNo; }

            internal set { this.drawingNo = value; }
        }

        public string ListNo
        {
            get { return this.listNo; }

            internal set { this.listNo = value; }
        }

        #endregion Public Properties


        #region Menthoden

        public OrderListAddressData()
        {
        }

        #endregion Menthoden


        #region Public Methods

        public string GetXMLValues()
        {
            var builder = new StringBuilder();

            builder.Append(XML.ValueString("ListNo", this.listNo));

            builder.Append(XML.ValueString("DrawingNo", this.drawingNo));

            builder.Append("<Company>");
            // An address that does not implement IDataXMLValues still gets an empty Company
            // element, so the wrapper is written in every case.
            IDataXMLValues iData = this.company as IDataXMLValues;

            if (iData != null)
            {
                builder.Append(iData.GetXMLValues());
            }

            builder.Append("</Company>");

            builder.Append("<Delivery>");
            iData = this.delivery as IDataXMLValues;

            if (iData != null)
            {
                builder.Append(iData.GetXMLValues());
            }

            builder.Append("</Delivery>");

            return builder.ToString();
        }

        public void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode != null)
            {
                // The numbers are read from the value attribute of their child elements, with
                // string.Empty as the fallback.
                this.listNo = XML.GetAttributes<string>(xmlNode.SelectSingleNode("ListNo"), "value",string.Empty);
                this.drawingNo = XML.GetAttributes<string>(xmlNode.SelectSingleNode("DrawingNo"), "value", string.Empty);

                // A missing Company or Delivery child leaves that address unchanged.
                var node = xmlNode.SelectSingleNode("Company");

                // The cast relies on company implementing IDataXMLValues, as the default Address
                // does; the same holds for delivery below.
                if (node != null)
                {
                    (this.company as IDataXMLValues).SetXMLValues(node);
                }

                node = xmlNode.SelectSingleNode("Delivery");

                if (node != null)
                {
                    (this.delivery as IDataXMLValues).SetXMLValues(node);
                }
            }
        }

        #endregion Public Methods
    }
}
