namespace ASFrame.IO
{
    /// <summary>
    /// Hands out the one load/save service of the application, so the main window and the menu
    /// share its file name and events.
    /// </summary>
    public static class Factory
    {
        private static LoadSaveService s_service;

        /// <summary>
        /// Attaches the document to the shared service (replacing an earlier one).
        /// </summary>
        public static ILoadSaveService GetLoadSaveService(ILoadSaveDocument document)
        {
            LoadSaveService service = (LoadSaveService)GetLoadSaveService();
            service.Document = document;
            return service;
        }

        public static ILoadSaveService GetLoadSaveService()
        {
            return s_service ?? (s_service = new LoadSaveService());
        }
    }
}
