/*
 * Builds WPF 3D models for the lattice girders in a result set. Each girder's geometry is keyed by
 * LatticeGirderGeoData. LatticeGirderCacheFactory creates a provider for a key only on first use,
 * and Cache keeps it for reuse. Girders of equal shape therefore share the same GeometryModel3D
 * objects, and each girder gets its own group whose transform places it. The material provider
 * registered in the constructor's service container reaches the cache factory through that
 * container.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Windows.Media.Media3D;
using ASFrame.Extensions;
using Pririra.Contracts;
using Pririra.Graphic3D.Cache;
using SOLRITO.Contracts;

namespace Pririra.Graphic3D
{
    public sealed class PririraModel3DFactory
    {
        private readonly LatticeGirderCacheFactory m_cacheFactory;

        /// <summary>
        /// Without an application service, MaterialProviderBase is used and no IOptionsService is
        /// registered.
        /// </summary>
        public PririraModel3DFactory()
        {
            var container = new ServiceContainer();
            container.AddService<IMaterialProvider>(new MaterialProviderBase());
            m_cacheFactory = new LatticeGirderCacheFactory(container);
            Cache = new Dictionary<LatticeGirderGeoData, IServiceProvider>();
        }
        /// <summary>
        /// Registers the application's IOptionsService and a MaterialProvider built from it.
        /// </summary>
        public PririraModel3DFactory(IApplicationService serviceContainer)
        {
            serviceContainer.ThrowIfNull(nameof(serviceContainer));

            var container = new ServiceContainer();
            container.AddService(serviceContainer.GetService<IOptionsService>());
            container.AddService<IMaterialProvider>(new MaterialProvider(serviceContainer.GetService<IOptionsService>()));

            m_cacheFactory = new LatticeGirderCacheFactory(container);
            Cache = new Dictionary<LatticeGirderGeoData, IServiceProvider>();
        }

        /// <summary>
        /// Gains one entry per distinct geometry; nothing here removes entries.
        /// </summary>
        internal Dictionary<LatticeGirderGeoData, IServiceProvider> Cache { get; set; }

        public IMaterialProvider MaterialProvider => m_cacheFactory.MaterialProvider;

        public Model3DGroup CreateModel(IETAResults results)
        {
            if (results == null)
                throw new ArgumentNullException(nameof(results));

            var gp = new Model3DGroup();
            // Returns an empty group when the arrangement is missing, ErrorID is nonzero, or the
            // girder list is null; null girders and null models are skipped.
            if (results.Arrangement != null && results.ErrorID == 0 && results.Arrangement.LatticeGirders != null)
                for (int i = 0; i < results.Arrangement.LatticeGirders.Count; i++)
                {
                    ILatticeGirder latticeGirder = results.Arrangement.LatticeGirders[i];
                    if (latticeGirder != null)
                    {
                        Model3D model = CreateModel(latticeGirder);
                        if (model != null)
                            gp.Children.Add(model);
                    }
                }

            return gp;
        }

        public Model3D CreateModel(ILatticeGirder latticeGirder)
        {
            if (latticeGirder == null)
                throw new ArgumentNullException(nameof(latticeGirder));

            // BasePoint and Direction are not part of the key, so girders that differ only in
            // position or direction reuse one cached provider.
            LatticeGirderGeoData latticeGirderGeoData = LatticeGirderGeoData.FromLatticeGirder(latticeGirder);

            IServiceProvider cache = null;
            if (Cache.ContainsKey(latticeGirderGeoData))
            {
                cache = Cache[latticeGirderGeoData];
            }
            else
            {
                cache = m_cacheFactory.GetProvider(latticeGirderGeoData);
                Cache.Add(latticeGirderGeoData, cache);
            }

            // The cached diagonal and tube models are added by reference to a new group for each
            // girder.
            var gp = new Model3DGroup
            {
                Children =
                {
                    //Diagonals.
                    cache.GetService<IFrontRearTopProvider<GeometryModel3D>>().Front,
                    cache.GetService<IFrontRearTopProvider<GeometryModel3D>>().Rear,
                    cache.GetService<IFrontRearTopProvider<GeometryModel3D>>().Top,
                    //Tube.
                    cache.GetService<IFrontRearProvider<GeometryModel3D>>().Front,
                    cache.GetService<IFrontRearProvider<GeometryModel3D>>().Rear
                }
            };
            // Children apply in order. First, plan X and Y map to 3D X and −Z. Second, a rotation
            // about the vertical Y axis through that point turns the model by Direction.Angle
            // degrees. Third, a uniform 0.001 scale about the origin, which also scales the
            // position, so 2500 becomes 2.5.
            var transformGroup = new Transform3DGroup();
            transformGroup.Children.Add(new TranslateTransform3D(latticeGirder.BasePoint.X, 0, 0 - latticeGirder.BasePoint.Y));
            transformGroup.Children.Add(
                new RotateTransform3D(
                    new AxisAngleRotation3D(new Vector3D(0, 1, 0), latticeGirder.Direction.Angle),
                    new Point3D(latticeGirder.BasePoint.X, 0, 0 - latticeGirder.BasePoint.Y)));
            transformGroup.Children.Add(new ScaleTransform3D(new Vector3D(1, 1, 1) * (1 * 0.001)));
            gp.Transform = transformGroup;

            return gp;
        }
    }
}
