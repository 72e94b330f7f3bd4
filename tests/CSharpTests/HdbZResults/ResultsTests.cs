/*
 * Checks how ETA result objects turn kernel values into display values. The kernel interfaces and
 * the application services are built as runtime proxies. Fake<T> answers every call from its
 * Values dictionary, so a test sets what a getter returns by name and can change it between reads.
 * The constructor wires the unit and service proxies that the result objects get their units from.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using HdbZ.Contracts;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace HdbZ.Results.Tests
{
    /// <summary>Interface stand-in for the kernel side: named getters, GetService by type, the rest default.</summary>
    internal class Fake<T> : RealProxy
    {
        public readonly Dictionary<string, object> Values = new Dictionary<string, object>();

        public Fake() : base(typeof(T)) { }

        public T Object => (T)GetTransparentProxy();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var method = (MethodInfo)call.MethodBase;
            // GetService calls are keyed by the simple name of the requested type, property
            // getters by the property name without get_, and other methods by their own name.
            var key = method.Name == "GetService" ? ((Type)call.Args[0]).Name : method.Name.Replace("get_", "");
            // A missing key gives a default instance for a value-type return, so unset numbers
            // read as zero; reference types and void get null.
            if (!Values.TryGetValue(key, out var value) && method.ReturnType.IsValueType && method.ReturnType != typeof(void))
                value = Activator.CreateInstance(method.ReturnType);
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class ResultsTests
    {
        private readonly Fake<IMeasurementService> units = new Fake<IMeasurementService>();
        private readonly Fake<IApplicationService> services = new Fake<IApplicationService>();

        public ResultsTests()
        {
            units.Values["MainLinearUnit"] = Linear.cm;
            units.Values["PointloadUnit"] = Pointload.kN;
            units.Values["AsSurfaceUnit"] = Surface.cm2;
            var loadIncrease = new Fake<ILoadIncreaseService>();
            services.Values[nameof(IMeasurementService)] = units.Object;
            services.Values[nameof(AppMeasureUnit)] = new AppMeasureUnit();
            services.Values[nameof(ILoadIncreaseService)] = loadIncrease.Object;
        }

        private IETAResults Kernel(int errorId, double dCrit = 0, double vRdmaxU0 = 0)
        {
            var kernel = new Fake<IETAResults>();
            kernel.Values["ErrorID"] = errorId;
            kernel.Values["d_crit"] = dCrit;
            kernel.Values["VRdmax_u0"] = vRdmaxU0;
            kernel.Values["InnerPerimeter"] = new Fake<IInnerPerimeterResultETA<PerimeterType>>().Object;
            kernel.Values["OuterPerimeter"] = new Fake<IOuterPerimeterResultETA<PerimeterType>>().Object;
            return kernel.Object;
        }

        [Fact]
        public void KernelValuesInBaseUnitsAreReadInTheCurrentDisplayUnits()
        {
            var results = new ETAResults(services.Object, Kernel(0, 250, 1.5e6));

            // The kernel values 250 and 1.5e6 read as 25 and 1500 in cm and kN. After the linear
            // unit switches to m, the same object reports 0.25, so the conversion happens on every
            // read.
            Assert.Equal(25, results.d_crit, 9);
            Assert.Equal(1500, results.VRdmax_u0, 9);
            units.Values["MainLinearUnit"] = Linear.m;
            Assert.Equal(0.25, results.d_crit, 9);
        }

        [Fact]
        public void SeismicErrorIsReportedOnlyWhenTheStaticCheckHasNone()
        {
            var kernel = new Fake<IETADResults>();
            kernel.Values["StaticResults"] = Kernel(0);
            kernel.Values["SeismicResults"] = Kernel(7);
            // A static check without error lets the seismic error 7 through, while a static error
            // 3 takes precedence over it.
            Assert.Equal(7, new ETADResults(services.Object, kernel.Object).ErrorID);

            kernel.Values["StaticResults"] = Kernel(3);
            Assert.Equal(3, new ETADResults(services.Object, kernel.Object).ErrorID);
        }
    }
}
