namespace ASFrame.WPF.Controls
{
    /// <summary>
    /// Base of view models that back one control or page.
    /// </summary>
    public abstract class AbstractControlViewModel : AbstractViewModel
    {
    }
}
