namespace SellaVia.SoftReg
{
    internal static class Registration
    {
        /// <summary>The text the registration dialogs show.</summary>
        public static string StateText(IHDSoftReg softReg, string message)
        {
            string state = softReg != null && softReg.CheckFromSettings()
                ? $"The program is registered ({softReg.RemainingTerm} days remaining)."
                : $"The program is not registered (program ID {softReg?.ProgramID}). Please contact the maker for a registration.";
            return string.IsNullOrEmpty(message) ? state : message + "\n" + state;
        }
    }
}
