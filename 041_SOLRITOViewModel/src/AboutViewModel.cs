using System;
using System.Reflection;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// ViewModel für About (Über HDB) Fenster
    /// </summary>
    public class AboutViewModel
    {
        #region Eigenschaften

        /// <summary>
        /// Ruft die HDB-Version zur Anzeige ab.
        /// </summary>
        /// <value>Die HDB-Version.</value>
        public string Version
        {
            get
            {
                // Reads the first AssemblyDescriptionAttribute of the entry assembly; an assembly
                // without one makes the index throw.
                var descriptionAttribute =
                    ((AssemblyDescriptionAttribute)Assembly.GetEntryAssembly().GetCustomAttributes(
                    typeof(AssemblyDescriptionAttribute), false)[0]);
                return "HDB " + descriptionAttribute.Description;
            }
        }

        /// <summary>
        /// Ruft den Publishdatum des Releases zur Anzeige ab.
        /// </summary>
        /// <value>Der Releasedatum.</value>
        public string Release
        {
            get
            {
                // The version number comes from the entry assembly, while the date part is fixed
                // text.
                return $"Release {Assembly.GetEntryAssembly().GetName().Version.ToString()} - 24.03.2026";
            }
        }

        /// <summary>
        /// Ruft den Namen der HDB-Urheber zur Anzeige ab.
        /// </summary>
        /// <value>Die Urheber von HDB</value>
        public string Creators
        {
            get
            {
                return GeneralRessource.CreatorsOfTheProgram;
            }
        }

        /// <summary>
        /// Ruft die in Zusammenarbeit mit ab.
        /// </summary>
        /// <value>Die in Zusammenarbeit mit</value>
        public string Cooperation
        {
            get
            {
                return GeneralRessource.InCooperationWith;
            }
        }

        /// <summary>
        /// Ruft den Titel "Über HDB" ab.
        /// </summary>
        /// <value>Die "Über HDB".</value>
        public string Title
        {
            get
            {
                return GeneralRessource.AboutHDB;
            }
        }

        /// <summary>
        /// Ruft die Framework-Version zur Anzeige ab.
        /// </summary>
        public string FrameworkVersion
        {
            get
            {
                // Environment.Version reports the CLR version, not the framework product version;
                // the suffix reflects the bitness of the running process.
                return $".NET Framework {System.Environment.Version.ToString()}, {(System.Environment.Is64BitProcess ? "x64" : "x86")}";
            }
        }

        #endregion
    }
}
