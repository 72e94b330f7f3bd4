namespace SOLRITO.ViewModel
{
    using SOLRITO.Contracts;
    using SellaVia.Data;

    /// <summary>
    /// The question the view controller asks before another element is selected while the shown
    /// position has changes (ControlService): Apply puts the shown position into the project, in
    /// place of the one of its name, and goes on; Discard goes on without it; Cancel stays.
    /// </summary>
    public class PositionChangeRequestDialogViewModel
    {
        public PositionChangeEventArgs Arguments { get; set; }

        /// <summary>The shown (changed) position.</summary>
        public StructurePosition StructurePosition { get; set; }

        public IDataElementService DataElementService { get; set; }

        public string Position_Text
        {
            get { return StructurePosition?.Text; }
        }

        public void Apply()
        {
            StructureElement same = DataElementService.GetCurrentComponentElement(StructurePosition);
            if (same != null)
                DataElementService.ReplaceDataElement(same, StructurePosition);
            else
                DataElementService.Add(StructurePosition, false);
            Arguments.Result = EPositionChangeEventResult.YES;
        }

        public void Discard()
        {
            Arguments.Result = EPositionChangeEventResult.YES;
        }

        public void Cancel()
        {
            Arguments.Result = EPositionChangeEventResult.NO;
        }
    }
}
