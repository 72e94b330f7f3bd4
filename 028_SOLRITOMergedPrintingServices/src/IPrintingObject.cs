using System;
using System.Drawing.Printing;
using SOLRITO.Contracts;

namespace SOLRITO.MergedPrinting.Services
{
    /// <summary>
    /// A party of one merged print run: it tells when its printing starts and ends and what it is
    /// doing, says whether it is printing, holds the print document and can be cancelled.
    /// </summary>
    interface IPrintingObject
    {
        event NotifyInformationEventHandler InformationChanged;
        event EventHandler PrintingStarted;
        event EventHandler PrintingEnded;

        bool IsPrinting { get; }

        PrintDocument PrintDocument { get; }

        void Cancel();
    }
}
