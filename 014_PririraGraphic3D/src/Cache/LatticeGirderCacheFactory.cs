/*
 * Builds, for one lattice girder's geometry data, a child service container whose entries lazily
 * create its WPF 3D models. Two lazy mesh generators are registered, a straight cylinder and a
 * mesh swept along a bent path. The front/rear/top provider reuses the cylinder geometry for three
 * translated models, and the front/rear provider reuses the path mesh for two transformed models.
 * Each model is bound to the material provider resolved through the container, so later material
 * changes reach it.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using Petzold.Media3D;
using System;
using System.ComponentModel.Design;
using System.Windows.Media.Media3D;

namespace Pririra.Graphic3D.Cache
{
    internal class LatticeGirderCacheFactory
    {
        private readonly IServiceProvider m_serviceProvider;

        public LatticeGirderCacheFactory(IServiceProvider serviceProvider)
        {
            // Root provider; each container made by GetProvider falls back to it for services it
            // lacks, such as the material provider.
            m_serviceProvider = serviceProvider.ThrowIfNull(nameof(serviceProvider));
        }

        /// <summary>
        /// Resolved from the root provider on every access, not from a per-girder container.
        /// </summary>
        public IMaterialProvider MaterialProvider => m_serviceProvider.GetService<IMaterialProvider>();

        public IServiceProvider GetProvider(LatticeGirderGeoData geo)
        {
            // A new container per call, so each girder gets its own generators and models.
            var container = new ServiceContainer(m_serviceProvider);
            container.AddService(geo);
            // Built once per container, on the first read of Value: a cylinder along x from the
            // origin to l, radius r2 at both ends, bound to the material provider.
            container.AddService(new Lazy<Cylinder>(() =>
            {
                Point3D p1 = new Point3D();
                Vector3D Δv = new Vector3D(geo.l, 0, 0);
                Point3D p2 = p1 + Δv;
                Cylinder generator = new Cylinder
                {
                    Material = container.GetService<IMaterialProvider>().Material,
                    BackMaterial = container.GetService<IMaterialProvider>().Material,
                    Radius1 = geo.r2, 
                    Radius2 = geo.r2, 
                    Point1 = p1,
                    Point2 = p2,
                    Stacks = 1,
                    Slices = 36, 
                    EndStacks = 1
                };
                container.GetService<IMaterialProvider>().AddClientBinding(generator);
                return generator;
            }));
            container.AddService(new Lazy<PathCylinderMesh>(() =>
            {
                var secsFactory = new SectionsFactory();
                // Sections start at (0, 0) with height h and length l; the whole point list is
                // swept, from index 0 to the last point, with diameter ds1.
                var path = PointFactory.GetPath(secsFactory.GetLatticeGirderBendingSections(0, 0, geo.h, geo.l));
                int startPathIndex = 0;
                int endPathIndex = path.Count - 1;

                return new PathCylinderMesh
                {
                    Diameter = geo.ds1,
                    StartIndex = startPathIndex,
                    EndIndex = endPathIndex,
                    Path = path
                };

            }
            ));

            // Runs only when this provider is requested, so the cylinder is generated only then;
            // all three models share its one Geometry.
            container.AddService<IFrontRearTopProvider<GeometryModel3D>>(
            (IServiceContainer provider, Type type) =>
            {
                var generator = provider.GetService<Lazy<Cylinder>>().Value;
                // Example: ds1 = 7, r2 = 5, h = 200, a = 40 gives offsetY = -88 and offsetZ = 35,
                // so front sits at z = 35 and rear at z = -35.
                var offsetY = geo.ds1 + geo.r2 - geo.h/2.0;
                var offsetZ = geo.a - geo.r2;
                return new LazyFrontRearTopProvider<GeometryModel3D>(
                           () =>
                           {
                               var model
                                = new GeometryModel3D(generator.Geometry,
                                provider.GetService<IMaterialProvider>().Material);
                               // The binding keeps this model's Material in step with later
                               // material changes.
                               provider.GetService<IMaterialProvider>().AddClientBinding(model);
                               var translate = new Vector3D(0, offsetY, offsetZ);
                               model.Transform = new TranslateTransform3D(translate);
                               return model;
                           },
                           () =>
                           {
                               var model
                                = new GeometryModel3D(generator.Geometry,
                                provider.GetService<IMaterialProvider>().Material);
                               provider.GetService<IMaterialProvider>().AddClientBinding(model);

                               var translate = new Vector3D(0, offsetY, -offsetZ);
                               model.Transform = new TranslateTransform3D(translate);

                               return model;
                           },
                           () =>
                           {
                               var model
                                = new GeometryModel3D(generator.Geometry,
                                provider.GetService<IMaterialProvider>().Material);
                               provider.GetService<IMaterialProvider>().AddClientBinding(model);
                               // Moved 20 back along x and up to h/2 - r2 - ulod, at z = 0.
                               var translate = new Vector3D(-20, -geo.h / 2 + geo.h - geo.r2 - geo.ulod, 0);
                               model.Transform = new TranslateTransform3D(translate);
                               return model;
                           });
            });

            container.AddService<IFrontRearProvider<GeometryModel3D>>(
                (IServiceContainer provider, Type type) =>

                {
                    var generator = provider.GetService<Lazy<PathCylinderMesh>>().Value;
                    // Stretches the path mesh along x to width l; l = 1000 and a mesh 980 wide
                    // give about 1.0204.
                    var scale = geo.l / generator.Geometry.Bounds.SizeX;
                    return new LazyFrontRearProvider<GeometryModel3D>(

                    () =>
                    {
                        var model = new GeometryModel3D(generator.Geometry, provider.GetService<IMaterialProvider>().Material);
                        provider.GetService<IMaterialProvider>().AddClientBinding(model);

                        // Children apply in the order added: scale in x, turn 180° about y through
                        // (l/2, h/2, 0), which mirrors x about l/2 and flips z, shift by -h/2 in y
                        // and r1 in z, then tilt about x by -α degrees.
                        Transform3DGroup group = new Transform3DGroup();
                        group.Children.Add(new ScaleTransform3D(scale, 1, 1));
                        group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 1, 0), 180), new Point3D(geo.l / 2, geo.h / 2, 0)));
                        group.Children.Add(new TranslateTransform3D(0, -geo.h / 2, geo.r1));
                        group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(1, 0, 0), -geo.α.Value(SellaVia.Measurement.Degree.DEG)), new Point3D(0, (geo.h - geo.r1) / 2, geo.r1)));
                        model.Transform = group;

                        return model;
                    },
                  () =>
                  {
                      var model = new GeometryModel3D(generator.Geometry, provider.GetService<IMaterialProvider>().Material);
                      provider.GetService<IMaterialProvider>().AddClientBinding(model);

                      Transform3DGroup group = new Transform3DGroup();
                      group.Children.Add(new ScaleTransform3D(scale, 1, 1));
                      group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 1, 0), 180), new Point3D(geo.l / 2, geo.h / 2, 0)));
                      // Rear uses opposite signs: moved to z = -r1 and tilted by +α about a pivot
                      // at z = -r1.
                      group.Children.Add(new TranslateTransform3D(0, -geo.h / 2, -geo.r1));
                      group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(1, 0, 0), geo.α.Value(SellaVia.Measurement.Degree.DEG)), new Point3D(0, (geo.h - geo.r1) / 2, -geo.r1)));
                      model.Transform = group;

                      return model;
                  }
                    );
                });

            return container;
        }
    }
}
