/*
 * Places Mb.Layout.xml in the same local application data subfolder used for Layout.xml and
 * rebuilds the path on each read.
 */
using System;
using System.IO;

namespace SOLRITO.Windows.Docking.Config
{
    internal class MbLayoutFileProvider : IConfigFilePathProvider
    {
        public MbLayoutFileProvider()
        {
        }

        public string ConfigFilePath => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "HDB", "Mb.Layout.xml");
    }
}
