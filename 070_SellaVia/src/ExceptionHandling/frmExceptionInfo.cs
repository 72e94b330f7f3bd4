using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace SellaVia.ExceptionHandling
{
    /// <summary>The error dialog: shows an ExceptionInfo, optionally offers a restart, the debugger and a report note.</summary>
    public class frmExceptionInfo : Form
    {
        private readonly TextBox m_text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };
        private readonly CheckBox m_restart = new CheckBox { Text = "Restart the program", AutoSize = true, Visible = false };
        private readonly Label m_report = new Label { Text = "Please report this error together with the text above.", AutoSize = true, Visible = false };
        private readonly Button m_debug = new Button { Text = "Debug", Visible = false };
        private readonly Button m_ok = new Button { Text = "OK", DialogResult = DialogResult.OK };

        public frmExceptionInfo(ExceptionInfo info)
        {
            Text = "Error";
            Width = 640;
            Height = 480;
            StartPosition = FormStartPosition.CenterScreen;
            m_text.Text = info?.ToString() ?? string.Empty;
            var bottom = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            bottom.Controls.AddRange(new Control[] { m_ok, m_debug, m_restart, m_report });
            Controls.Add(m_text);
            Controls.Add(bottom);
            AcceptButton = m_ok;
            m_debug.Click += (s, e) => { if (!Debugger.IsAttached) Debugger.Launch(); else Debugger.Break(); };
        }

        /// <summary>The exception reached no handler; closing the dialog then ends (or restarts) the program.</summary>
        public bool UnhandledException { get; set; }

        public bool ShowAppRestartCheckBox { get => m_restart.Visible; set => m_restart.Visible = value; }

        public bool ShowReportErrorLabel { get => m_report.Visible; set => m_report.Visible = value; }

        public bool ShowDebugButton { get => m_debug.Visible; set => m_debug.Visible = value; }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            if (!UnhandledException)
                return;
            if (m_restart.Visible && m_restart.Checked)
                Process.Start(Process.GetCurrentProcess().MainModule.FileName);
            Environment.Exit(1);
        }
    }
}
