namespace SellaVia.Data
{
    /// <summary>
    /// An element that sits in a component of the tree.
    /// </summary>
    public abstract class StructureElement : DataElement
    {
        public StructureComponent Parent { get; set; }

        internal override void NotifyTreeChanged()
        {
            base.NotifyTreeChanged();
            Parent?.NotifyTreeChanged();
        }
    }
}
