// Stand-in for the registration server that SellaVia.SoftReg (072) asks; compiled into 072. It always refuses.
namespace SellaVia.SoftReg
{
    /// <summary>Stand-in for the maker's registration server: there is none here, so every registration is refused.</summary>
    internal static class RegistrationServer
    {
        public static bool Confirm(string programID, string answer) => false;

        public static int RemainingDays(string programID, string answer) => 0;
    }
}
