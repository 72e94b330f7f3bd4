/*
 * Checks the ASFrame extension helpers through small facts that each build their own objects:
 * service registration and lookup, null guards, property-changed arguments and tolerant comparison
 * of doubles. No test shares state with another, so they can run in any order.
 */
using System;
using System.ComponentModel.Design;
using System.Linq;
using ASFrame.Extensions;
using Xunit;

namespace ASFrame.Extensions.Tests
{
    public class ExtensionsTests
    {
        private interface IService { }

        private class Service : IService
        {
            public bool Visible { get; set; }
        }

        [Fact]
        public void ServicesAreRegisteredAndFoundUnderTheTypeArgument()
        {
            var container = new ServiceContainer();
            var service = new Service();
            // The service is registered under the interface type, so only that type finds it; a
            // lookup by the concrete Service type returns null.
            container.AddService<IService>(service);

            IServiceProvider provider = container;
            Assert.Same(service, provider.GetService<IService>());
            Assert.Null(provider.GetService<Service>());
        }

        [Fact]
        public void ThrowIfNullHandsTheValueBackOrNamesTheNullArgument()
        {
            var service = new Service();
            Assert.Same(service, service.ThrowIfNull("service"));

            Service polygon = null;
            // The lambda form takes the parameter name from the captured local, here polygon,
            // while the string form reports whatever name it is given.
            Assert.Equal("polygon", Assert.Throws<ArgumentNullException>(() => GuardExtensions.ThrowIfNull(() => polygon)).ParamName);
            Assert.Equal("name", Assert.Throws<ArgumentNullException>(() => polygon.ThrowIfNull("name")).ParamName);
        }

        [Fact]
        public void PropertyChangedArgsNameAValueTypeProperty()
        {
            Assert.Equal("Visible", EventExtensions.CreatePropertyChangedArgs<Service>(o => o.Visible).PropertyName);
        }

        [Fact]
        public void EqualsExToleratesDifferencesBelowTheToleranceOnly()
        {
            // Differences of 0.00005 and 0.0002 are measured against a tolerance of 0.0001, so the
            // first passes and the second fails; with a tolerance of zero only exact equality
            // passes.
            Assert.True(1.0.EqualsEx(1.00005, 0.0001));
            Assert.False(1.0.EqualsEx(1.0002, 0.0001));
            Assert.True(2.0.EqualsEx(2.0, 0));
        }

        [Fact]
        public void IsBetweenIIIncludesBothBounds()
        {
            Assert.True(1.0.IsBetweenII(1.0, 2.0));
            Assert.True(2.0.IsBetweenII(1.0, 2.0));
            Assert.False(2.001.IsBetweenII(1.0, 2.0));
        }

        [Fact]
        public void DelegateComparerGroupsValuesWithinTheTolerance()
        {
            var comparer = new DelegateEqualityComparer<double>((v1, v2) => v1.EqualsEx(v2, 0.0001));
            // 1.00001 and 2.00002 lie within 0.0001 of values already seen, so Distinct keeps the
            // first of each group in input order.
            Assert.Equal(new[] { 1.0, 2.0 }, new[] { 1.0, 1.00001, 2.0, 2.00002 }.Distinct(comparer));
        }
    }
}
