namespace SellaVia.Update.WpfDialog
{
    /// <summary>
    /// The update check at the program's start, which must not hold the start up: it would show the
    /// update dialog only when a newer version is offered. The program names no place that offers
    /// newer versions (see <see cref="UpdateWindow"/>), so the check finds none and shows nothing.
    /// </summary>
    public class BackgroundUpdateCheck
    {
        public void Start()
        {
        }
    }
}
