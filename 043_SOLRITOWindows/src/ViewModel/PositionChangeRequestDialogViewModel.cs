using SellaVia.Data;
using SOLRITO.Contracts;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The question before another position is selected while the shown one has changes: Apply puts
    /// the shown position into the project and goes on, Discard goes on without it, Cancel stays.
    /// </summary>
    public class PositionChangeRequestDialogViewModel
    {
        public PositionChangeEventArgs Arguments { get; set; }

        public StructurePosition StructurePosition { get; set; }

        public IDataElementService DataElementService { get; set; }

        public string Position_Text => StructurePosition?.Text;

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
