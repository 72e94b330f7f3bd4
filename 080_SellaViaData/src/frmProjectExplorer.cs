using System.Windows.Forms;

namespace SellaVia.Data
{
    /// <summary>
    /// The Windows Forms explorer of the data: the project with its tree; a click selects in the data.
    /// </summary>
    public class frmProjectExplorer : Form
    {
        private readonly TreeView m_tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private StructureData m_data;

        public frmProjectExplorer()
        {
            Controls.Add(m_tree);
            m_tree.AfterSelect += (s, e) =>
            {
                if (m_data == null || e.Action == TreeViewAction.Unknown)
                    return;
                m_data.SelectedElement = (DataElement)e.Node.Tag;
                if (m_data.SelectedElement != e.Node.Tag)
                    Fill();
            };
        }

        public void Display(StructureData data)
        {
            m_data = data;
            data.SelectedElementChanged += (s, e) => Fill();
            Fill();
        }

        private void Fill()
        {
            m_tree.BeginUpdate();
            m_tree.Nodes.Clear();
            TreeNode project = Add(m_tree.Nodes, m_data.Project);
            AddChildren(project, m_data.RootComponent);
            m_tree.ExpandAll();
            m_tree.EndUpdate();
        }

        private void AddChildren(TreeNode node, StructureComponent component)
        {
            foreach (StructureElement element in component.List)
            {
                TreeNode child = Add(node.Nodes, element);
                if (element is StructureComponent inner)
                    AddChildren(child, inner);
            }
        }

        private TreeNode Add(TreeNodeCollection nodes, DataElement element)
        {
            var node = nodes.Add(element.Text);
            node.Tag = element;
            if (element == m_data.SelectedElement)
                m_tree.SelectedNode = node;
            return node;
        }
    }
}
