/*
 * Keeps the header icon of one pane in step with an IValidationService. The header is set when the
 * controller is built and again on Start, which also attaches the controller as a message
 * listener. Each OnMessageChanged call rebuilds the header, and Stop detaches the controller so
 * later changes no longer reach the pane.
 */
using SOLRITO.Contracts;
using SOLRITO.Windows.Docking.Controls;
using System;
using System.Linq;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Controllers
{
    /// <summary>
    ///     This provides a visual feedback when there are validation messages.
    ///     It reflects the three states in the header icon of the pane:
    ///     - error
    ///     - warning
    ///     - success
    /// </summary>
    internal sealed class ValidationImageController : IController, IValidationServiceMessageListener
    {
        private readonly RadPane m_panel;

        private string m_errorIcon;

        private IValidationService m_validationService;

        private string m_successIcon;

        private string m_warningIcon;

        /// <summary>
        /// The icon paths are WPF component URIs into the docking assembly's Images folder. The
        /// public constructor chains here so they are set before the first header is built.
        /// </summary>
        private ValidationImageController()
        {
            m_errorIcon = "/HDB.Windows.Docking;Component/Images/Error.png";
            m_warningIcon = "/HDB.Windows.Docking;Component/Images/Warning.png";
            m_successIcon = "/HDB.Windows.Docking;Component/Images/Ok.png";
        }

        public ValidationImageController(IValidationService validationService, RadPane panel) : this()
        {
            if (validationService == null)
            {
                throw new ArgumentNullException("validationService");
            }
            if (panel == null)
            {
                throw new ArgumentNullException("panel");
            }
            m_validationService = validationService;
            m_panel = panel;
            // Setting the header here means the pane shows a state even before Start is called.
            setValidationHeader();
        }

        public void Start()
        {
            m_validationService.Attach(this);
            // Refreshed after attaching so that messages changed between construction and Start
            // are reflected.
            setValidationHeader();
        }

        public void Stop()
        {
            m_validationService.Detach(this);
        }

        public void OnMessageChanged(object sender, EventArgs args)
        {
            setValidationHeader();
        }

        private void setValidationHeader()
        {
            // A null message list is shown as success.
            if (m_validationService.Messages != null)
            {
                // When the service reports success, warnings still change the icon. For example,
                // two messages, one of them a Warning, give warningCount 1 and the warning icon,
                // while no warnings give the success icon.
                if (m_validationService.IsSuccess)
                {
                    int warningCount = m_validationService.Messages.Where(n => n.Type == EValidationType.Warning).Count();
                    if (warningCount > 0)
                    {
                        m_panel.Header = new ValidationHeader
                        {
                            Text = Properties.Resources.VIEW_VALIDATION_HEADER,
                            Icon = m_warningIcon
                        };
                    }
                    else
                    {
                        m_panel.Header = new ValidationHeader
                        {
                            Text = Properties.Resources.VIEW_VALIDATION_HEADER,
                            Icon = m_successIcon
                        };
                    }
                }
                else
                {
                    // Here every message counts, whatever its type. With zero messages no branch
                    // assigns a header, so the pane keeps whatever header it had before.
                    int errorCount = m_validationService.Messages.Count();
                    if (errorCount > 0)
                    {
                        m_panel.Header = new ValidationHeader
                        {
                            Text = Properties.Resources.VIEW_VALIDATION_HEADER,
                            Icon = m_errorIcon
                        };
                    }
                }
            }
            else
            {
                m_panel.Header = new ValidationHeader
                {
                    Text = Properties.Resources.VIEW_VALIDATION_HEADER,
                    Icon = m_successIcon
                };
            }
        }
    }
}
