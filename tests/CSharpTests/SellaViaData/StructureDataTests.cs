/*
 * Exercises a structure data tree of components and positions through its public surface. It
 * covers saving to an XML file and loading back, change tracking, adding and replacing copies in
 * the current component, and vetoed selection changes. It also covers import through a file
 * converter, restoration files, and numbering of new positions. Build gives most tests the same
 * small tree: a component "Floor 1" holding position P1 with a user, and position P2 beside it at
 * the root. TestPosition adds a Load value to the stored XML, so the round trip shows that fields
 * of derived classes survive.
 */
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using SellaVia.Data;
using Xunit;

namespace CSharpTests.SellaViaData
{
    public class StructureDataTests
    {
        /// <summary>
        /// Concrete data class for these tests; the base takes this assembly and a name, and the
        /// default file extension HDB is set in the constructor, before any Save or Load can use
        /// it.
        /// </summary>
        private sealed class TestData : StructureData
        {
            public TestData() : base(typeof(TestData).Assembly, "SellaViaDataTests")
            {
                DefaultFileExtension = "HDB";
            }
        }

        private sealed class TestPosition : StructurePosition
        {
            public double Load { get; set; }

            /// <summary>
            /// Appends a Load element after the base values; the invariant culture writes 250.5
            /// with a point on every machine, and SetXMLValues parses with the same culture, so a
            /// comma decimal separator on the machine cannot break the round trip.
            /// </summary>
            public override string GetXMLValues()
            {
                return base.GetXMLValues() + "<Load value=\"" + Load.ToString(CultureInfo.InvariantCulture) + "\"/>";
            }

            public override void SetXMLValues(XmlNode xmlNode)
            {
                base.SetXMLValues(xmlNode);
                // Expects the Load child that GetXMLValues writes; a node without it throws here,
                // which is why the Converter's fixed markup includes one.
                Load = double.Parse(xmlNode.SelectSingleNode("Load").Attributes["value"].Value, CultureInfo.InvariantCulture);
            }
        }

        private sealed class Converter : IFileXMLConverter
        {
            public string OuterXml { get; private set; }

            public bool Load(string fileName)
            {
                // Builds the same document whatever the file holds: one component with one
                // TestPosition whose Text is the whole file text and whose Load is 1; returning
                // true reports success.
                OuterXml = "<DOCUMENT><DATA><StructureComponent Text=\"\"><Elements><TestPosition Text=\"" + File.ReadAllText(fileName) + "\"><Load value=\"1\"/></TestPosition></Elements></StructureComponent></DATA></DOCUMENT>";
                return true;
            }
        }

        private static TestData Build()
        {
            var data = new TestData();
            // Angle brackets and an ampersand in the project text check that saving escapes them;
            // written unescaped, the file would not parse on Load.
            data.Project.Text = "Office <A & B>";
            var floor = new StructureComponent { Text = "Floor 1", Comment = "north" };
            // P1 carries a non-default status and a user so the round trip can check both; P2 gets
            // neither, which checks that a position without a user reads back with a null User.
            floor.List.Add(new TestPosition { Text = "P1", Load = 250.5, Status = PositionStatus.Overworked, User = new SellaVia.UserInfo.User { VersionPositionSaved = "1.2.3.4", HasPlusTools = true } });
            data.AddElement(floor, false);
            data.AddElement(new TestPosition { Text = "P2", Load = 10 }, false);
            return data;
        }

        [Fact]
        public void TreeIsWrittenAndReadBack()
        {
            string file = Path.Combine(Path.GetTempPath(), "svdata_roundtrip.hdb");
            string appended = null;
            var data = Build();
            // The delegate supplies an extra fragment for Save to write; the reader's
            // ReadAppendXMLString receives the loaded document and takes the value back out of the
            // Options element under its root.
            data.AppendXMLString = () => "<Options value=\"x\"/>";
            data.Save(file);

            var read = new TestData();
            // The reader gets the same append delegate, so both objects are set up alike when
            // their GetXML output is compared at the end.
            read.AppendXMLString = data.AppendXMLString;
            read.ReadAppendXMLString = doc => appended = doc.DocumentElement.SelectSingleNode("Options").Attributes["value"].Value;
            read.Load(file);
            File.Delete(file);

            Assert.Equal("Office <A & B>", read.Project.Text);
            var floor = Assert.IsType<StructureComponent>(read.RootComponent.List[0]);
            Assert.Equal("north", floor.Comment);
            var p1 = Assert.IsType<TestPosition>(floor.List.Single());
            Assert.Same(floor, p1.Parent);
            Assert.Equal(250.5, p1.Load);
            Assert.Equal(PositionStatus.Overworked, p1.Status);
            Assert.Equal("1.2.3.4", p1.User.VersionPositionSaved);
            Assert.True(p1.User.HasPlusTools);
            Assert.Null(((StructurePosition)read.RootComponent.List[1]).User);
            Assert.Equal("x", appended);
            // After loading, the selection is expected on P1, the first position in the tree
            // rather than the component holding it, and Changed is expected false because loading
            // is not an edit.
            Assert.Same(p1, read.SelectedElement);
            Assert.False(read.Changed);
            // Writing the loaded tree again must give exactly the original's text, so any field
            // lost or altered in the round trip shows up here.
            Assert.Equal(data.GetXML(), read.GetXML());
        }

        [Fact]
        public void ChangeDeepInTheTreeIsNoticed()
        {
            var data = Build();
            // Changed is cleared first so that only the following edit can set it.
            data.Changed = false;
            var p1 = (TestPosition)((StructureComponent)data.RootComponent.List[0]).List[0];
            // An edit two levels below the root must reach the data object's Changed flag.
            p1.Text = "P1a";
            Assert.True(data.Changed);

            data.Changed = false;
            ((StructureComponent)data.RootComponent.List[0]).List.Remove(p1);
            // Removing from a component's list also counts as a change and detaches the element,
            // leaving its Parent null.
            Assert.True(data.Changed);
            Assert.Null(p1.Parent);
        }

        [Fact]
        public void AddAndReplaceStoreCopiesInTheCurrentComponent()
        {
            var data = Build();
            var floor = (StructureComponent)data.RootComponent.List[0];
            // Selecting P1 makes its component, the floor, the current component that AddElement
            // and CurrentComponentContains act on.
            data.SelectedElement = floor.List[0];
            var model = new TestPosition { Text = "P3", Load = 5 };

            // With true, the stored element is a copy of the model, placed in the floor after P1
            // and selected.
            var added = data.AddElement(model, true);
            Assert.NotSame(model, added);
            Assert.Same(floor, added.Parent);
            Assert.Same(added, data.SelectedElement);
            Assert.Same(added, data.CurrentComponentContains("P3"));

            // The model is changed after the copy was taken; ReplaceElement copies it again, so
            // the replacement has Load 7 and takes index 1, the slot of the element it replaced.
            model.Load = 7;
            var replaced = (TestPosition)data.ReplaceElement(added, model, false);
            Assert.Equal(1, floor.List.IndexOf(replaced));
            Assert.Equal(7, replaced.Load);
            Assert.Same(replaced, data.SelectedElement);
        }

        [Fact]
        public void HandledChangingKeepsTheSelection()
        {
            var data = Build();
            int typeChanges = 0;
            // The first assignment below is expected to raise this once and the vetoed one not at
            // all, giving 1.
            data.SelectedElementTypeChanged += (s, e) => typeChanges++;
            data.SelectedElement = data.RootComponent.List[1];
            // Setting Handled in the changing event vetoes the change, so the selection stays on
            // P2.
            data.SelectedElementChanging += (s, e) => ((HandledEventArgs)e).Handled = true;
            data.SelectedElement = data.RootComponent.List[0];
            Assert.Same(data.RootComponent.List[1], data.SelectedElement);
            Assert.Equal(1, typeChanges);
        }

        [Fact]
        public void OtherExtensionIsReadThroughItsConverter()
        {
            string file = Path.Combine(Path.GetTempPath(), "svdata_convert.xml");
            File.WriteAllText(file, "Imported");
            var data = new TestData();
            // The key is upper case while the file ends in .xml, so the lookup is expected to find
            // the converter regardless of the extension's case.
            data.FileConverterList.Add("XML", new Converter());
            data.Load(file);
            File.Delete(file);
            // The selection is expected on the single imported position, whose Text is the file
            // content.
            Assert.Equal("Imported", ((DataElement)data.SelectedElement).Text);
        }

        [Fact]
        public void RestorationIsOfferedOnce()
        {
            var data = Build();
            // Old restoration files are removed first so that Single below sees only the file
            // written by this test.
            foreach (string old in data.RestorationFiles)
                File.Delete(old);
            data.SaveRestoration();
            string file = data.RestorationFiles.Single();

            // The file name is set beforehand to show that loading a restoration clears it to
            // empty.
            var read = new TestData { FileName = "old.hdb" };
            read.LoadRestoration(file);
            // The restored tree has the two root elements from Build, and afterwards the file is
            // no longer listed, even for this other instance.
            Assert.Equal(2, read.RootComponent.List.Count);
            Assert.Equal(string.Empty, read.FileName);
            Assert.Empty(read.RestorationFiles);
        }

        [Fact]
        public void UpdateDropsASelectionThatLeftTheTree()
        {
            var data = Build();
            var floor = (StructureComponent)data.RootComponent.List[0];
            var original = floor.List[0];
            data.SelectedElement = original;
            int changed = 0;
            data.SelectedElementChanged += (s, e) => changed++;

            // The selected P1 is removed and a new position with the same text takes its slot;
            // Update must not reselect by text, so the selection becomes null and
            // SelectedElementChanged fires once.
            floor.List.Remove(original);
            floor.Insert(0, new TestPosition { Text = "P1" });
            data.Update();

            Assert.Null(data.SelectedElement);
            Assert.Equal(1, changed);
            // After Update the inserted element has the floor as its Parent.
            Assert.Same(floor, floor.List[0].Parent);
        }

        [Fact]
        public void NewPositionIsCopiedFromTheSpecificationAndNumbered()
        {
            var data = Build();
            // The specification is a static field, so this value stays set for later code in the
            // same process; the new position is expected to copy its Load of 3.
            StructureComponent.SpecificationForNewPosition = new TestPosition { Text = "spec", Load = 3 };
            data.SelectedElement = data.RootComponent.List[1];
            var position = (TestPosition)data.AddNewPosition();
            // The new position's Text is the number 2, not the specification's text, and
            // IsCreatingNewPosition is false again once AddNewPosition returns.
            Assert.Equal("2", position.Text);
            Assert.Equal(3, position.Load);
            Assert.False(data.IsCreatingNewPosition);
        }
    }
}
