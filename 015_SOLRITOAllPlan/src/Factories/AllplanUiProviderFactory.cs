/*
 * Lazily builds the UI provider named in the application configuration and caches it in a static
 * field.
 */
using System;
using System.Configuration;
using System.Reflection;

using SOLRITO.AllPlan.Contracts;

namespace SOLRITO.AllPlan.Factories
{
	class AllplanUiProviderFactory
	{
		#region private
		private static IAllplanUiProvider allplanUiProvider;
		#endregion

		#region static
		/// <summary>
		/// Returns null when either setting is missing, when creation throws, or when the created
		/// type is not an IAllplanUiProvider. The field then stays null, so the next call tries
		/// again.
		/// </summary>
		public static IAllplanUiProvider GetAllplanUiProvider()
		{
			if (allplanUiProvider == null)
			{
				try
				{
                    if (ConfigurationManager.AppSettings["AllplanUiProvider.Assembly"] != null &&
                        ConfigurationManager.AppSettings["AllplanUiProvider.Class"] != null)
                    {
                        // Unwrap turns the ObjectHandle created from the assembly and type names
                        // into the instance itself.
                        allplanUiProvider = Activator.CreateInstance(
                            ConfigurationManager.AppSettings["AllplanUiProvider.Assembly"], 
                            ConfigurationManager.AppSettings["AllplanUiProvider.Class"]).Unwrap() as IAllplanUiProvider;
                    }
				}
				catch (Exception)
				{
					
				}

			}

			return allplanUiProvider;
		}
		#endregion
	}
}
