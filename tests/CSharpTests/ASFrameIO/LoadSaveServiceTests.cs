/*
 * Drives the load/save service from the IO factory against a document that records its calls. The
 * document reads FileName back through its Service field, so that field must be set before any
 * load or save. The test checks the call log, the PropertyChanged names raised, and that the
 * factory hands back the same service when called again without a document.
 */
using System.Collections.Generic;
using ASFrame.IO;
using Xunit;

namespace ASFrame.IO.Tests
{
    public class LoadSaveServiceTests
    {
        private class Document : ILoadSaveDocument
        {
            public bool Result = true;
            public readonly List<string> Calls = new List<string>();
            public ILoadSaveService Service;

            public bool DataChanged() => false;

            public bool LoadFile()
            {
                Calls.Add("load " + Service.FileName);
                return Result;
            }

            public bool SaveFile()
            {
                Calls.Add("save " + Service.FileName);
                return Result;
            }
        }

        [Fact]
        public void LoadAndSaveGoThroughTheDocumentUnderTheFileName()
        {
            var document = new Document();
            ILoadSaveService service = document.Service = Factory.GetLoadSaveService(document);
            Assert.Same(service, Factory.GetLoadSaveService());
            var events = new List<string>();
            service.PropertyChanged += (s, e) => events.Add(e.PropertyName);

            Assert.True(service.SecurityQuestion());
            Assert.True(service.Load("a.hdb"));
            Assert.True(service.Save());
            Assert.Equal(new[] { "load a.hdb", "save a.hdb" }, document.Calls);
            Assert.Equal(new[] { "FileName", "IsFileLoad" }, events);

            document.Result = false;
            // Because the document now reports failure, the load returns false and FileName keeps
            // the previous name.
            Assert.False(service.Load("b.hdb"));
            Assert.Equal("a.hdb", service.FileName);
        }
    }
}
