/*
 * Tests the order list service: address data read from an ORDERLIST element is saved with the
 * project and restored when it is loaded. Show builds one row per HDB-Z marking and position,
 * counting pieces times the position count and adding a clamping-bracket accessory to each row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Math;
using Xunit;

namespace SOLRITO.OrderList.Tests
{
    public class OrderListTests
    {
        /// <summary>
        /// The shared service instance, whose address and rows persist between tests.
        /// </summary>
        private static IOrderListService Service => (IOrderListService)ApplicationServices.GetInstance().GetService(typeof(IOrderListService));

        private static HdbData Data => (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;

        [Fact]
        public void AddressIsSavedInTheProjectFileAndReadBack()
        {
            var doc = new XmlDocument();
            // Each field is a value attribute; company and delivery data are nested elements.
            doc.LoadXml("<DOCUMENT><ORDERLIST><ListNo value=\"L-7\"/><DrawingNo value=\"D-12\"/>"
                + "<Company><Name value=\"Bau AG\"/><Street value=\"Ring 1\"/></Company><Delivery><Person value=\"Meier\"/></Delivery></ORDERLIST></DOCUMENT>");
            Service.ReadXML(doc);
            Data.Clear();
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".hdb");
            Data.Save(file);

            // A document without ORDERLIST resets the address, with ListNo as an empty string.
            doc.LoadXml("<DOCUMENT/>");
            Service.ReadXML(doc);
            // Confirms the reset, so the later values can only come from the file.
            Assert.Equal("", Service.AddressData.ListNo);

            // Loading the project brings the address back, which shows it is stored in the .hdb
            // file.
            Data.Load(file);
            Assert.Equal("L-7", Service.AddressData.ListNo);
            Assert.Equal("D-12", Service.AddressData.DrawingNo);
            Assert.Equal("Ring 1", Service.AddressData.Company.Street);
            Assert.Equal("Meier", Service.AddressData.Delivery.Person);
        }

        [Fact]
        public void ShowListsEachMarkingOncePerPositionWithItsClampingBrackets()
        {
            var position = new HDBPosition { Text = "P1" };
            position.Common.Count = 5;
            position.Arrangement.Art = HDBArt.HDB;
            // Two "HDB-Z A" at 0 and 180 degrees against one "HDB-Z B", so rows have to group by
            // marking regardless of angle.
            position.CAD.HdbZPositions = new List<ISimpleHDBZPosition>
            {
                ProductFactory.CreateHdbZPosition(new Vector2D(0, 0), 0, "HDB-Z B"),
                ProductFactory.CreateHdbZPosition(new Vector2D(0, 0), 90, "HDB-Z A"),
                ProductFactory.CreateHdbZPosition(new Vector2D(0, 0), 180, "HDB-Z A"),
            };
            // The project holds only this position before Show reads it.
            Data.Clear();
            Data.RootComponent.List.Add(position);

            // Show accepts null as its argument and fills Elements.
            Service.Show(null);

            var rows = Service.Elements;
            // Rows are ordered by marking, A before B, not by input order.
            Assert.Equal(new[] { "HDB-Z A", "HDB-Z B" }, rows.Select(r => r.Marking));
            // The pieces are multiplied by the position count of 5: 2 x 5 = 10 and 1 x 5 = 5.
            Assert.Equal(new[] { 10, 5 }, rows.Select(r => r.Count));
            Assert.All(rows, r => Assert.Equal("P1", r.Position));
            // 1.5 brackets a piece, rounded down to an even number: 15 -> 14, 7 -> 6.
            Assert.Equal(new[] { 14, 6 }, rows.Select(r => ((IAccessoryClampingBracket)r.Accessories.Single()).Count));
        }
    }
}
