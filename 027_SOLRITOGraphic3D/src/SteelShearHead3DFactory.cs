/*
 * Turns a shear-head calculation result into a 3D model. The result's dimensions are read in
 * millimetres into a SteelShearHeadProfile, a matching U profile is looked up by the head's
 * height, and the head type picks which 3D class is built. Each model it builds gets the options
 * service from the application container. When the result is missing, no U profile matches or the
 * type is not handled, the caller gets null instead of a model.
 */
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using ASFrame.Extensions;
using SellaVia.Measurement;
using SOLRITO.Contracts.EnumDictionary;
using System;

namespace SOLRITO.Graphic3D
{
    public class SteelShearHead3DFactory : ISteelShearHead3DFactory
    {
        /// <summary>
        /// Container kept from construction; it is queried for IOptionsService each time a model is
        /// built.
        /// </summary>
        private IApplicationService serviceContainer;

        public SteelShearHead3DFactory(IApplicationService serviceContainer)
        {
            this.serviceContainer = serviceContainer;
        }

        /// <summary>
        /// Explicit interface entry point; it forwards to the internal method and hands its result,
        /// which may be null, back as a ModelVisual3D.
        /// </summary>
        ModelVisual3D ISteelShearHead3DFactory.createSteelShearHead(ISteelShearHeadResults results)
        {
            return createSteelShearHead(results);
        }

        internal ASteelShearHead3D createSteelShearHead(ISteelShearHeadResults results)
        {
            ASteelShearHead3D rt = null;
            if(results != null && results.SteelShearHead != null)
            {
                SteelShearHeadProfile profile = new SteelShearHeadProfile(results.SteelShearHead.Name, 
                    results.SteelShearHead.Type,
                    results.SteelShearHead.A.get_Value(Linear.mm),
                    results.SteelShearHead.E.get_Value(Linear.mm), results.SteelShearHead.h.get_Value(Linear.mm),
                    results.SteelShearHead.X.get_Value(Linear.mm), results.SteelShearHead.B.get_Value(Linear.mm), results.SteelShearHead.minCol.get_Value(Linear.mm));
                SteelShearHeadUProfileDictionary uDictionary = new SteelShearHeadUProfileDictionary();
                // The height is truncated to int before the lookup, so 200.0 finds key 200 but
                // 199.9 becomes 199, which has no entry, and the method returns null.
                if (uDictionary.ContainsKey((int)results.SteelShearHead.h.get_Value(Linear.mm)))
                {
                    SteelShearHeadUProfile UProfile = uDictionary[(int)results.SteelShearHead.h.get_Value(Linear.mm)];
                    // AN, UAN and UN all build SteelShearHeadAN3D; DN and HN get their own
                    // classes; any other type leaves rt null.
                    switch (results.SteelShearHead.Type)
                    {
                        case ESteelShearHeadType.hdbAN:
                            rt = new SteelShearHeadAN3D(profile, UProfile, serviceContainer.GetService<IOptionsService>());
                            break;
                        case ESteelShearHeadType.hdbDN:
                            rt = new SteelShearHeadDN3D(profile, UProfile, serviceContainer.GetService<IOptionsService>());
                            break;
                        case ESteelShearHeadType.hdbHN:
                            rt = new SteelShearHeadHN3D(profile, UProfile, serviceContainer.GetService<IOptionsService>());
                            break;
                        case ESteelShearHeadType.hdbUAN:
                            rt = new SteelShearHeadAN3D(profile, UProfile, serviceContainer.GetService<IOptionsService>());
                            break;
                        case ESteelShearHeadType.hdbUN:
                            rt = new SteelShearHeadAN3D(profile, UProfile, serviceContainer.GetService<IOptionsService>());
                            break;

                    }
                }
            }


            return rt;
        }
    }
}
