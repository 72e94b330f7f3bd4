using System;
using System.Windows.Controls;
using SellaVia.SoftReg;
using SellaVia.SoftReg.Auto;

namespace SellaVia.WPF.Controlls.Registration
{
    /// <summary>
    /// The registration view of a window: shows the program's registration state (the check set up
    /// at start). Started follows a confirmed start, Canceled a cancel.
    /// </summary>
    public class DalnonoRegistration : UserControl
    {
        public DalnonoRegistration()
        {
            var control = new RegistrationControl(SRFactory.SoftReg(), true, false, true, false, "");
            control.InitializeComponent();
            control.OkStart += (s, e) => Started?.Invoke(this, EventArgs.Empty);
            control.Canceling += (s, e) => Canceled?.Invoke(this, EventArgs.Empty);
            Content = control;
        }

        public event EventHandler Started;

        public event EventHandler Canceled;
    }
}
