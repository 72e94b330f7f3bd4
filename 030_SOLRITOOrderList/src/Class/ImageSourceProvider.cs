/*
 * Supplies the tree view's icon resource paths as a list of five strings in a fixed order: folder,
 * component, selected component, position and selected position. The list is built once in the
 * constructor, and the setter can replace it as a whole.
 */
using System.Collections.Generic;

namespace SOLRITO.OrderList.Class
{
    class ImageSourceProvider
    {
        private IList<string> treeViewImageSources;

        public ImageSourceProvider()
        {
            treeViewImageSources = new List<string>();
            treeViewImageSources.Add("/HDB.OrderList;component/Images/Folder_open.ico");
            treeViewImageSources.Add("/HDB.OrderList;component/Images/Component.ico");
            treeViewImageSources.Add("/HDB.OrderList;component/Images/Component_Select.ico");
            treeViewImageSources.Add("/HDB.OrderList;component/Images/Position.ico");
            treeViewImageSources.Add("/HDB.OrderList;component/Images/Position_Select.ico");
        }

        public IList<string> TreeViewImageSources
        {
            get { return this.treeViewImageSources; }

            set { this.treeViewImageSources = value; }
        }
    }
}
