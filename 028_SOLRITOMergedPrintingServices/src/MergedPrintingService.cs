/*
 * Prints a batch of structural positions as one merged print job. MergedPrintingService shows a
 * wizard, clones the print options, builds a PrintingControler on a fresh runtime, and then opens
 * either a preview or the system print dialog for its document. Once printing begins, the
 * controller's background worker walks the positions. For each one it loads the design code, sets
 * the model, waits for the calculation, and hands the position to PrintingObject. PrintingObject's
 * PrintPage handler blocks in a message-pumping wait until a position arrives, then draws that
 * position's pages. The two sides coordinate only through PrintingObject's IsWaiting, IsPrinting,
 * HasNextPosition and Position members, with DoEvents pumping the WPF dispatcher so both loops
 * keep moving.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia;
using SellaVia.Common;
using SellaVia.Contact;
using SellaVia.Data;
using SellaVia.Globalization;
using SellaVia.Log;
using SellaVia.Measurement;
using SellaVia.TestWriter.Contracts;
using SellaVia.WPF.Controlls.PrintPreviewDialog;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Linq;
using System.Windows;
using System.Xaml;
using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;

namespace SOLRITO.MergedPrinting.Services
{
    [Service]
    class MergedPrintingService : IMergedPrintingService, INotifyCollectionChanged
    {
        #region Non public static variables

        /// <summary>
        /// Subject passed to each position's printing item in the Position setter; it is readonly
        /// and used nowhere else, so merged printing always prints results.
        /// </summary>
        private static readonly EPrintSubject PRINT_SUBJECT = EPrintSubject.Results;

        #endregion
        #region Non public class PrintingObject

        /// <summary>
        /// Adapts one PrintDocument to a sequence of positions that arrive one at a time from
        /// another thread. Its PrintPage handler parks in wait() until the Position setter supplies
        /// the next position. It then prints that position's pages and asks for one more page if
        /// HasNextPosition is set.
        /// </summary>
        class PrintingObject : IPrintingObject, IDisposable
        {
            #region Non public delegate declarations

            private delegate void FireInformationEventHandler(string info);
            private delegate void FirePrintingEventHandler();

            #endregion
            #region Public events

            public event NotifyInformationEventHandler InformationChanged;
            public event EventHandler PrintingStarted;
            public event EventHandler PrintingEnded;
            public event EventHandler CancelEvent;

            #endregion
            #region Non public variables

            /// <summary>
            /// Supplies the margins and margin bounds that are applied to the document and handed
            /// to the page frame.
            /// </summary>
            private Print_PHYSICAL m_printer = new Print_PHYSICAL();
            private object m_lock = new object();

            #endregion
            #region Constructor

            /// <summary>
            /// Standard constructor.
            /// </summary>
            public PrintingObject()
            {
                // Going through the property setter hooks BeginPrint, PrintPage and EndPrint to
                // this object's handlers.
                this.PrintDocument = new PrintDocument();

                IOptionsService options = ApplicationServices.GetInstance().GetService<IOptionsService>();
                   // The alternative printer is used only if its name exactly matches an installed
                   // printer; otherwise the new PrintDocument keeps its default printer.
                   if (options != null && options.AlternativeDefaultPrinter.Value != null && options.AlternativeDefaultPrinter.Value.Length > 0)
                   {
                    foreach (string name in PrinterSettings.InstalledPrinters)
                        if (name == options.AlternativeDefaultPrinter.Value)
                        {
                            m_printDocument.PrinterSettings.PrinterName = name;
                            break;
                        }
                }

                
                this.PageFrame = new PageFrame();
                // Margin values are read from the Margins settings section, with 25, 10, 10 and 20
                // passed as the defaults.
                m_printer.Margins.Left = Setting.GetValue<int>("Margins", "Left", 25);
                m_printer.Margins.Right = Setting.GetValue<int>("Margins", "Right", 10);
                m_printer.Margins.Top = Setting.GetValue<int>("Margins", "Top", 10);
                m_printer.Margins.Bottom = Setting.GetValue<int>("Margins", "Bottom", 20);

                // The paper size is matched by exact name against the sizes of the printer
                // selected above, so this must run after the printer choice. An empty or unmatched
                // name keeps the page's current paper size.
                string paperSizeName = Setting.GetValue<string>("Margins", "PaperSize", string.Empty);
                if (paperSizeName.Length > 0)
                {
                    foreach (PaperSize paperSize in PrintDocument.PrinterSettings.PaperSizes)
                    {
                        if (paperSize.PaperName.Equals(paperSizeName))
                        {
                            PrintDocument.DefaultPageSettings.PaperSize = paperSize;
                            break;
                        }
                    }
                }

                // Runs after printer and paper are chosen. The page frame is then initialised with
                // the same printer object and a 9-point Arial font.
                m_printer.SetDefaultMarginBounds(ref m_printDocument);
                this.PageFrame.Init(m_printer, new System.Drawing.Font("Arial", 9));

            }

            #endregion
            #region Public properties

            /// <summary>
            /// Get the value if the print-document is actifly to print.
            /// </summary>
            public bool IsPrinting { get; private set; }

            #endregion
            #region Internal properties

            /// <summary>
            /// The service-container of type IApplicationService.
            /// </summary>
            internal IApplicationService ServiceContainer
            {
                [System.Diagnostics.DebuggerStepThrough]
                get
                {
                    return m_serviceContainer;
                }
                set
                {
                    // Assigning null or the current container is ignored. The field is set first
                    // because PrintingItem resolves through ServiceContainer; the new container is
                    // then pushed down to the printing service, and its design-code service is
                    // cached.
                    if (value != this.ServiceContainer && value != null)
                    {
                        m_serviceContainer = value;

                        ((IMergedPrintingItem)this.PrintingItem).ServiceContainer = value;
                        this.codeService = m_serviceContainer.GetService<IDesignCodeService>();
                    }
                }
            }

            /// <summary>
            /// Gets the value of actually getting printed.
            /// </summary>
            internal bool IsWaiting { get; private set; }

            /// <summary>
            /// Get the value of Cancel-state.
            /// </summary>
            internal bool IsCanceled
            {
                // Cancel is the only place that sets this, and it never clears it, so a cancelled
                // object ignores the rest of the job.
                get;
                private set;
            }

            /// <summary>
            /// Gets or sets the value if the position has a next position
            /// to print.
            /// </summary>
            internal bool HasNextPosition { get; set; }

            /// <summary>
            /// Must be assigned before printing begins, because OnBeginPrint, OnPrintPage,
            /// SetAddressText and the Position setter all read it.
            /// </summary>
            internal IPrintOption PrintOptions { get; set; }
            /// <summary>
            /// Handed to the page frame at the start of every print run.
            /// </summary>
            internal IStructureProject Project { get; set; }

            #endregion
            #region Non public properties

            /// <summary>
            /// Gets the printing-service of the service-container.
            /// </summary>
            private IPrintingService PrintingItem
            {
                [System.Diagnostics.DebuggerStepThrough]
                get
                {
                    // Resolved anew from ServiceContainer on every access, so it follows whichever
                    // container was assigned last.
                    return this.ServiceContainer.GetService<IPrintingService>();
                }
            }

            /// <summary>
            /// Gets a PrintPage-Document.
            /// </summary>
            private PageFrame PageFrame { get; set; }

            /// <summary>
            /// The printDocument of the Service.
            /// </summary>
            public PrintDocument PrintDocument
            {
                [System.Diagnostics.DebuggerStepThrough]
                get
                {
                    return m_printDocument;
                }
                private set
                {
                    // Unhooks the old document's events before swapping and hooks the new one's,
                    // so a replaced or nulled document no longer calls into this object.
                    if (value != this.PrintDocument)
                    {
                        if (this.PrintDocument != null)
                        {
                            this.PrintDocument.BeginPrint -= new PrintEventHandler(this.OnBeginPrint);
                            this.PrintDocument.PrintPage -= new PrintPageEventHandler(this.OnPrintPage);
                            this.PrintDocument.EndPrint -= new PrintEventHandler(this.OnEndPrint);
                        }

                        m_printDocument = value;

                        if (this.PrintDocument != null)
                        {
                            this.PrintDocument.BeginPrint += new PrintEventHandler(this.OnBeginPrint);
                            this.PrintDocument.PrintPage += new PrintPageEventHandler(this.OnPrintPage);
                            this.PrintDocument.EndPrint += new PrintEventHandler(this.OnEndPrint);
                        }
                    }
                }
            }

            /// <summary>
            /// Get or sets the position to print.
            /// </summary>
            public IPosition Position
            {
                [System.Diagnostics.DebuggerStepThrough]
                get
                {
                    return m_position;
                }
                set
                {
                    // The background iterator assigns each prepared position here. A non-null
                    // position restarts page numbering at 1 and initialises the printing item for
                    // it.
                    m_position = value;

                    if (this.Position != null)
                    {
                        this.PageFrame.Page = 1;
                        ((IMergedPrintingItem)this.PrintingItem).Init(this.Position, PRINT_SUBJECT, PrintOptions, this.PageFrame);
                    }

                    // IsPrinting follows the position: null, which the controller assigns when its
                    // worker completes, marks printing as finished. Clearing IsWaiting in every
                    // case releases the wait() loop inside OnPrintPage.
                    this.IsPrinting = this.Position != null;
                    this.IsWaiting = false;
                }
            }

            #endregion
            #region Public methods

            /// <summary>
            /// Disposes the UI-elements.
            /// </summary>
            public void Dispose()
            {
                // Setting PrintDocument to null unhooks the print events; the null assignment to
                // ServiceContainer is ignored by its setter.
                this.PageFrame = null;
                this.PrintDocument = null;
                this.ServiceContainer = null;
            }

            /// <summary>
            /// Cancel-method to Cancel the Printing-process.
            /// </summary>
            public void Cancel()
            {
                // The flag is set before the event is raised, so the controller's handler and any
                // later print callback already see the cancelled state.
                this.IsCanceled = true;
                if (this.CancelEvent != null)
                    this.CancelEvent(this, EventArgs.Empty);
            }

            #endregion
            #region Non public methods

            #region PrintingEventHandler

            /// <summary>
            /// Initialize all variables.
            /// </summary>
            private void OnBeginPrint(object sender, PrintEventArgs e)
            {
                // PrintingStarted is what makes the controller launch its background iteration;
                // the setup below runs even when cancelled.
                if (!this.IsCanceled)
                    this.fireStartedEvent();

                this.PageFrame.Data_Project = this.Project;

                // Per-run state is set here: the spool document name, the page limit, the print
                // date, and the side counter, which restarts at 0 on each BeginPrint.
                PrintDocument.DocumentName = "HDB";
                PrintDocument.PrinterSettings.MaximumPage = 1;
                PageFrame.Date = PrintOptions.Date;
                m_sideCounter = 0;

                this.SetAddressText();
            }

            /// <summary>
            /// The OnPrintPageEvent-Handler to print contents of each page.
            /// </summary>
            private void OnPrintPage(object sender, PrintPageEventArgs e)
            {
                // When no position is being printed, the print thread blocks here and pumps
                // dispatcher messages. It continues once the iterator assigns the next Position or
                // the controller's completion assigns null.
                if (!this.IsPrinting && !this.IsCanceled)
                    this.wait();

                if (this.Position != null && !this.IsCanceled)
                {
                    this.IsPrinting = true;
                    this.fireInformationChangedEvent("Printing Position" + this.Position.Name);
                    // The side notation reads prefix, separator, number, separator, suffix, and
                    // each separator appears only if its neighbouring text is non-empty. The
                    // number is SideStartNumber plus the counter. For example, prefix "S",
                    // separator "-", an empty suffix, start 1 and counter 2 give "S-3".
                    PageFrame.Draw(e.Graphics, PrintOptions.PrintSideNotation.Enabled
                        ? string.Format(
                            "{0}{3}{1}{4}{2}",
                            PrintOptions.PrintSideNotation.SidePreFix,
                            PrintOptions.PrintSideNotation.SideStartNumber + m_sideCounter,
                            PrintOptions.PrintSideNotation.SideSuffix,
                            PrintOptions.PrintSideNotation.SidePreFix.Length > 0
                                ? PrintOptions.PrintSideNotation.Separator
                                : string.Empty,
                            PrintOptions.PrintSideNotation.SideSuffix.Length > 0
                                ? PrintOptions.PrintSideNotation.Separator
                                : string.Empty)
                        : string.Empty
                        , GetPostionName(e.Graphics, (HDBPosition)Position));
                    // Only OnBeginPrint resets the counter, so it counts pages across all
                    // positions of the run, not per position.
                    m_sideCounter++;
                    ((IMergedPrintingItem)PrintingItem).Print(this, e);
                    // The printing item decides e.HasMorePages for its own pages; while it is
                    // true, this position continues on the next page.
                    this.IsPrinting = e.HasMorePages;
                }
                // After a position's last page, one more page is requested only if the iterator
                // reported a further position and printing was not cancelled. That next page
                // starts by waiting for its position.
                if (!this.IsPrinting)
                    e.HasMorePages = this.HasNextPosition && !this.IsCanceled;
            }

            /// <summary>
            /// Invokes the CancelEvent and ends the print-process.
            /// </summary>
            private void OnEndPrint(object sender, PrintEventArgs e)
            {
                // A cancelled print run is turned into Cancel so the controller stops its worker;
                // PrintingEnded is raised in every case.
                if (e.Cancel)
                    this.Cancel();
                this.fireEndedEvent();
            }

            #endregion
            #region Misc

            /// <summary>
            /// Builds the position label for the page frame. It uses the plain text when there is
            /// no parent or the parent's text is empty; otherwise it joins the dotted parent path,
            /// " - " and the text. Once the label exceeds 28 characters it is shortened from the
            /// front. For example, "Building A.Floor 2 - Position 12" (32 characters) becomes "..."
            /// plus its last 28 characters when no Graphics is given.
            /// </summary>
            private string GetPostionName(System.Drawing.Graphics g, HDBPosition position)
            {
                string name = "";
                if (position.Parent == null || ((DataElement)position.Parent).Text == "")
                    name = position.Text;
                else
                {
                    name = String.Format("{0} - {1}", GetParentName(position.Parent), position.Text);
                    int breiteInText = 28;
                    if (name.Length > breiteInText)
                    {
                        if (g == null)
                            name = "..." + name.Substring(name.Length - breiteInText);
                        else
                        {
                            // With a Graphics, the limit becomes 65 millimetres measured in the
                            // page frame's font. The unit and scale are changed on the page's own
                            // Graphics, which PageFrame.Draw receives afterwards because arguments
                            // are evaluated before the call.
                            g.PageUnit = System.Drawing.GraphicsUnit.Millimeter;
                            g.PageScale = 1f;

                            if (g.MeasureString(name, PageFrame.Font).Width > 65)
                            {
                                // Grows the kept tail one character at a time. At the first tail
                                // whose "..."-prefixed width passes 65 mm, the name becomes "..."
                                // plus that tail and one more character.
                                for (int II = 1; II < name.Length; II++)
                                {
                                    if (g.MeasureString("..." + name.Substring(name.Length - II), PageFrame.Font).Width > 65)
                                    {
                                        name = "..." + name.Substring(name.Length - II - 1);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                return name;
            }

            /// <summary>
            /// Walks up the parents recursively, prepending each ancestor's text and a dot until it
            /// reaches an ancestor with empty Text. For example, "Floor 2" under "Building A" under
            /// an unnamed root gives "Building A.Floor 2". Each parent in the chain must be a
            /// StructureElement and DataElement with a non-null parent up to that empty-text
            /// ancestor.
            /// </summary>
            private string GetParentName(SellaVia.Data.StructureComponent parent)
            {
                string name = "";
                name = ((DataElement)parent).Text;
                if (((DataElement)((StructureElement)parent).Parent).Text != "")
                    name = String.Format("{0}.{1}", GetParentName(((StructureElement)parent).Parent), name);
                return name;
            }

            #endregion
            #region EventFireMethods

            /// <summary>
            /// Fires the PrintingStarted-Event.
            /// </summary>
            private void fireStartedEvent()
            {
                if (this.PrintingStarted != null)
                    this.PrintingStarted(this, EventArgs.Empty);
            }

            /// <summary>
            /// Fires the PrintingEnded-Event.
            /// </summary>
            private void fireEndedEvent()
            {
                if (this.PrintingEnded != null)
                    this.PrintingEnded(this, EventArgs.Empty);
            }

            /// <summary>
            /// Fires the InformationChanged-Event.
            /// </summary>
            private void fireInformationChangedEvent(string info)
            {
                if (this.InformationChanged != null)
                    this.InformationChanged(this, new NotifyInformationEventArgs(info));
            }

            #endregion
            #region Misc

            /// <summary>
            /// Prevents parallel-thread-printing by waiting.
            /// </summary>
            private void wait()
            {
                // Spins on DoEvents until the Position setter clears IsWaiting. The background
                // iterator polls the same flag to learn that the print thread is ready for the
                // next position.
                this.IsWaiting = true;
                do
                {
                    DoEvents();
                } while (this.IsWaiting);
            }

            private void SetAddressText()
            {
                // Picks the contact address for the country in PrintOptions.Address. If none
                // matches, it falls back to the "DE" entry, and failing that, to an empty text.
                List<IContactData> list = SellaVia.Contact.DalnonoContact.CountryContacts.Countries;

                IContactData currentData =
                    list.Where(item => item.CountryID == PrintOptions.Address)
                        .FirstOrDefault();

                if (currentData == null)
                {
                    currentData =
                        list.Where(item => item.CountryID == "DE")
                            .FirstOrDefault();
                    this.PageFrame.TextDALNONO_LANLADEX = currentData != null ? currentData.Address : string.Empty;
                    return;
                }

                this.PageFrame.TextDALNONO_LANLADEX = currentData.Address;
            }

            #endregion
            #region Non public variables

            /// <summary>
            /// Pages drawn since the last BeginPrint.
            /// </summary>
            private int m_sideCounter;
            private PrintDocument m_printDocument;
            private IPosition m_position;
            private IApplicationService m_serviceContainer;
            private IDesignCodeService codeService;

            #endregion

            #endregion
        }

        #endregion
        #region Non public class PrintingControler

        /// <summary>
        /// Owns a runtime, a PrintingObject and a BackgroundWorker. The PrintingObject's
        /// PrintingStarted triggers start(), whose worker runs iterate() to feed positions, while
        /// the object's events are relayed outward as this controller's own events.
        /// </summary>
        class PrintingControler : IPrintingObject, IDisposable
        {
            #region Non public delegate declarations

            private delegate void FireInformationEventHandler(string info);
            private delegate void FirePrintingEventHandler();

            #endregion
            #region Public events

            public event EventHandler PrintingStarted;
            public event EventHandler PrintingEnded;
            public event NotifyInformationEventHandler InformationChanged;

            #endregion
            #region Non public variables

            private PrintingObject m_printingObject;
            private BackgroundWorker m_backgroundWorker = new BackgroundWorker();

            #endregion
            #region Constructors

            /// <summary>
            /// Standard constructor.
            /// </summary>
            public PrintingControler()
            {
                // Cancellation support is needed because start(), Cancel, Dispose and
                // OnPrintingCanceled call CancelAsync, and the loops in iterate() poll
                // CancellationPending.
                m_backgroundWorker.WorkerSupportsCancellation = true;
                m_backgroundWorker.WorkerReportsProgress = true;
                m_backgroundWorker.DoWork += OnDoWork;
                m_backgroundWorker.RunWorkerCompleted += OnRunWorkerCompleted;
            }

            /// <summary>
            /// Constructor to start the printing-process in background-mode.
            /// </summary>
            /// <param name="runtime">The runtime of type ApplicationServices.</param>
            /// <param name="positions">A collection to print.</param>
            public PrintingControler(IApplicationService runtime, IList<IPosition> positions)
                : this()
            {
               
                // The runtime passed in is owned from here on, and Dispose disposes it. The
                // PrintingObject gets the same runtime, so its printing item and the iteration
                // resolve their services from one container.
                this.Runtime = runtime;
                this.Positions = positions;
                this.PrintingObject = new PrintingObject();
                this.PrintingObject.ServiceContainer = runtime;

            }

            public PrintingControler(IApplicationService runtime, IList<IPosition> positions, bool isTestRecord)
                :this(runtime, positions)
            {
                // In test-record mode, information messages are suppressed and the test writer's
                // WriteTest event stays subscribed until printing ends.
                this.IsTestRecord = isTestRecord;

                if (isTestRecord)
                {
                    this.TestWriter = Runtime.GetService<ITestWriterService>();
                    if (this.TestWriter != null)
                        this.TestWriter.WriteTest += OnWriteTest;

                }
            }

            #endregion
            #region Public properties

            /// <summary>
            /// Gets a value if this IPrintingObject is printing.
            /// </summary>
            public bool IsPrinting { get; private set; }

            /// <summary>
            /// Gets a PrintDocument-Collection of the underlying printing-document.
            /// </summary>
            public PrintDocument PrintDocument
            {
                get
                {
                    if (m_printingObject != null)
                        return m_printingObject.PrintDocument;
                    else
                        return null;
                }
            }

            #endregion
            #region Internal properties

            /// <summary>
            /// Gets the PrintingObject-Property.
            /// </summary>
            internal PrintingObject PrintingObject
            {
                get
                {
                    return m_printingObject;
                }
                private set
                {
                    // Swapping the PrintingObject while printing throws InvalidOperationException.
                    // Otherwise its four events are moved from the old object to the new one.
                    if (this.IsPrinting)
                        throw new InvalidOperationException();

                    if (value != this.PrintingObject)
                    {
                        if (this.PrintingObject != null)
                        {
                            m_printingObject.PrintingStarted -= new EventHandler(this.OnPrintingStarted);
                            m_printingObject.InformationChanged -= new NotifyInformationEventHandler(this.OnInformationChanged);
                            m_printingObject.PrintingEnded -= new EventHandler(this.OnPrintingEnded);
                            m_printingObject.CancelEvent -= new EventHandler(this.OnPrintingCanceled);
                        }

                        m_printingObject = value;

                        if (this.PrintingObject != null)
                        {
                            m_printingObject.PrintingStarted += new EventHandler(this.OnPrintingStarted);
                            m_printingObject.InformationChanged += new NotifyInformationEventHandler(this.OnInformationChanged);
                            m_printingObject.PrintingEnded += new EventHandler(this.OnPrintingEnded);
                            m_printingObject.CancelEvent += new EventHandler(this.OnPrintingCanceled);
                        }
                    }
                }
            }


            #endregion
            #region Non public properties

            private bool IsTestRecord { get; set; }

            private ITestWriterService TestWriter { get; set; }


            /// <summary>
            /// Gets the service-container to run.
            /// </summary>
            public IApplicationService Runtime { get; private set; }

            /// <summary>
            /// Gets the positions as a list.
            /// </summary>
            private IList<IPosition> Positions { get; set; }

            #endregion
            #region Public methods

            /// <summary>
            /// Disposing the object.
            /// </summary>
            public void Dispose()
            {
                // Cancels and pumps until the worker has actually stopped, because iterate() may
                // still be using the PrintingObject and the runtime disposed below.
                while (m_backgroundWorker.IsBusy)
                {
                	m_backgroundWorker.CancelAsync();
                    MergedPrintingService.DoEvents();
                }

                if (this.PrintingObject != null)
                    this.PrintingObject.Dispose();
                this.TestWriter = null;
                this.PrintingObject = null;
                this.Positions = null;
                ((IDisposable)this.Runtime).Dispose();
                this.Runtime = null;
            }

            /// <summary>
            /// Cancel-method to Cancel the Printing.
            /// </summary>
            public void Cancel()
            {
                if (m_backgroundWorker.IsBusy)
                    m_backgroundWorker.CancelAsync();
                // Forwarding to the PrintingObject marks it cancelled, which raises CancelEvent
                // back into OnPrintingCanceled.
                this.PrintingObject.Cancel();
            }

            #endregion
            #region Non public methods

            #region PrintingObjectHandler

            private void OnPrintingStarted(object sender, EventArgs e)
            {
                // Runs on the thread that raised BeginPrint on the document.
                this.start();
            }

            private void OnInformationChanged(object sender, NotifyInformationEventArgs args)
            {
                this.fireInformationChangedEvent(args.Info);
            }

            private void OnPrintingEnded(object sender, EventArgs e)
            {
                this.fireEndedEvent();
            }

            private void OnPrintingCanceled(object sender, EventArgs e)
            {
                m_backgroundWorker.CancelAsync();

                this.fireInformationChangedEvent("Canceled.");
            }

            #endregion
            #region Background-Worker-Eventhandlers

            private void OnDoWork(object sender, DoWorkEventArgs e)
            {
                // start() passes the controller itself as the worker argument.
                PrintingControler printingObject = e.Argument as PrintingControler;
                if (printingObject != null)
                    printingObject.iterate();
            }

            private void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
            {
                // Assigning null clears IsPrinting and IsWaiting on the PrintingObject. A
                // PrintPage handler still parked in wait() then returns and sets HasMorePages from
                // HasNextPosition and the cancel flag.
                this.PrintingObject.Position = null;
            }

            #endregion

            private void OnWriteTest(object sender, EventArgs args)
            {
            }

            /// <summary>
            /// Starts the printing over a background-thread.
            /// </summary>
            private void start()
            {
                // A worker still running from an earlier BeginPrint is cancelled and pumped until
                // it stops, so only one iteration feeds the PrintingObject at a time.
                while (m_backgroundWorker.IsBusy)
                {
                    m_backgroundWorker.CancelAsync();
                    MergedPrintingService.DoEvents();
                }
                if (!this.PrintingObject.IsCanceled)
                {
                    this.fireStartedEvent();
                    m_backgroundWorker.RunWorkerAsync(this);
                }
            }

            #region Iterate

            /// <summary>
            /// Controles the printing-process fo each component.
            /// </summary>
            public void iterate()
            {
                // Runs on the worker thread; the view controller, calculation and design-code
                // services all come from this controller's runtime, not the main container.
                IViewController controller = Runtime.GetService<IViewController>() as IViewController;
                ICalculationService calculationService = Runtime.GetService<ICalculationService>() as ICalculationService;
                IDesignCodeService designCode = Runtime.GetService<IDesignCodeService>() as IDesignCodeService;

                controller.Enabled = true;

                foreach (HDBPosition originalPosition in Positions)
                {
                    // Each position is cloned and given the original's parent, so the model and
                    // calculation work on the clone while the print label can still build the
                    // parent path. The clone's parent is cleared again after it is printed.
                    HDBPosition position =  originalPosition.Clone() as HDBPosition;
                    position.Parent = originalPosition.Parent;

                    // Every early return on cancellation still ends in OnRunWorkerCompleted, which
                    // releases a waiting print thread by clearing Position.
                    if (m_backgroundWorker.CancellationPending)
                        return;

                    fireInformationChangedEvent("---------------");
                    fireInformationChangedEvent("Start Position " + position.Name);
                    fireInformationChangedEvent(string.Empty);
                    fireInformationChangedEvent("Set Position " + position.Name + " as Model");
                    // The position's design code is loaded before the model is set and the
                    // calculation started. The calculation is then polled through
                    // calculationService.IsBusy.
                    designCode.SetCodeAsString(position.Common.DesignCode);
                    DesignCode dCode = designCode.Code as DesignCode;
                    dCode.GetListOfAnchorDiameters(position.Arrangement.Art,position.Geometry.Slab.SlabType);
                    controller.SetModel(position, true);
                    controller.StartCalculation();

                    while (calculationService.IsBusy)
                    {
                        if (m_backgroundWorker.CancellationPending)
                            return;
                        fireInformationChangedEvent("Calculating");
                        MergedPrintingService.DoEvents();
                    }
                    fireInformationChangedEvent(string.Format("{0} calculated", position.Name));


                    // Waits until the print thread has reached wait() in OnPrintPage. Only then is
                    // the position handed over, since the Position setter clears IsWaiting.
                    while (!this.PrintingObject.IsWaiting)
                    {
                        if (m_backgroundWorker.CancellationPending)
                            return;
                        fireInformationChangedEvent("Doesn't wait");
                        MergedPrintingService.DoEvents();
                    }
                    // With three positions, for example, indexes 0 and 1 give 1 < 3 and 2 < 3, so
                    // HasNextPosition is true. Index 2 gives 3 < 3, so it is false, which lets
                    // OnPrintPage end the document after the last position.
                    this.PrintingObject.HasNextPosition = this.Positions.IndexOf(originalPosition) + 1 < this.Positions.Count;
                    fireInformationChangedEvent("HasNextPosition: " + this.PrintingObject.HasNextPosition);

                    if (m_backgroundWorker.CancellationPending)
                        return;
                    // Handing over the position initialises the printing item, sets IsPrinting and
                    // releases the print thread.
                    this.PrintingObject.Position = position;

                    MergedPrintingService.DoEvents();

                    // Blocks until OnPrintPage has printed this position's last page and set
                    // IsPrinting to false.
                    while (this.PrintingObject.IsPrinting)
                    {
                        if (m_backgroundWorker.CancellationPending)
                            return;
                        fireInformationChangedEvent("IsPrinting");
                        MergedPrintingService.DoEvents();
                        
                    }

                    ((StructureElement) position).Parent = null;
                    fireInformationChangedEvent(string.Empty);

                    fireInformationChangedEvent("End Position " + position.Name);
                    fireInformationChangedEvent("---------------");
                    fireInformationChangedEvent(Environment.NewLine);
                    fireInformationChangedEvent(Environment.NewLine);
                    

                }
            }

            public void iterate(int start, int end)
            {
            }

            #endregion
            #region EventFireMethods

            /// <summary>
            /// Fires the PrintingStarted-Event.
            /// </summary>
            private void fireStartedEvent()
            {
                // The controller counts as printing from started to ended, and the PrintingObject
                // setter refuses swaps during that time.
                this.IsPrinting = true;
                if (this.PrintingStarted != null)
                    this.PrintingStarted(this, EventArgs.Empty);
            }

            /// <summary>
            /// Fires the PrintingEnded-Event.
            /// </summary>
            private void fireEndedEvent()
            {
                this.IsPrinting = false;
                // Ending drops the WriteTest subscription made by the test-record constructor.
                if (this.TestWriter != null)
                    this.TestWriter.WriteTest -= this.OnWriteTest;
                if (this.PrintingEnded != null)
                    this.PrintingEnded(this, EventArgs.Empty);
            }

            /// <summary>
            /// Fires the InformationChanged-Event.
            /// </summary>
            private void fireInformationChangedEvent(string info)
            {
                if (this.InformationChanged != null && !this.IsTestRecord)
                    this.InformationChanged(this, new NotifyInformationEventArgs(info));
            }

            #endregion

            #endregion
        }

        #endregion
        #region Public events

        /// <summary>
        /// Gets fired when the collection of selectable positions is changed.
        /// </summary>
        public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            // Subscriptions are relayed straight to the Positions collection, which is created
            // once in the constructor and only cleared afterwards.
            add
            {
                if (this.Positions != null)
                {
                    this.Positions.CollectionChanged += value;
                }
            }
            remove
            {
                if (this.Positions != null)
                    this.Positions.CollectionChanged -= value;
            }
        }

        /// <summary>
        /// Gets fired when the information to print did change.
        /// </summary>
        public event NotifyInformationEventHandler InformationChanged;

        /// <summary>
        /// Occurs when progress of the printing-progress is started.
        /// </summary>
        public event EventHandler ProgressStart;

        /// <summary>
        /// Overridden member event of the interface-class-level.
        /// </summary>
        event System.ComponentModel.ProgressChangedEventHandler IMergedPrintingService.ProgressChanged
        {
            // Progress subscribers are attached to the service's own worker, with add and remove
            // serialised by m_lock.
            add
            {
                lock (m_lock)
                    m_backgroundWorker.ProgressChanged += value;
            }
            remove
            {
                lock (m_lock)
                    m_backgroundWorker.ProgressChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when progress of the printing-progress is ended.
        /// </summary>
        public event EventHandler ProgressEnd;

        #endregion
        #region Non public variables

        private object m_lock = new object();
        private BackgroundWorker m_backgroundWorker = new BackgroundWorker()
        ;
        private List<IPosition> m_list = new List<IPosition>();
        private PrintingControler m_controler;
        /// <summary>
        /// Remembered by Show and read later in OnRunWorkerCompleted to choose between the preview
        /// and the print dialog.
        /// </summary>
        private bool m_WithPreview;

        #endregion

        #region Constructors

        public MergedPrintingService()
        {
            m_backgroundWorker.WorkerSupportsCancellation = true;
            m_backgroundWorker.WorkerReportsProgress = true;
            m_backgroundWorker.DoWork += this.OnDoWork;
            m_backgroundWorker.RunWorkerCompleted += this.OnRunWorkerCompleted;

            // Created once so CollectionChanged subscribers stay attached to the same collection;
            // init() clears it rather than replacing it.
            this.Positions = new ObservableCollection<IPosition>();

            // Starts in test-record mode. That mode silences the service's own started and ended
            // texts and is passed on to each controller.
            this.IsTestRecord = true;

        }

        #endregion
        #region Public properties

        /// <summary>
        /// The name of the service.
        /// </summary>
        public string Name
        {
            get { return this.GetType().FullName; }
        }

        
        #endregion
        #region Internal properties

        /// <summary>
        /// Gets the current service-container of type IApplicationService.
        /// </summary>
        private IApplicationService ServiceContainer { get; set; }

        /// <summary>
        /// Get the value of an observable collection of selectable positions.
        /// </summary>
        internal ObservableCollection<IPosition> Positions { get; private set; }

        /// <summary>
        /// The print-options-item.
        /// </summary>
        internal IPrintOption PrintOption { get; private set; }

        /// <summary>
        /// Gets the value of the controler.
        /// </summary>
        private PrintingControler Controler
        {
            get
            {
                return m_controler;
            }
            set
            {
                // Moves the started, information and ended subscriptions from the old controller
                // to the new one, so only the current controller reports to this service.
                if (value != this.Controler)
                {
                    if (this.Controler != null)
                    {
                        this.Controler.PrintingStarted -= new EventHandler(this.OnPrintingStarted);
                        this.Controler.InformationChanged -= new NotifyInformationEventHandler(this.OnInformationChanged);
                        this.Controler.PrintingEnded -= new EventHandler(this.OnPrintingEnded);
                    }

                    m_controler = value;

                    if (this.Controler != null)
                    {
                        this.Controler.PrintingStarted += new EventHandler(this.OnPrintingStarted);
                        this.Controler.InformationChanged += new NotifyInformationEventHandler(this.OnInformationChanged);
                        this.Controler.PrintingEnded += new EventHandler(this.OnPrintingEnded);
                    }
                }
            }
        }

        public bool IsTestRecord { get; set; }

        #endregion

        #region Public methods

        /// <summary>
        /// Lets prossesing messages / waiting.
        /// </summary>
        public static void DoEvents()
        {
            // Queues an empty delegate at Background priority and blocks until the dispatcher runs
            // it. On the UI thread, this pumps a nested loop so pending higher-priority work is
            // handled first. On a worker thread, it waits until the UI thread has processed that
            // far. Without a current WPF Application, it returns at once.
            if (Application.Current != null)
                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background,
                                                       new System.Threading.ThreadStart(delegate { }));
        }

        /// <summary>
        /// Disposes the instance.
        /// </summary>
        public void Dispose()
        {
            this.ServiceContainer = null;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            // Show, start and OnRunWorkerCompleted all resolve services through the container
            // stored here.
            this.ServiceContainer = sender;
        }

        /// <summary>
        /// Cancels the progress of background-printing.
        /// </summary>
        public void CancelProgress()
        {
            if (m_backgroundWorker.IsBusy)
                m_backgroundWorker.CancelAsync();
        }

        /// <summary>
        /// Varifies the next possible steps for printing by showing the printing-dialog
        /// or initializing the specific data for the target component.
        /// </summary>
        /// <param name="withPreview">
        /// If false, the System-Dialog for printing is shown, otherwise the Preview-Dialog.
        /// </param>
        public void Show(bool withPreview, object parameter)
        {
            try
            {
                // Stored before the wizard runs because the print step that reads it comes later,
                // in OnRunWorkerCompleted.
                m_WithPreview = withPreview;
                this.init();
                MergedPrintingWizard wizard = new MergedPrintingWizard(withPreview, parameter);

                // Only a confirmed wizard prints. The live printing service's options are adjusted
                // with the cloned PrintOption, then start() builds and prints the job.
                if (wizard.ShowDialog().GetValueOrDefault() == true)
                {
                    IPrintingService printingService = this.ServiceContainer.GetService<IPrintingService>() as IPrintingService;

                    if (printingService != null)
                        printingService.Options.AdjustValues(PrintOption);

                    this.start();
                }

            }
            catch (Exception e)
            {
                // Any exception that reaches here is logged and not rethrown, so Show does not
                // throw to its caller.
                LogWriter.Write(ELogType.Error, e);
            }
        }

        #endregion

        #region Non public methods

        #region PrintControlerHandler

        private void OnPrintingStarted(object sender, EventArgs e)
        {
            if(!this.IsTestRecord)
              this.fireInformationChangedEvent("Printing Started");
        }

        private void OnInformationChanged(object sender, NotifyInformationEventArgs args)
        {
                this.fireInformationChangedEvent(args.Info);
        }

        private void OnPrintingEnded(object sender, EventArgs e)
        {
            if (!this.IsTestRecord)
                this.fireInformationChangedEvent("Printing Ended");
            // ProgressEnd is raised whenever the controller ends a print run, regardless of
            // test-record mode.
            this.fireProgressEndEvent();
        }
        #endregion

        #region Initializer-Method

        /// <summary>
        /// Initializes the positions and the IPrintOptions.
        /// </summary>
        private void init()
        {
            // Clears the previous selection and clones the printing service's options, so the
            // wizard works on a copy that Show later passes to AdjustValues.
            this.Positions.Clear();
            IPrintingService printingService = this.ServiceContainer.GetService<IPrintingService>() as IPrintingService;
            if (printingService != null)
                this.PrintOption = (IPrintOption)((ICloneable)printingService.Options).Clone();
        }

        private void fireInformationChangedEvent(string info)
        {
            if (this.InformationChanged != null)
                this.InformationChanged(this, new NotifyInformationEventArgs(info));
        }

        #region ProgressIndicator-Methods

        private void fireProgressStartEvent()
        {
            if (this.ProgressStart != null)
                this.ProgressStart(this, EventArgs.Empty);
        }

        private void fireProgressEndEvent()
        {
            if (this.ProgressEnd != null)
                this.ProgressEnd(this, EventArgs.Empty);
        }

        #endregion
        #endregion
        #region Non public methods

        #region Printing-Control-Methods
        /// <summary>
        /// Creates the PrintingControler for the positions
        /// and invokes the printing of its document.
        /// </summary>
        private void start()
        {
            // Any earlier background work is cancelled and pumped until idle before a new
            // controller is built.
            this.CancelProgress();

            while (m_backgroundWorker.IsBusy)
                MergedPrintingService.DoEvents();

            // With no positions, nothing starts, and neither ProgressStart nor ProgressEnd is
            // raised.
            if (this.Positions.Count > 0)
            {
                this.fireProgressStartEvent();
                // The controller gets a new runtime from the main container and disposes it along
                // with itself. The two calculation options below are copied from the main options
                // into that runtime.
                this.Controler = new PrintingControler(this.ServiceContainer.CreateNewRuntime(), this.Positions, this.IsTestRecord);

                IOptionsService opService = this.ServiceContainer.GetService<IOptionsService>() as IOptionsService;
                IOptionsService runtimeService = this.Controler.Runtime.GetService<IOptionsService>() as IOptionsService;
                runtimeService.SetValue(runtimeService.OptionsCalculation.LimitZoneC1_0d, opService.OptionsCalculation.LimitZoneC1_0d.Value);
                runtimeService.SetValue(runtimeService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600, opService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value);

                // The print step runs directly on the calling thread. Synthetic completion
                // arguments carry the controller as Result and report no cancellation, so printing
                // finishes before start returns.
                RunWorkerCompletedEventArgs args = new RunWorkerCompletedEventArgs(this.Controler, null, false);
                this.OnRunWorkerCompleted(this, args);
            }
        }

        #endregion

        #region Printing-Process-Methods

        /// <summary>
        /// Creates the PrintingControler for the positions of the given service.
        /// </summary>
        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            // Builds a controller as start() does, but without the test-record flag, and returns
            // it as the worker result for OnRunWorkerCompleted.
            MergedPrintingService mps = e.Argument as MergedPrintingService;

            if (mps != null)
            {
                mps.Controler = new PrintingControler(mps.ServiceContainer.CreateNewRuntime(), mps.Positions);
                IOptionsService opService = this.ServiceContainer.GetService<IOptionsService>() as IOptionsService;
                IOptionsService runtimeService = mps.Controler.Runtime.GetService<IOptionsService>() as IOptionsService;
                runtimeService.SetValue(runtimeService.OptionsCalculation.LimitZoneC1_0d, opService.OptionsCalculation.LimitZoneC1_0d.Value);
                runtimeService.SetValue(runtimeService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600, opService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value);
                e.Result = mps.Controler;
            }

        }

        private void reportProgress(object obj, int value)
        {
            if (obj is BackgroundWorker)
                ((BackgroundWorker)obj).ReportProgress(value);
        }

        /// <summary>
        /// A method to invoke the default-printdialog to print the document.
        /// </summary>
        private void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Accepts only an uncancelled completion whose Result is a PrintingControler. Its
            // PrintingObject then receives the cloned print options and the project of the main
            // data root before the document is shown.
            if (!e.Cancelled && e.Result is PrintingControler && e.Result != null)
            {
                PrintingControler controler = (PrintingControler)e.Result;
                controler.PrintingObject.PrintOptions = PrintOption;
                controler.PrintingObject.Project = this.ServiceContainer.GetService<IDataElementService>().Root.Project;

                if (m_WithPreview)
                {
                    new WPFPrintPreviewDialog()
                        {
                            Document = controler.PrintDocument, Zoom = 1.0, ShowInTaskbar = false, Owner = Application.Current.MainWindow
                        }.ShowDialog();
                }
                else
                {
                    System.Windows.Forms.PrintDialog printDialog = new System.Windows.Forms.PrintDialog();
                    printDialog.Document = controler.PrintDocument;
                    // Printing runs inside doc.Print: BeginPrint starts the controller's worker,
                    // and each PrintPage waits for the next calculated position. Print errors are
                    // shown in a message box rather than rethrown.
                    if (printDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        PrintDocument doc = printDialog.Document;
                        try
                        {
                            doc.Print();
                        }
                        catch (Exception exception)
                        {
                            MessageBox.Show(exception.Message, "Exception", MessageBoxButton.OK, MessageBoxImage.Hand);
                        }
                    }
                }
                // Disposed once the dialog closes, which stops the controller's worker and
                // disposes the runtime it was given.
                controler.Dispose();
            }

        }

        #endregion

        #endregion

        #endregion
    }
}
