using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.MergedPrinting.Tests
{
    /// <summary>
    /// Two ETA positions printed short into one document by the printing object of a merged run,
    /// as its controller hands them over: each is set as the model and calculated, then given to
    /// the printing object, whose page handler draws its pages. The report headers print the
    /// entry assembly's description, so the run takes place in a domain entered through an exe
    /// that carries one, as the program's does. The handler's wait for the next position pumps
    /// WPF's dispatcher, which Mono lacks: the test marks the position as printing instead.
    /// </summary>
    public class MergedPrintingTests
    {
        private const BindingFlags Member = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        [Fact]
        public void TwoPositionsArePrintedIntoOneDocument()
        {
            AppDomain domain = AppDomain.CreateDomain("HDB", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                domain.ExecuteAssembly(Host());
                domain.DoCallBack(PrintMerged);

                Assert.Equal(new[] { "Printing PositionP1", "Printing PositionP2" }, (string[])domain.GetData("pages"));
                Assert.False((bool)domain.GetData("more"));
            }
            finally
            {
                AppDomain.Unload(domain);
            }
        }

        [Fact]
        public void MergedPrintingServiceIsFoundByTheProgram()
        {
            Assert.Equal("SOLRITO.MergedPrinting.Services.MergedPrintingService", ((IMergedPrintingService)ApplicationServices.GetInstance().GetService(typeof(IMergedPrintingService))).GetType().FullName);
        }

        public static void PrintMerged()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-GB");
            var services = new ApplicationServices(ApplicationRuntime.Production);
            services.LoadServices(new[] {
                typeof(ApplicationServices).Assembly, Assembly.Load("SOLRITOCalculation"), typeof(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                typeof(SOLRITO.Perimeter.PerimeterService).Assembly, typeof(SOLRITO.Arrangement.StudrailPositionService).Assembly, typeof(SOLRITO.Extended.VarNameService).Assembly,
                typeof(SOLRITO.Options.Services.OptionsService).Assembly, typeof(SOLRITO.Graphic2D.GeoPlan).Assembly, Assembly.Load("SOLRITOValidation"),
                typeof(SOLRITO.Printing.PrintingFactory).Assembly, Assembly.Load("SOLRITOMergedPrintingServices") });
            var printing = (IPrintingService)services.GetService(typeof(IPrintingService));
            printing.Options.LongPrinting = false;

            object run = Activator.CreateInstance(Type.GetType("SOLRITO.MergedPrinting.Services.MergedPrintingService+PrintingObject, SOLRITOMergedPrintingServices"));
            Type type = run.GetType();
            type.GetProperty("ServiceContainer", Member).SetValue(run, services);
            type.GetProperty("PrintOptions", Member).SetValue(run, printing.Options);
            var pages = new List<string>();
            type.GetEvent("InformationChanged").AddEventHandler(run, new NotifyInformationEventHandler((sender, e) => pages.Add(e.Info)));
            var document = (PrintDocument)type.GetProperty("PrintDocument").GetValue(run);
            typeof(PrintDocument).GetMethod("OnBeginPrint", Member).Invoke(document, new object[] { new PrintEventArgs() });

            var controller = (IViewController)services.GetService(typeof(IViewController));
            var positions = new[] { Position("P1", 500, 900), Position("P2", 400, 600) };
            PrintPageEventArgs page = null;
            foreach (HDBPosition position in positions)
            {
                ((SellaVia.Common.IDesignCodeService)services.GetService(typeof(IDesignCodeService))).SetCodeAsString(position.Common.DesignCode);
                controller.SetModel(position, true);
                controller.StartCalculation();
                type.GetProperty("HasNextPosition", Member).SetValue(run, position != positions[positions.Length - 1]);
                type.GetProperty("Position").SetValue(run, position);
                type.GetProperty("IsPrinting").SetValue(run, true);
                while ((bool)type.GetProperty("IsPrinting").GetValue(run))
                {
                    using (var image = new Bitmap(827, 1169))
                    using (Graphics g = Graphics.FromImage(image))
                    {
                        page = new PrintPageEventArgs(g, new Rectangle(98, 39, 689, 1051), new Rectangle(0, 0, 827, 1169), new PageSettings());
                        typeof(PrintDocument).GetMethod("OnPrintPage", Member).Invoke(document, new object[] { page });
                    }
                }
            }
            AppDomain.CurrentDomain.SetData("pages", pages.FindAll(info => info.StartsWith("Printing")).ToArray());
            AppDomain.CurrentDomain.SetData("more", page.HasMorePages);
        }

        private static HDBPosition Position(string name, double column, double vEd)
        {
            var position = new HDBPosition { Name = name };
            position.Common.DesignCode = "ETA";
            position.Common.UnitCase = 1;
            position.Geometry.Column.set_a(Linear.mm, column);
            position.Geometry.Column[Linear.mm] = column;
            position.Geometry.Slab.h.set_Value(Linear.mm, 250);
            position.Geometry.Slab.dm.set_Value(Linear.mm, 210);
            position.Geometry.Slab.Concrete = "C30/37";
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio;
            ((rhoSimple)position.Geometry.Slab.RhoProvider).Rho = 1.0;
            position.Loads.StaticLoad.set_VEd(Pointload.kN, vEd);
            position.Loads.StaticLoad.LoadIncreasePercent = 10;
            position.Arrangement.Art = HDBArt.HDB2er3er;
            return position;
        }

        /// <summary>An exe whose assembly description is the program's version, made once.</summary>
        private static string Host()
        {
            string folder = Path.Combine(Path.GetTempPath(), "HDB.Host." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            AssemblyBuilder host = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("HDB.Host"), AssemblyBuilderAccess.Save, folder);
            host.SetCustomAttribute(new CustomAttributeBuilder(typeof(AssemblyDescriptionAttribute).GetConstructor(new[] { typeof(string) }), new object[] { "11.41" }));
            TypeBuilder program = host.DefineDynamicModule("HDB.Host", "HDB.Host.exe").DefineType("Program", TypeAttributes.Public);
            MethodBuilder main = program.DefineMethod("Main", MethodAttributes.Public | MethodAttributes.Static, typeof(void), new[] { typeof(string[]) });
            main.GetILGenerator().Emit(OpCodes.Ret);
            program.CreateType();
            host.SetEntryPoint(main);
            host.Save("HDB.Host.exe");
            return Path.Combine(folder, "HDB.Host.exe");
        }
    }
}
