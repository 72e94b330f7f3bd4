namespace SOLRITO.Windows.Docking.Controllers
{
    /// <summary>
    /// A controller that acts on the panes of the dock between Start and Stop.
    /// </summary>
    internal interface IController
    {
        void Start();

        void Stop();
    }
}
