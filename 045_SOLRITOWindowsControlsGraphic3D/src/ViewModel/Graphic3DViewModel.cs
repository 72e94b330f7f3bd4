/*
 * View model for an Eyeshot 3D view. It exposes observable collections of entities, materials,
 * labels, blocks, layers and text styles, plus a CommandProvider whose mouse and camera commands
 * forward to empty virtual handlers that derived view models override. Invalidate and ZoomFit are
 * raised only through RequestInvalidate and RequestZoomFit. The protected constructor fills the
 * collections, commands and preset materials and subscribes to Transparency changes. The public
 * constructor then sets Transparency to 50, which recolours the concrete material and requests a
 * redraw. Further helpers extract numbers from text, test mouse points against a size, clear edit
 * selection and offset mouse positions in screen space.
 */
using ASFrame.Extensions;
using ASFrame.Windows.ViewModels;
using ASFrame.WPF.Controls;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using devDept.Graphics;
using System;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Collections.ObjectModel;
using Point = System.Windows.Point;

namespace SOLRITO.Windows.Controls.Graphic3D.ViewModel
{
    public class Graphic3DViewModel : AbstractControlViewModel, IRequestSource
    {
        #region fields

        private static readonly PropertyChangedEventArgs m_entitiesArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Entities);
        private static readonly PropertyChangedEventArgs m_materialsArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Materials);
        private static readonly PropertyChangedEventArgs m_labelsArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Labels);
        private static readonly PropertyChangedEventArgs m_blocksArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Blocks);
        private static readonly PropertyChangedEventArgs m_layersArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Layers);
        private static readonly PropertyChangedEventArgs m_textStylesArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.TextStyles);
        private static readonly PropertyChangedEventArgs m_transparencyArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Transparency);
        private static readonly PropertyChangedEventArgs m_autoInvalidateArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.AutoInvalidate);
        private static readonly PropertyChangedEventArgs m_commandsArgs = EventExtensions.CreatePropertyChangedArgs<Graphic3DViewModel>(o => o.Commands);

        /// <summary>
        /// Matches an optional sign, one digit, then any run of digits and commas, then an optional
        /// dot followed by digits; commas act as grouping and the dot as decimal separator.
        /// </summary>
        private const string _numberPattern = "([+-]?[0-9](?:,?[0-9]*)*(?:\\.[0-9]*)?)";

        private readonly IServiceProvider m_serviceProvider;
        private ObservableCollection<Entity> m_entities;
        private ObservableCollection<Material> m_materials;
        private ObservableCollection<Label> m_labels;
        private ObservableCollection<Block> m_blocks;
        private ObservableCollection<Layer> m_layers;
        private ObservableCollection<TextStyle> m_textStyles;
        private double m_transparency;
        private bool m_autoInvalidate;
        private CommandProvider m_commands;
        private LeaderAndText _labelToEdit;
        private Dimension _dimensionLineToEdit;
        private LinearPath _linearPathToEdit;
        /// <summary>
        /// DeSelectAll checks this first; the three edit fields above are cleared only while it is
        /// non-null.
        /// </summary>
        private object _selectedElement;


        #endregion fields
        #region construction

        /// <summary>
        /// Protected, so it runs only from the public constructor or a derived class. Every
        /// instance therefore gets its collections, commands and materials before the service
        /// provider is stored.
        /// </summary>
        protected Graphic3DViewModel()
        {
            Materials = new ObservableCollection<Material>();
            Entities = new ObservableCollection<Entity>();
            Labels = new ObservableCollection<Label>();
            Blocks = new ObservableCollection<Block>();
            Layers = new ObservableCollection<Layer>();
            TextStyles = new ObservableCollection<TextStyle>();

            // Four commands are wired here, each through ExecutionProxy, so a virtual handler runs
            // only for a non-null argument of the matching event type. The three work commands
            // stay null.
            Commands = new CommandProvider()
            {
                MouseMoveCommand = new DelegateCommand(CommandProvider.ExecutionProxy<MouseEventArgs>(OnMouseMove)),
                PreviewMouseDownCommand = new DelegateCommand(CommandProvider.ExecutionProxy<MouseButtonEventArgs>(OnPreviewMouseDown)),
                CameraMoveBeginCommand = new DelegateCommand(CommandProvider.ExecutionProxy<ViewportLayout.CameraMoveEventArgs>(OnCameraMoveBegin)),
                CameraMoveEndCommand = new DelegateCommand(CommandProvider.ExecutionProxy<ViewportLayout.CameraMoveEventArgs>(OnCameraMoveEnd))
            };

            // Subscribes through the weak event manager, filtered to the Transparency property
            // name. The value is cast to int before the handler runs, so 62.9 becomes 62.
            // Transparency starts at 0, so the public constructor's later assignment of 50
            // triggers the first recolour.
            PropertyChangedEventManager.AddHandler(this, (s, e) => TransparencyValueChanged((int)Transparency), m_transparencyArgs.PropertyName);

            #region colors

            // Loads the concrete texture from a resource in this assembly through a pack URI and
            // hands the stream to the Bitmap.
            var stream = System.Windows.Application.GetResourceStream(new Uri("pack://application:,,,/SOLRITO.Windows.Controls.Graphic3D;component/Images/beton.jpg"));
            var img = new System.Drawing.Bitmap(stream.Stream);
            var concrete = new Material("beton", System.Drawing.Color.FromArgb(100, 100, 100), System.Drawing.Color.White, 1, 0, img) { Density = 0.0025 };
            var aqua = new Material("aqua", System.Drawing.Color.FromArgb(255, System.Drawing.Color.Aqua));
            var steelBlue = new Material("steelBlue", System.Drawing.Color.FromArgb(255, System.Drawing.Color.SteelBlue));
            var green = new Material("green", System.Drawing.Color.FromArgb(255, System.Drawing.Color.GreenYellow));
            var column = new Material("column", System.Drawing.Color.FromArgb(255, System.Drawing.Color.Gray));
            var sheet = new Material("sheet", System.Drawing.Color.FromArgb(255, System.Drawing.Color.SkyBlue));
            var anchor = new Material("anchor", System.Drawing.Color.FromArgb(255, System.Drawing.Color.SteelBlue));
            var red = new Material("red", System.Drawing.Color.FromArgb(255, System.Drawing.Color.Red));

            // Concrete goes in first under the name "beton", which TransparencyValueChanged looks
            // up.
            Materials.Add(concrete);
            Materials.Add(steelBlue);
            Materials.Add(aqua);
            Materials.Add(green);
            Materials.Add(column);
            Materials.Add(sheet);
            Materials.Add(anchor);
            Materials.Add(red);

            #endregion colors
        }

        public Graphic3DViewModel(IServiceProvider serviceProvider) : this()
        {
            // Stored only after the protected constructor has finished.
            m_serviceProvider = serviceProvider.ThrowIfNull(nameof(serviceProvider));

            // Transparency settings
            Transparency = 50;
        }

        #endregion construction

        #region properties

        public ObservableCollection<Entity> Entities
        {
            get => m_entities;
            set
            {
                // Compares by reference: assigning the same collection raises nothing. Replacing a
                // collection notifies bindings, while changes inside a collection are reported by
                // the ObservableCollection's own CollectionChanged.
                if (m_entities != value)
                {
                    m_entities = value;
                    firePropertyChangedEvent(m_entitiesArgs);
                }
            }
        }
        public ObservableCollection<Label> Labels
        {
            get => m_labels;
            set
            {
                if (m_labels != value)
                {
                    m_labels = value;
                    firePropertyChangedEvent(m_labelsArgs);
                }
            }
        }


        public ObservableCollection<Material> Materials
        {
            get => m_materials;
            set
            {
                if (m_materials != value)
                {
                    m_materials = value;
                    firePropertyChangedEvent(m_materialsArgs);
                }
            }
        }

        public ObservableCollection<Block> Blocks
        {
            get => m_blocks;
            set
            {
                if (m_blocks != value)
                {
                    m_blocks = value;
                    firePropertyChangedEvent(m_blocksArgs);
                }
            }
        }

        public ObservableCollection<Layer> Layers
        {
            get => m_layers;
            set
            {
                if (m_layers != value)
                {
                    m_layers = value;
                    firePropertyChangedEvent(m_layersArgs);
                }
            }
        }

        public ObservableCollection<TextStyle> TextStyles
        {
            get => m_textStyles;
            set
            {
                if (m_textStyles != value)
                {
                    m_textStyles = value;
                    firePropertyChangedEvent(m_textStylesArgs);
                }
            }
        }

        /// <summary>
        /// Fixed label text; it does not depend on the transparency value.
        /// </summary>
        public string Transparency_Text { get => "Transparency"; }

        public double Transparency
        {
            get => m_transparency;
            set
            {
                // object.Equals compares the boxed values, so setting the current value again
                // raises nothing.
                if (!object.Equals(m_transparency, value))
                {
                    m_transparency = value;
                    firePropertyChangedEvent(m_transparencyArgs);
                }
            }
        }

        public bool AutoInvalidate
        {
            get => m_autoInvalidate;
            set
            {
                if (!object.Equals(m_autoInvalidate, value))
                {
                    m_autoInvalidate = value;
                    firePropertyChangedEvent(m_autoInvalidateArgs);
                }
            }
        }

        public CommandProvider Commands
        {
            get => m_commands;
            set
            {
                if (m_commands != value)
                {
                    m_commands = value;
                    firePropertyChangedEvent(m_commandsArgs);
                }
            }
        }

        #endregion properties

        #region events

        public event EventHandler Invalidate;
        public event EventHandler ZoomFit;

        #endregion events

        #region request source implementation

        public void RequestInvalidate()
        {
            // Raised synchronously on the calling thread; with no subscribers the call does
            // nothing.
            Invalidate?.Invoke(this, EventArgs.Empty);
        }
        public void RequestZoomFit()
        {
            ZoomFit?.Invoke(this, EventArgs.Empty);
        }

        #endregion request source implementation

        #region handlers
        /// <summary>
        /// Empty hook reached through MouseMoveCommand; derived view models override it.
        /// </summary>
        protected virtual void OnMouseMove(MouseEventArgs e)
        {
        }

        protected virtual void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
        }
        protected virtual void OnViewportLayoutClicked(MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// Hooks for the start and end of a camera move, reached through the two camera commands.
        /// </summary>
        protected virtual void OnCameraMoveBegin(devDept.Eyeshot.ViewportLayout.CameraMoveEventArgs e)
        {

        }
        protected virtual void OnCameraMoveEnd(devDept.Eyeshot.ViewportLayout.CameraMoveEventArgs e)
        {

        }

        #endregion event handler

        #region private methods

        string GetNumberTextOnly(string textWithNumber)
        {
            // Returns the first number found, with its sign and separators, or the whole input
            // when nothing matches. For "Length: -1,234.5 m" the result is "-1,234.5".
            var match = System.Text.RegularExpressions.Regex.Match(textWithNumber, _numberPattern);
            if (match.Success)
            {
                var numberText = match.Value;
                return numberText;
            }
            return textWithNumber;
        }


        bool isValidMousePoint(Point point, double expectedWidth, double expectedHeight)
        {
            // Bounds are inclusive: with a width of 800, an X of 800 is valid and 800.5 is not.
            // Negative coordinates are rejected.
            bool checkMouseCoordinateInScope = point.X >= 0 &&
                point.Y >= 0 && point.X <= expectedWidth &&
                point.Y <= expectedHeight;
            return checkMouseCoordinateInScope;
        }

        /// <summary>
        /// Sets the alpha of the concrete material's diffuse colour from a value between 0 and 100,
        /// then asks the view to redraw. It relies on a material named "beton" being present in
        /// Materials. Values outside 0–100 give an alpha outside 0–255, which Color.FromArgb
        /// rejects with ArgumentException.
        /// </summary>
        protected virtual void TransparencyValueChanged(int transparency)
        {
            Material transparent = Materials.Where(n => n.Name == "beton").FirstOrDefault();
            // prepared 0.0 -> 0 / 25.0 -> 63 / 50.0 -> 127 / 100.0 -> 255
            int alpha = 255 * transparency / 100;

            // The alpha is computed by multiplying before dividing: 255 * 50 / 100 is 12750 / 100
            // = 127. Dividing first would give 0 for every value below 100.
            transparent.Diffuse = System.Drawing.Color.FromArgb(alpha, System.Drawing.Color.White);

            RequestInvalidate();
        }
        #endregion private methods

        /// <summary>
        /// Acts only when an element is recorded as selected. It clears the Selected flag on each
        /// edited entity still referenced, drops those references, removes any application-wide
        /// cursor override and requests a redraw.
        /// </summary>
        void DeSelectAll()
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

        protected Point GetWindowLocation(MouseEventArgs e)
        {
            // Needs the event source to resolve to a ViewportLayout, to be a FrameworkElement and
            // to be attached to a presentation source.
            var activeViewport = GetLayout(e);
            Point layoutPoint = e.GetPosition(activeViewport);
            // PointToScreen returns device pixels, which the lines below convert back.
            Point screenPoint = activeViewport.PointToScreen(layoutPoint);
            var source = (FrameworkElement)e.Source;
            var presentationSource = PresentationSource.FromVisual(source);
            // The device transform's scale times 96 gives the effective DPI; for example, a scale
            // of 1.5 gives 144.
            double dpiX = 96 * presentationSource.CompositionTarget.TransformToDevice.M11;
            double dpiY = 96 * presentationSource.CompositionTarget.TransformToDevice.M22;

            // Shifts the point 20 device pixels right and up, then converts it to
            // device-independent units. Screen (1000, 500) at 144 DPI becomes (1020 × 96 / 144,
            // 480 × 96 / 144) = (680, 320).
            layoutPoint.X = (screenPoint.X + 20) * 96 / dpiX;
            layoutPoint.Y = (screenPoint.Y - 20) * 96 / dpiY;
            return layoutPoint;
        }

        /// <summary>
        /// Returns the source itself when it is a ViewportLayout; otherwise it checks one level up
        /// through Parent. Deeper children or any other source give null. The method is virtual, so
        /// a derived view model can resolve the layout differently.
        /// </summary>
        protected virtual ViewportLayout GetLayout(MouseEventArgs args)
        {
            if (args?.Source != null)
            {
                if (typeof(ViewportLayout).IsAssignableFrom(args.Source.GetType()))
                    return (ViewportLayout)args.Source;
                if (typeof(FrameworkElement).IsAssignableFrom(args.Source.GetType()))
                {
                    FrameworkElement fe = (FrameworkElement)args.Source;
                    if (fe.Parent != null && typeof(ViewportLayout).IsAssignableFrom(fe.Parent.GetType()))
                        return (ViewportLayout)fe.Parent;
                }
            }
            return null;
        }
    }
}
