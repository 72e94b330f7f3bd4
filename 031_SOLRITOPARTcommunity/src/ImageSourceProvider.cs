using System.Collections.Generic;

namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// Supplies pack-relative icon paths for the tree view: the positions node, a component
    /// (normal and selected) and a position (normal and selected).
    /// </summary>
    class ImageSourceProvider
    {
        private readonly IList<string> treeViewImageSources = new List<string>
        {
            "/SOLRITOPARTcommunity;component/Images/Folder_open.ico",
            "/SOLRITOPARTcommunity;component/Images/Component.ico",
            "/SOLRITOPARTcommunity;component/Images/Component_Select.ico",
            "/SOLRITOPARTcommunity;component/Images/Position.ico",
            "/SOLRITOPARTcommunity;component/Images/Position_Select.ico",
        };

        public IList<string> TreeViewImageSources
        {
            get { return treeViewImageSources; }
        }
    }
}
