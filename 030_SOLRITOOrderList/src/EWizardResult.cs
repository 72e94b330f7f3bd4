/*
 * Outcome of the wizard: canceled, print, or Excel export.
 */
namespace SOLRITO.OrderList
{
    public enum EWizardResult
    {
        Canceled = 0,
        Print = 1,
        ExcelExport = 2
    }
}
