/*
 * Holds the registration dialog and the data-protection consent, whose record is an XML-serialised
 * DSGVO_Data kept as DSGVO.xml in the user data folder. HandleDSGVO is a lazily created single
 * instance whose constructor reads that file once, or starts a fresh record when the file is
 * absent or unreadable. frmDSGVO edits a record and, on Accept, writes through that single
 * instance, so its changes reach the file only when the record passed in is the instance's
 * DataDSGVO. frmRegistration only shows the state text of the registration check above a Close
 * button.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using SellaVia.SoftReg;

namespace SellaVia.SoftRegAuto
{
    /// <summary>The registration dialog of the WinForms parts: shows the state of the check, passes nothing.</summary>
    public class frmRegistration : Form
    {
        /// <summary>
        /// The label text comes from Registration.StateText for the given check and message; Close
        /// carries DialogResult.Cancel and is also the Escape key, so leaving by button or Escape
        /// gives Cancel.
        /// </summary>
        public frmRegistration(IHDSoftReg softReg, bool atStart, bool demo, bool showLanguage, bool citrix, string message)
        {
            Text = "Registration";
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            StartPosition = FormStartPosition.CenterScreen;
            var panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Dock = DockStyle.Fill, Padding = new Padding(8) };
            // A maximum width of 400 with height 0 wraps long text at 400 pixels while the label
            // grows downwards as needed.
            panel.Controls.Add(new Label { Text = Registration.StateText(softReg, message), AutoSize = true, MaximumSize = new System.Drawing.Size(400, 0) });
            var close = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
            panel.Controls.Add(close);
            Controls.Add(panel);
            CancelButton = close;
        }
    }

    /// <summary>The user's consent to the use of the registration data (DSGVO), kept in a file of the user data folder.</summary>
    public class DSGVO_Data
    {
        public bool IsConsentRegistration { get; set; }

        /// <summary>Set when the consent dialog was closed by its Accept button.</summary>
        [XmlIgnore]
        public bool IsDSGVOFormClosedViaAcceptedButton { get; set; }

        public bool HasBeenSentToDalnono { get; set; }

        public DateTime TimestampDataCreated { get; set; }

        public DateTime TimeStampLastModified { get; set; }

        public DateTime TimeStampLastSendingToDalnono { get; set; }
    }

    /// <summary>Reads and writes the consent data.</summary>
    public class HandleDSGVO
    {
        private static HandleDSGVO s_instance;

        private HandleDSGVO()
        {
            // A missing or unreadable file yields a new record stamped with the creation time;
            // nothing is written until Write_DSGVO_Data runs.
            DataDSGVO = Read() ?? new DSGVO_Data { TimestampDataCreated = DateTime.Now };
        }

        public static HandleDSGVO GetInstance()
        {
            // The first call builds the instance and thereby reads the file; later calls return
            // the same object, so the file is not read again.
            return s_instance ?? (s_instance = new HandleDSGVO());
        }

        public static string GetFileName_DataDSGVO()
        {
            return Path.Combine(Environments.UserDataDirectory, "DSGVO.xml");
        }

        public DSGVO_Data DataDSGVO { get; }

        public void Write_DSGVO_Data()
        {
            string file = GetFileName_DataDSGVO();
            // CreateDirectory does nothing when the folder exists and makes a first write possible
            // when it does not; File.Create then replaces any earlier file.
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (var stream = File.Create(file))
                new XmlSerializer(typeof(DSGVO_Data)).Serialize(stream, DataDSGVO);
        }

        private static DSGVO_Data Read()
        {
            string file = GetFileName_DataDSGVO();
            if (!File.Exists(file))
                return null;
            try
            {
                using (var stream = File.OpenRead(file))
                    return (DSGVO_Data)new XmlSerializer(typeof(DSGVO_Data)).Deserialize(stream);
            }
            catch (InvalidOperationException)
            {
                // XmlSerializer reports malformed XML as InvalidOperationException, so a damaged
                // file counts as missing; other errors, such as a locked file, still propagate.
                return null;
            }
        }
    }

    /// <summary>Asks for the consent; Accept stores the choice and writes the file, Cancel changes nothing.</summary>
    public class frmDSGVO : Form
    {
        public frmDSGVO(DSGVO_Data data)
        {
            Text = "Data protection";
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            StartPosition = FormStartPosition.CenterScreen;
            var consent = new CheckBox { Text = "I agree that my registration data are stored and sent to the maker.", AutoSize = true, Checked = data.IsConsentRegistration };
            var accept = new Button { Text = "Accept", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            accept.Click += (s, e) =>
            {
                data.IsConsentRegistration = consent.Checked;
                data.IsDSGVOFormClosedViaAcceptedButton = true;
                data.TimeStampLastModified = DateTime.Now;
                HandleDSGVO.GetInstance().Write_DSGVO_Data();
            };
            var panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Dock = DockStyle.Fill, Padding = new Padding(8) };
            panel.Controls.AddRange(new Control[] { consent, accept, cancel });
            Controls.Add(panel);
            AcceptButton = accept;
            CancelButton = cancel;
        }
    }
}
