using System;
using System.Security;
using System.Text;
using System.Xml;
using SellaVia.UserInfo;

namespace SellaVia.Data
{
    /// <summary>
    /// A position of the tree; the program's position model derives from it and adds its values
    /// to GetXMLValues / SetXMLValues.
    /// </summary>
    public class StructurePosition : StructureElement
    {
        private PositionStatus m_status;

        /// <summary>
        /// Who calculated the position last and with which version; null when it never was.
        /// </summary>
        public User User { get; set; }

        public PositionStatus Status
        {
            get { return m_status; }
            set
            {
                if (m_status != value)
                {
                    m_status = value;
                    OnPropertyChanged("Status");
                }
            }
        }

        public override string GetXMLValues()
        {
            var sb = new StringBuilder();
            sb.Append("<Status value=\"").Append(Status).Append("\"/>");
            if (User != null)
            {
                sb.Append("<User VersionPositionSaved=\"").Append(SecurityElement.Escape(User.VersionPositionSaved ?? string.Empty))
                  .Append("\" HasPlusTools=\"").Append(User.HasPlusTools).Append("\"/>");
            }
            return sb.ToString();
        }

        public override void SetXMLValues(XmlNode xmlNode)
        {
            PositionStatus status;
            Status = Enum.TryParse(xmlNode.SelectSingleNode("Status")?.Attributes?["value"]?.Value, out status) ? status : PositionStatus.NotCalculated;
            XmlNode user = xmlNode.SelectSingleNode("User");
            User = user == null ? null : new User
            {
                VersionPositionSaved = user.Attributes?["VersionPositionSaved"]?.Value ?? string.Empty,
                HasPlusTools = user.Attributes?["HasPlusTools"]?.Value == bool.TrueString
            };
        }
    }

    /// <summary>
    /// The project of a structure file: its name is the Text.
    /// </summary>
    public class StructureProject : DataElement, IStructureProject
    {
    }
}
