using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using _3DTools;
using SOLRITO.Contracts;
using SOLRITO.Project;
using ASFrame.Extensions;
using Pririra.Graphic3D;
using Hardcodet.Util.Dependencies;
using SOLRITO.Windows.Commands;
using SellaVia.WPF.Controlls;

namespace SOLRITO.Graphic3D
{
  /// <summary>
  /// Interaction logic for View3D.xaml
  /// </summary>
  public partial class View3D : UserControl
  {
    /// <summary>
    /// Language change command dependency property.
    /// </summary>
    public static readonly DependencyProperty LanguageChangeCommandProperty = SOLRITO.Contracts.AHDBObject.Register<ILanguageChangeCommand, View3D>("LanguageChangeCommand", (ILanguageChangeCommand) null, new PropertyChangedCallback(View3D.LanguageCommand));
    /// <summary>Common content controller.</summary>
    private Graphic3DControler m_content;
    /// <summary>Language Changed command event handler.</summary>
    private LanguageChangeEventHandler m_languageChangedEventHandler;
    /// <summary>Background lambda binding.</summary>
    private LambdaBinding m_backgroundBinding;

    /// <summary>Initializes a new instance of the <see cref="SOLRITO.Graphic3D.View3D"/> class.</summary>
    public View3D()
    {
      this.InitializeComponent();
      this.trackport.WireFrame.Color = Colors.Black;
      DataContext = new View3DViewModel();
      // Clearing and restoring DataContext forces every binding to re-evaluate, so localized texts
      // pick up the new culture.
      m_languageChangedEventHandler = (sender, value, oldValue) =>
      {
        object contex = DataContext;
        DataContext = null;
        DataContext = contex;
      };
      m_content = new Graphic3DControler();
      m_content.ServiceContainer = ApplicationServices.GetInstance();
      // The controller's content is added once here; later changes swap it out rather than add a
      // second copy.
      this.trackport.Add(m_content.Content);
      this.trackport.SetViewPosition(Trackball.View.Axonometric);
      // Setting the slider fires OnTransparencyChanged, so this starts the model at 50 and
      // rebuilds the content once.
      this.TransparencySlider.Value = 50.0;
      IOptionsService service = m_content.ServiceContainer.GetService<IOptionsService>();
      if (service != null)
      {
        this.trackport.BackgroundColor = (Brush) new SolidColorBrush(service.Options3D.BackgroundColorOption.Value);
        // The binding is held in a field so it keeps tracking later background colour changes from
        // the options.
        m_backgroundBinding = LambdaBinding.BindOneWay<Color, Brush>(() => service.Options3D.BackgroundColorOption.Value,
                                                                     () => this.trackport.BackgroundColor,
                                                                     (color) =>
                                                                      (Brush) new SolidColorBrush(color));
      }
    }

    #region Language
    /// <summary>Gets or sets the container control language changed command.</summary>
    /// <value>The container control language changed command.</value>
    public ILanguageChangeCommand LanguageChangeCommand
    {
      get { return GetValue(LanguageChangeCommandProperty) as ILanguageChangeCommand; }
      set
      {
        // The property changed callback moves the handler from the old command to the new one.
        SetValue(LanguageChangeCommandProperty, value);
      }
    }

    /// <summary>Occurs when [language changed].</summary>
    private static void LanguageCommand(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
      // Runs whenever the property changes, unhooking the handler from the old command before
      // hooking the new one, so a command never fires it twice.
      View3D language = d as View3D;

      if (language != null)
      {
        ILanguageChangeCommand oldCommand = e.OldValue as ILanguageChangeCommand;
        if (oldCommand != null)
          oldCommand.Executed -= language.m_languageChangedEventHandler;
        ILanguageChangeCommand newCommand = e.NewValue as ILanguageChangeCommand;
        if (newCommand != null)
          newCommand.Executed += language.m_languageChangedEventHandler;
      }
    }

    /// <summary>Called when [loaded].</summary>
    private void OnLoaded(object sender, RoutedEventArgs e)
    {
      // Hooked on load rather than in the constructor, then refreshed once so the current culture
      // applies at once.
      LanguageChangeCommand = CommandProvider.cmdCultureChange;
      OnLanguageChanged(this, CommandProvider.cmdCultureChange.CurrentCulture, null);
    }
    #endregion

    /// <summary>Called when [transparency changed].</summary>
    private void OnTransparencyChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
    {
      // The slider range is 0 to 100, so the value is truncated to a whole percent.
      this.m_content.Transparency = (int) e.NewValue;
      // Removing and re-adding the content makes the trackport pick up the new transparency.
      this.trackport.Remove(m_content.Content);
      this.trackport.Add(m_content.Content);
    }

    /// <summary>Called when [language changed].</summary>
    private void OnLanguageChanged(object sender, System.Globalization.CultureInfo newCulture, System.Globalization.CultureInfo oldCulture)
    {
      object contex = DataContext;
      DataContext = null;
      DataContext = contex;
    }

    /// <summary>Called when [view mode clicked].</summary>
    private void OnVMClicked(object sender, RoutedEventArgs e)
    {
      // Any mode other than PanZoom switches to PanZoom; only PanZoom switches back to Trackball.
      if (this.trackport.ViewMode == ViewMode.PanZoom)
      {
        this.trackport.ViewMode = ViewMode.Trackball;
      }
      else
      {
        this.trackport.ViewMode = ViewMode.PanZoom;
      }
    }
  }
}
