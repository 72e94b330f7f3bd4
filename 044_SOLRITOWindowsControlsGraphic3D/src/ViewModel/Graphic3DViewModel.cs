/*
 * Provides the view model behind a 3D viewport: it owns the bound collections of entities,
 * materials, labels, blocks, layers and text styles, and turns mouse activity in the viewport into
 * hover highlighting and dimension editing. Mouse moves go through OnMouseMove, which picks the
 * label or entity under the cursor, marks it selected and remembers it in the ...ToEdit fields and
 * _selectedElement; DeSelectAll clears that shared state. A later single left click reads those
 * fields in OnViewportLayoutClicked. For a dimension, it opens a DimEditor window near the cursor
 * whose OK button hands the parsed number to setDimLineValue. Repaints and zoom requests reach the
 * view through the Invalidate and ZoomFit events, and the measurement service supplies the display
 * units, updated later through OnMeasurementUnitChanged.
 */
using ASFrame.WPF.Controls;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using devDept.Geometry;
using devDept.Graphics;
using SOLRITO.Contracts;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using SellaVia.Measurement;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using Material = devDept.Graphics.Material;
using Label = devDept.Eyeshot.Labels.Label;
using Point = System.Windows.Point;
using ASFrame.Extensions;

using ASFrame;
using ASFrame.Windows.ViewModels;

namespace SOLRITO.Windows.Controls.Graphic3D.ViewModel
{
    public class Graphic3DViewModel : AbstractControlViewModel, IRequestSource, IMeasurementServiceListener, IServiceListener
    {
        private ObservableCollection<Entity> m_entities;
        private ObservableCollection<Material> m_materials;
        private ObservableCollection<Label> m_labels;
        private ObservableCollection<Block> m_blocks;
        private ObservableCollection<Layer> m_layers;
        private ObservableCollection<TextStyle> m_textStyles;
        private double m_transparency;
        private bool m_autoInvalidate;
        private CommandProvider m_commands;
        /// <summary>
        /// Hover state written by OnMouseMove and read when the left button is clicked; DeSelectAll
        /// clears each of these fields together with its Selected flag.
        /// </summary>
        private LeaderAndText _labelToEdit = null;
        private Dimension _dimensionLineToEdit = null;
        /// <summary>
        /// Only read and reset in OnViewportLayoutClicked; when set, a click reports its EntityData
        /// text in a message box.
        /// </summary>
        private LinearPath nearestEdge = null;
        private LinearPath _linearPathToEdit = null;
        /// <summary>
        /// The element last highlighted; DeSelectAll does nothing while this is null, so it is set
        /// whenever a ...ToEdit field is set by hovering.
        /// </summary>
        private object _selectedElement = null;
        public event EventHandler Invalidate;
        public event EventHandler ZoomFit;
        private IPosition _position;
        /// <summary>
        /// The dimension editor window currently or last opened; OnLostFocus and the editor's own
        /// handlers go through this field.
        /// </summary>
        private DimEditor _dimED = null;
        /// <summary>
        /// Toggled by the camera begin/end commands; while true, mouse moves clear the highlight
        /// instead of picking.
        /// </summary>
        private bool _cameraIsMoving = false;
        /// <summary>
        /// Defaults used only until the constructor copies the units from the measurement service.
        /// </summary>
        private MeasurementUnit<Linear> _linearDisplayUnit = Linear.mm;
        private MeasurementUnit<Pointload> _pointloadDisplayUnit = Pointload.kN;
        private MeasurementUnit<PointMoment> _pointmomentDisplayUnit = PointMoment.Nm;
        private IMeasurementService _measurementService;
        /// <summary>
        /// Matches the first signed number, allowing comma digit groups and a decimal part; for "L
        /// = 1,250.5 mm" the match is "1,250.5".
        /// </summary>
        private const string _numberPattern = @"([+-]?[0-9](?:,?[0-9]*)*(?:\.[0-9]*)?)";

        public DelegateCommand ShowViewportPropertiesCommand { get; private set; }
        private readonly IServiceProvider m_serviceProvider;

        /// <summary>
        /// Event arguments are built once per property and reused by every setter notification.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_entitiesArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Entities);
        private static readonly PropertyChangedEventArgs m_materialsArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Materials);
        private static readonly PropertyChangedEventArgs m_labelsArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Labels);
        private static readonly PropertyChangedEventArgs m_blocksArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Blocks);
        private static readonly PropertyChangedEventArgs m_layersArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Layers);
        private static readonly PropertyChangedEventArgs m_textStylesArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.TextStyles);

        private static readonly PropertyChangedEventArgs m_transparencyArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Transparency);
        private static readonly PropertyChangedEventArgs m_autoInvalidateArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.AutoInvalidate);

        private static readonly PropertyChangedEventArgs m_commandsArgs
            = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Commands);

        /// <summary>
        /// Fills the collections that the view binds to and creates the fixed material set; the
        /// public constructor runs this first, so Materials already holds "beton" before
        /// Transparency is set.
        /// </summary>
        private Graphic3DViewModel()
        {
            Materials = new ObservableCollection<Material>();
            Entities = new ObservableCollection<Entity>();
            Labels = new ObservableCollection<Label>();
            Blocks = new ObservableCollection<Block>();
            Layers = new ObservableCollection<Layer>();
            TextStyles = new ObservableCollection<TextStyle>();
            // Mouse move and preview mouse down are routed to the typed handlers below; the camera
            // commands only flip _cameraIsMoving.
            Commands = new CommandProvider
            {
                MouseMoveCommand = new DelegateCommand(CommandProvider.ExecutionProxy<MouseEventArgs>(OnMouseMove)),
                PreviewMouseDownCommand = new DelegateCommand(CommandProvider.ExecutionProxy<MouseButtonEventArgs>(OnPreviewMouseDown)),
                CameraMoveBeginCommand = new DelegateCommand(p => { _cameraIsMoving = true; }),
                CameraMoveEndCommand = new DelegateCommand(p => { _cameraIsMoving = false; }),
            };


            // The "beton" material is textured with an image loaded from the assembly's resources;
            // TransparencyValueChanged later replaces its diffuse colour.
            System.Drawing.Bitmap bmp1 = new System.Drawing.Bitmap(System.Windows.Application.GetResourceStream(
              new Uri("pack://application:,,,/SOLRITO.Windows.Controls.Graphic3D;component/Images/beton.jpg")).Stream);
            Material material1 = new Material("beton", Color.FromArgb(100, 100, 100), Color.White, 1f, 0f, bmp1);
            material1.Density = 2.5e-3;

            Material material2 = new Material("aqua", Color.FromArgb(255, Color.Aqua));
            Material material3 = new Material("steelBlue", Color.FromArgb(255, Color.SteelBlue));
            Material material4 = new Material("green", Color.FromArgb(255, Color.GreenYellow));


            Material material5 = new Material("column", Color.FromArgb(255, Color.Gray));
            Material material6 = new Material("sheet", Color.FromArgb(255, Color.SkyBlue));
            Material material7 = new Material("anchor", Color.FromArgb(255, Color.SteelBlue));

            Material material8 = new Material("red", Color.FromArgb(255, Color.Red));

            // Materials are added in this order, so their index in the collection differs from the
            // local variable numbering (steelBlue comes before aqua).
            Materials.Add(material1);
            Materials.Add(material3);
            Materials.Add(material2);
            Materials.Add(material4);

            Materials.Add(material5);
            Materials.Add(material6);
            Materials.Add(material7);

            Materials.Add(material8);
        }

        /// <summary>
        /// Order matters: m_serviceProvider must be assigned before getCurrentPosition reads it,
        /// and Transparency = 50 relies on the "beton" material already added by the private
        /// constructor.
        /// </summary>
        public Graphic3DViewModel( IServiceProvider serviceProvider) : this()
        {
            m_serviceProvider = serviceProvider.ThrowIfNull("serviceProvider");
            getCurrentPosition();
            this.Transparency = 50;
            // The three display units are copied from the service here; only the linear and
            // point-load units are refreshed later by OnMeasurementUnitChanged.
            _measurementService = serviceProvider.GetService<IMeasurementService>();
            _linearDisplayUnit = _measurementService.MainLinearUnit;
            _pointloadDisplayUnit = _measurementService.PointloadUnit;
            _pointmomentDisplayUnit = _measurementService.PointmomentUnit;

            // The command parameter is expected to be a Grid whose first child is the
            // View3DViewportLayout; the layout is shown in a non-modal Windows Forms property grid
            // and repainted after every edited value.
            ShowViewportPropertiesCommand = new DelegateCommand(p => {
                System.Windows.Forms.PropertyGrid propertyGrid1;
                propertyGrid1 = new System.Windows.Forms.PropertyGrid();
                View3DViewportLayout alm1 = ((((System.Windows.Controls.Grid)p)?.Children[0]) as View3DViewportLayout);
                propertyGrid1.SelectedObject = alm1;
                System.Windows.Forms.Form form1 = new System.Windows.Forms.Form();
                form1.Controls.Add(propertyGrid1);
                propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
                propertyGrid1.PropertyValueChanged += (s, e) => {
                    alm1.Invalidate();
                };
                form1.Show();
            });

        }

        /// <summary>
        /// Setters compare by reference, so notification fires only when a new collection instance
        /// is assigned; item changes are reported by the ObservableCollection itself.
        /// </summary>
        public ObservableCollection<Entity> Entities { get { return m_entities; } set { if (m_entities != value) { m_entities = value; firePropertyChangedEvent(m_entitiesArgs); } } }
        public ObservableCollection<Label> Labels { get { return m_labels; } set { if (m_labels != value) { m_labels = value; firePropertyChangedEvent(m_labelsArgs); } } }
        public ObservableCollection<Material> Materials { get { return m_materials; } set { if (m_materials != value) { m_materials = value; firePropertyChangedEvent(m_materialsArgs); } } }
        public ObservableCollection<Block> Blocks { get { return m_blocks; } set { if (m_blocks != value) { m_blocks = value; firePropertyChangedEvent(m_blocksArgs); } } }
        public ObservableCollection<Layer> Layers { get { return m_layers; } set { if (m_layers != value) { m_layers = value; firePropertyChangedEvent(m_layersArgs); } } }
        public ObservableCollection<TextStyle> TextStyles { get { return m_textStyles; } set { if (m_textStyles != value) { m_textStyles = value; firePropertyChangedEvent(m_textStylesArgs); } } }
        /// <summary>
        /// Fixed caption text for the transparency control.
        /// </summary>
        public string Transparency_Text { get { return "Transparency"; } }

        /// <summary>
        /// Percentage applied to the beton material's alpha; the value is truncated to an int
        /// before use, so 50.9 acts as 50.
        /// </summary>
        public double Transparency
        {
            get { return m_transparency; }
            set
            {
                // Skipping equal values avoids re-running TransparencyValueChanged and its repaint
                // when the same value is set again.
                if (!Equals(m_transparency, value))
                {
                    m_transparency = value;
                    TransparencyValueChanged((int)value);
                    firePropertyChangedEvent(m_transparencyArgs);
                }
            }
        }

        public bool AutoInvalidate { get { return m_autoInvalidate; } set { if (!Equals(m_autoInvalidate, value)) { m_autoInvalidate = value; firePropertyChangedEvent(m_autoInvalidateArgs); } } }
        public CommandProvider Commands { get { return m_commands; } set { if (m_commands != value) { m_commands = value; firePropertyChangedEvent(m_commandsArgs); } } }

        /// <summary>
        /// Copying the delegate to a local first means a handler removed between the null check and
        /// the call cannot cause a null invocation.
        /// </summary>
        public void RequestInvalidate()
        {
            var tmp = Invalidate;

            if (tmp != null)
                tmp(this, EventArgs.Empty);
        }

        /// <summary>
        /// Raised the same way as RequestInvalidate, with the same guard against an empty handler
        /// list.
        /// </summary>
        public void RequestZoomFit()
        {
            var tmp = ZoomFit;

            if (tmp != null)
                tmp(this, EventArgs.Empty);
        }

        /// <summary>
        /// Hover picking: labels are tested first and win over entities at the same point, then
        /// dimensions and linear paths are highlighted; any other entity or empty space clears the
        /// highlight.
        /// </summary>
        protected void OnMouseMove(MouseEventArgs e)
        {
            // GetLayout returns null when the source is neither the viewport nor its direct child,
            // and the next line uses the result without a check, so this handler needs events
            // raised on the viewport.
            ViewportLayout viewPortLayout = GetLayout(e);
            // While the camera moves or any viewport action mode is active, nothing is picked and
            // the current highlight is dropped.
            if (_cameraIsMoving || viewPortLayout.ActionMode != actionType.None)
            {
                DeSelectAll();
                return;
            };

            // The WPF position is converted to the System.Drawing point that the picking calls
            // take.
            System.Drawing.Point p = RenderContextUtility.ConvertPoint(e.GetPosition(viewPortLayout));
            try
            {
                // Viewport selection is cleared on every move, so only the element under the
                // cursor stays selected.
                viewPortLayout.Entities.ClearSelection();
                viewPortLayout.Labels.ClearSelection();

                // Return -1 if no label is under mouse cursor.
                int labIndex = viewPortLayout.GetLabelUnderMouseCursor(p, true);
                if (labIndex >= 0)
                {
                    Label label = viewPortLayout.Labels[labIndex];

                    // A non-selectable label is ignored and the earlier highlight fields stay as
                    // they are. The cast leaves _labelToEdit null when the label is not a
                    // LeaderAndText.
                    if (label.Selectable)
                    {
                        _labelToEdit = label as LeaderAndText;
                        label.Selected = true;
                        _selectedElement = label;

                        Mouse.OverrideCursor = Cursors.Hand;
                        // Repainting.
                        viewPortLayout.Invalidate();
                    }
                }
                else
                {
                    // Return -1 if no entity is under mouse cursor.
                    int entIndex = viewPortLayout.GetEntityUnderMouseCursor(p, true);
                    if (entIndex < 0)
                    {
                        DeSelectAll();
                        return;
                    }
                    Entity ent = viewPortLayout.Entities[entIndex];
                    if (ent is Dimension)
                    {
                        _dimensionLineToEdit = ent as Dimension;
                        _dimensionLineToEdit.Selected = true;
                        _selectedElement = _dimensionLineToEdit;
                        Mouse.OverrideCursor = Cursors.Hand;
                        viewPortLayout.Invalidate();
                    }
                    else if (ent is LinearPath)
                    {
                        _linearPathToEdit = ent as LinearPath;
                        _linearPathToEdit.Selected = true;
                        _selectedElement = _linearPathToEdit;
                        Mouse.OverrideCursor = Cursors.Hand;
                        viewPortLayout.Invalidate();
                    }
                    else
                    {
                        DeSelectAll();
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A single left click opens editing unless a highlighted linear path is under the cursor;
        /// a double click is passed on separately. The first press of a double click still arrives
        /// with ClickCount 1 and goes through the single-click path.
        /// </summary>
        protected void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            if (e.ClickCount == 1 && e.LeftButton == MouseButtonState.Pressed)
            {
                if (_linearPathToEdit == null || !_linearPathToEdit.Selected)
                {
                    OnViewportLayoutClicked(e);
                }
            }
            if (e.ClickCount == 2 && e.LeftButton == MouseButtonState.Pressed)
            {
                OnViewportLayoutDoubleClicked(e);
            }
        }

        /// <summary>
        /// Acts on the element OnMouseMove left highlighted: a dimension opens the editor, a
        /// highlighted label ends the check without further action, and otherwise a stored
        /// nearestEdge is reported and then cleared.
        /// </summary>
        private void OnViewportLayoutClicked(MouseButtonEventArgs e)
        {
            ViewportLayout viewPortLayout = GetLayout(e);

            if (_dimensionLineToEdit != null && _dimensionLineToEdit.Selected)
            {
                //When the user pushed the Dimension line this func will get in.
                Dimension currentDimensionLineToEdit = _dimensionLineToEdit;
                //Defined the parameter and assignment of DimEditor.
                _dimED = new DimEditor();
                // The editor is owned by the main window and placed just right of and above the
                // cursor, as computed by GetWindowLocation.
                _dimED.Owner = Application.Current.MainWindow;
                _dimED.Location = GetWindowLocation(e);
                // Without a text override the editor starts from the measured distance with at
                // most two decimals, e.g. 1234.567 becomes "1234.57" and 1200 becomes "1200".
                if (currentDimensionLineToEdit.TextOverride == null)
                {
                    _dimED.DimensionLineText.Text = currentDimensionLineToEdit.Distance.ToString("0.##");
                }
                else
                {
                    _dimED.DimensionLineText.Text = currentDimensionLineToEdit.TextOverride;
                }

                // Watching mouse presses on the owner lets OnLostFocus close the editor when the
                // user clicks outside it; the Closed handler removes that hook again.
                Mouse.AddPreviewMouseDownHandler(_dimED.Owner, OnLostFocus);

                _dimED.Closed += (s, e1) => { Mouse.RemovePreviewMouseDownHandler(_dimED.Owner, OnLostFocus); };

                // Clicking OK with text containing the infinity sign, or text that double.TryParse
                // rejects under the current culture, leaves the editor open and nothing changes.
                _dimED.OkButton.Click += (s, e1) =>
                {
                    if (_dimED.DimensionLineText.Text.Contains("∞"))
                    {
                        return;
                    }
                    double dimLineVal;
                    if (!double.TryParse(_dimED.DimensionLineText.Text, out dimLineVal))
                    {
                        return;
                    }
                    if (currentDimensionLineToEdit != null)
                    {
                        // The dimension captured when the editor opened is used, not whatever is
                        // hovered now; its EntityData is passed along with the new value.
                        setDimLineValue(dimLineVal, currentDimensionLineToEdit.EntityData);
                    }
                    _dimED.Close();
                    viewPortLayout.Invalidate();
                };

                // Marking the press handled keeps it from reaching further handlers.
                e.Handled = true;
                _dimED.Show();
            }
            else if (_labelToEdit != null && _labelToEdit.Selected)
            {
            }
            else if (nearestEdge != null)
            {
                // EntityData is shown as text; when it is not a string the message shows an empty
                // edge name.
                string l = nearestEdge.EntityData as string;
                MessageBox.Show(string.Format("Edge {0} clicked.", l));
                Mouse.OverrideCursor = null;
                // Repainting.
                viewPortLayout.Invalidate();
                nearestEdge = null;
            }
        }
        /// <summary>
        /// Returns the first number found in the text, or the whole text unchanged when it contains
        /// no digit; e.g. "12.5 kN" gives "12.5".
        /// </summary>
        private String GetNumberTextOnly(String textWithNumber)
        {
            Match match = Regex.Match(textWithNumber, _numberPattern);
            if (match.Success)
            {
                return match.Value;
            }
            return textWithNumber;
        }
        private void OnViewportLayoutDoubleClicked(MouseButtonEventArgs e)
        {
        }

        private void setDimLineValue(double val, object entityData)
        {

        }
        private void setDimLineValue_Loads(double val, object entityData)
        {

        }
        private void setDimLineValue_Slab(double val, object entityData)
        {

        }
        private void setDimLineValue_Bracket(double val, object entityData)
        {

        }
        private void setLoadLabelValue(double val, string nameProp)
        {

        }
        private void setLoadLabelValue_ComplexLoads(double val, string nameProp)
        {

        }
        private void setLoadLabelValue_SimpleLoads(double val, string nameProp)
        {

        }

        private void setLoadLabelValue_BracketLoads(double val, string nameProp)
        {

        }

        /// <summary>
        /// Registered on the owner window while the editor is open: a press whose position,
        /// relative to the editor, falls outside its bounds closes it.
        /// </summary>
        private void OnLostFocus(object sender, MouseButtonEventArgs e)
        {
            Point p = e.GetPosition(_dimED);
            if (_dimED != null && !isValidMousePoint(p, _dimED.ActualWidth, _dimED.ActualHeight))
            {
                _dimED.Close();
            }
        }

        /// <summary>
        /// Bounds are inclusive: with width 200, X = 200 counts as inside and 200.5 as outside;
        /// negative coordinates are always outside.
        /// </summary>
        private bool isValidMousePoint(Point point, double expectedWidth, double expectedHeight)
        {
            return (point.X >= 0)
                && (point.Y >= 0)
                && (point.X <= expectedWidth)
                && (point.Y <= expectedHeight);
        }

        /// <summary>
        /// Scales the percentage to an alpha byte with integer arithmetic, e.g. 50 gives 255 * 50 /
        /// 100 = 127, sets it on a white diffuse colour of the "beton" material and asks for a
        /// repaint. The lookup needs a material named "beton" in Materials, which the private
        /// constructor provides.
        /// </summary>
        public void TransparencyValueChanged(int transparency)
        {
            var mat = Materials.Where(n => n.Name == "beton").FirstOrDefault();
            int opacity = (255 * transparency) / 100;
            mat.Diffuse = Color.FromArgb(opacity, Color.White);
            RequestInvalidate();
        }

        /// <summary>
        /// Does nothing when _selectedElement is null; otherwise clears every stored hover field
        /// and its Selected flag, resets the cursor and requests a repaint.
        /// </summary>
        private void DeSelectAll()
        {
            if (_selectedElement == null)
                return;
            if (_dimensionLineToEdit != null)
            {
                _dimensionLineToEdit.Selected = false;
                _dimensionLineToEdit = null;
            }
            if (_labelToEdit != null)
            {
                _labelToEdit.Selected = false;
                _labelToEdit = null;
            }
            if (_linearPathToEdit != null)
            {
                _linearPathToEdit.Selected = false;
                _linearPathToEdit = null;
            }
            _selectedElement = null;
            Mouse.OverrideCursor = null;
            RequestInvalidate();
        }

        /// <summary>
        /// PointToScreen yields device pixels; the offset of 20 right and 20 up is added there and
        /// the sum is divided by the DPI scale to get WPF units. At 144 DPI (M11 = 1.5) a screen X
        /// of 1000 gives (1000 + 20) * 96 / 144 = 680.
        /// </summary>
        private Point GetWindowLocation(MouseEventArgs e)
        {
            ViewportLayout viewPortLayout = GetLayout(e);

            Point pointInView = e.GetPosition(viewPortLayout);

            Point pointRelativeToScreen = viewPortLayout.PointToScreen(pointInView);

            // The event source must be a FrameworkElement attached to a presentation source for
            // the DPI to be read.
            var source = PresentationSource.FromVisual((FrameworkElement)e.Source);
            double dpiX = 96.0 * source.CompositionTarget.TransformToDevice.M11;
            double dpiY = 96.0 * source.CompositionTarget.TransformToDevice.M22;

            pointInView.X = (pointRelativeToScreen.X + 20) * 96 / dpiX;
            pointInView.Y = (pointRelativeToScreen.Y - 20) * 96 / dpiY;
            return pointInView;
        }

        /// <summary>
        /// Takes the view controller's model as the current position; _position stays null when the
        /// model does not implement IPosition.
        /// </summary>
        private void getCurrentPosition()
        {
            IViewController controller = m_serviceProvider.GetService<IViewController>();

            _position = controller.Model as IPosition;
        }

        /// <summary>
        /// Only the "MainLinearUnit" and "MainPointloadUnit" names update a display unit; any other
        /// property name leaves the fields as they are. The cast assumes the unit passed matches
        /// the named kind.
        /// </summary>
        public void OnMeasurementUnitChanged(object sender, string propertyName, MeasurementUnit unit)
        {
            switch (propertyName)
            {
                case "MainLinearUnit":
                    _linearDisplayUnit = (MeasurementUnit<Linear>)unit;
                    break;
                case "MainPointloadUnit":
                    _pointloadDisplayUnit = (MeasurementUnit<Pointload>)unit;
                    break;

                default:
                    break;
            }

        }
        /// <summary>
        /// Resolves the viewport from the event source: the source itself if it is a
        /// ViewportLayout, else its direct logical parent when that is one, otherwise null. Deeper
        /// nesting is not searched.
        /// </summary>
        private ViewportLayout GetLayout(MouseEventArgs args)
        {
            if (args != null)
            {
                if (args.Source != null)
                {
                    if (typeof(ViewportLayout).IsAssignableFrom(args.Source.GetType()))
                        return (ViewportLayout)args.Source;
                    if (typeof(FrameworkElement).IsAssignableFrom(args.Source.GetType()))
                    {
                        FrameworkElement elm = (FrameworkElement)args.Source;
                        if (elm.Parent != null)
                        {
                            if (typeof(ViewportLayout).IsAssignableFrom(elm.Parent.GetType()))
                                return (ViewportLayout)elm.Parent;
                        }
                    }
                }
            }

            return null;
        }
    }
}
