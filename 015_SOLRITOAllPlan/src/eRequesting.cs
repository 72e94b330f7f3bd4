namespace SOLRITO.AllPlan
{
    /// <summary>
    /// The requests the Allplan exchange raises to whoever hosts it; a request's ID is the name
    /// of its member.
    /// </summary>
    public enum eRequesting
    {
        /// <summary>Whether the design data stored in the Allplan file is to be taken again (yes/no).</summary>
        AskToUseLastData,
        /// <summary>A user interface for the Allplan model is there and may be shown.</summary>
        AllowToShowWindow,
        /// <summary>The file to write into, as parameter "FileName" (ok/cancel).</summary>
        AskToFileName,
        /// <summary>The load of a wall from the offered distributions, as parameter "Result" (ok/cancel).</summary>
        whatDistributionLoad,
        /// <summary>Show the 3D view of the Allplan model.</summary>
        open3DView,
        /// <summary>Close the views of the Allplan model.</summary>
        closeView,
    }
}
