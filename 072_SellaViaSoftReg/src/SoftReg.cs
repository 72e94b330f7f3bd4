using System;

namespace SellaVia.SoftReg
{
    /// <summary>The registration state of the program.</summary>
    public interface IHDSoftReg
    {
        string ProgramID { get; }

        /// <summary>True only for a registration stored in the user settings that the registration server confirms.</summary>
        bool CheckFromSettings();

        /// <summary>Days left of a confirmed registration; 0 without one.</summary>
        int RemainingTerm { get; }
    }

    /// <summary>Makes the program's registration check.</summary>
    public static class SRFactory
    {
        private static IHDSoftReg s_current;

        /// <summary>Sets up the check for the program at start. The general key is not kept.</summary>
        public static IHDSoftReg SoftReg(string programID, string genKey)
        {
            s_current = new SoftRegistration(programID);
            return s_current;
        }

        /// <summary>The check set up at start; before that a check for no program, which refuses.</summary>
        public static IHDSoftReg SoftReg()
        {
            return s_current ?? new SoftRegistration(string.Empty);
        }
    }

    internal sealed class SoftRegistration : IHDSoftReg
    {
        public SoftRegistration(string programID)
        {
            ProgramID = programID ?? string.Empty;
        }

        public string ProgramID { get; }

        public int RemainingTerm => CheckFromSettings() ? RegistrationServer.RemainingDays(ProgramID, StoredAnswer) : 0;

        public bool CheckFromSettings()
        {
            string answer = StoredAnswer;
            return answer.Length > 0 && RegistrationServer.Confirm(ProgramID, answer);
        }

        /// <summary>The registration answer stored for the program; this program never writes one.</summary>
        private string StoredAnswer => Setting.GetValue<string>("Registration", ProgramID, string.Empty) ?? string.Empty;
    }
}
