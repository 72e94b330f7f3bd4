/*
 * Holds one shared 3D material, raises a change notice when it is replaced, and pushes it one way
 * into bound models. The base class stores lambda bindings from Material to each model's material
 * properties. The sealed subclass builds its first Material from a color option, then binds that
 * option to Material through CreateMaterial. A color change thus yields a new diffuse material,
 * which the bindings carry to every bound model.
 */
using ASFrame.Extensions;
using ASFrame.WPF.Controls;
using SOLRITO.Contracts;
using Hardcodet.Util.Dependencies;
using Petzold.Media3D;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Media.Media3D;

namespace Pririra.Graphic3D.Cache
{
    class MaterialProviderBase : AbstractViewModel, IMaterialProvider
    {
        private static readonly PropertyChangedEventArgs m_materialArgs = new PropertyChangedEventArgs("Material");

        private Material m_material;
        /// <summary>
        /// Keeps every binding created, so each stays referenced while the provider is.
        /// </summary>
        protected readonly List<LambdaBinding> m_clientBindings;

        public MaterialProviderBase()
        {
            m_clientBindings = new List<LambdaBinding>();
        }

        public Material Material
        {
            get => m_material;
            set
            {
                // Only a different instance counts as a change; setting the same object again
                // raises no event.
                if (!ReferenceEquals(m_material, value))
                {
                    m_material = value;
                    firePropertyChangedEvent(m_materialArgs);
                }
            }
        }

        /// <summary>
        /// Feeds both the front and back material of the visual, so each call adds two bindings.
        /// </summary>
        public virtual void AddClientBinding(ModelVisualBase model)
        {
            m_clientBindings.Add(LambdaBinding.BindOneWay(() => Material
                                                              , () => model.Material));
            m_clientBindings.Add(LambdaBinding.BindOneWay(() => Material
                                                              , () => model.BackMaterial));
        }

        /// <summary>
        /// Only the front Material is bound here; BackMaterial is left untouched.
        /// </summary>
        public virtual void AddClientBinding(GeometryModel3D model)
        {
            m_clientBindings.Add(LambdaBinding.BindOneWay(()
                                                              => Material
                                                            , () => model.Material));
        }
    }
    
    sealed class MaterialProvider : MaterialProviderBase
    {
        private readonly LambdaBinding m_optionBinding;
        public MaterialProvider(IOptionsService optionService)
        {
            _ = optionService.ThrowIfNull(nameof(optionService));

            Material = CreateMaterial(optionService.Options3D
                                                   .LatticeGirdersFDBIIColorOption
                                                   .Value);

            // The converter turns each new option color into a fresh DiffuseMaterial, a new
            // instance, so the setter sees a change.
            m_optionBinding = LambdaBinding
                .BindOneWay(() => optionService.Options3D.LatticeGirdersFDBIIColorOption.Value
                          , () => Material
                          , CreateMaterial);
        }

        private Material CreateMaterial(System.Windows.Media.Color color)
        {
            return new System.Windows.Media.Media3D.DiffuseMaterial(
                        new System.Windows.Media.SolidColorBrush(color));
        }
    }
}
