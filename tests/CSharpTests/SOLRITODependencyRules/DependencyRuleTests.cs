using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.DependencyRules.Tests
{
    [Export(CompositionPoints.PositionProvider, typeof(IPositionProvider))]
    public class TestPositionProvider : IPositionProvider
    {
        public HDBPosition Position => null;

        public event PropertyChangedEventHandler PropertyChanged;

        public void Raise(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }

    [DependencyRuleMeta("Slab.h", "Slab.SlabType")]
    public class TestRule : AbstractDependencyRule
    {
        public readonly List<string> Seen = new List<string>();
        public readonly List<string> Executed = new List<string>();

        public override bool CanExecute(PropertyChangedEventArgs parameter) => parameter.PropertyName == "Slab.h";

        public override void Execute(PropertyChangedEventArgs parameter) => Executed.Add(parameter.PropertyName);

        protected override void OnPositionProviderChanged(object sender, PropertyChangedEventArgs e) => Seen.Add(e.PropertyName);
    }

    public class DependencyRuleTests
    {
        [Fact]
        public void RuleIsExportedWithItsTriggersAndHearsTheImportedPositionProvider()
        {
            var container = new CompositionContainer(new TypeCatalog(typeof(TestPositionProvider), typeof(TestRule)));

            var export = container.GetExports<IDependencyRule, IDependencyRuleMeta>(ExtensionPoints.Rules).Single();
            Assert.Equal(new[] { "Slab.h", "Slab.SlabType" }, export.Metadata.Triggers);

            var rule = (TestRule)export.Value;
            var provider = (TestPositionProvider)container.GetExportedValue<IPositionProvider>(CompositionPoints.PositionProvider);
            provider.Raise("Slab.SlabType");
            Assert.Equal(new[] { "Slab.SlabType" }, rule.Seen);

            // what a host does for each trigger: ask the rule, then run it
            foreach (var trigger in export.Metadata.Triggers)
            {
                var e = new PropertyChangedEventArgs(trigger);
                if (rule.CanExecute(e)) rule.Execute(e);
            }
            Assert.Equal(new[] { "Slab.h" }, rule.Executed);
        }
    }
}
