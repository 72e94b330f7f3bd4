/*
 * Adapts a CompareMomentsOption for the view. IsActive and the four coefficient values read from
 * and write straight to Data; while Data is null they return false or 0.0 and ignore writes.
 * Changes on the option come back through OnDataChanged, which maps its prefixed property names to
 * this view model's notifications. Setting Data moves the PropertyChanged subscription from the
 * old object to the new one. The visibility flags, formula strings and command are view-side state
 * assigned from outside.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Input;

using ASFrame.Formula;
using ASFrame.WPF.Controls;

using SOLRITO.Project;

#endregion

namespace SOLRITO.ViewModel
{
  /// <summary>
  /// Exposes the comparison-moment coefficients of a CompareMomentsOption object to the view
  /// and forwards changes in both directions.
  /// </summary>
  public class SIA2622013CompareMomentsInputViewModel : AbstractControlViewModel
  {
    #region private fields

    private bool m_isVisible;
    private CompareMomentsOption m_data;

    /// <summary>
    /// Shared static instances let each notification reuse one argument object instead of
    /// allocating a new one per change.
    /// </summary>
    private static readonly PropertyChangedEventArgs m_isVisibleArgs = new PropertyChangedEventArgs( nameof(IsVisible));
    private static readonly PropertyChangedEventArgs m_formulaXArgs = new PropertyChangedEventArgs( nameof(FormulaX));
    private static readonly PropertyChangedEventArgs m_formulaYArgs = new PropertyChangedEventArgs( nameof(FormulaY));
    private static readonly PropertyChangedEventArgs m_dataArgs = new PropertyChangedEventArgs( nameof(Data));
    private static readonly PropertyChangedEventArgs m_isActiveArgs = new PropertyChangedEventArgs( nameof(IsActive));
    private static readonly PropertyChangedEventArgs m_a0dxArgs = new PropertyChangedEventArgs( nameof(a0dx_Value));
    private static readonly PropertyChangedEventArgs m_a0dyArgs = new PropertyChangedEventArgs( nameof(a0dy_Value));
    private static readonly PropertyChangedEventArgs m_a0dxMinArgs = new PropertyChangedEventArgs( nameof(a0dxMin_Value));
    private static readonly PropertyChangedEventArgs m_a0dyMinArgs = new PropertyChangedEventArgs( nameof(a0dyMin_Value));
    private static readonly PropertyChangedEventArgs m_a0dxMinIsVisibleArgs = new PropertyChangedEventArgs( nameof(a0dxMin_IsVisible));
    private static readonly PropertyChangedEventArgs m_a0dyMinIsVisibleArgs = new PropertyChangedEventArgs( nameof(a0dyMin_IsVisible));
    private static readonly PropertyChangedEventArgs m_setDefaultCommandArgs = new PropertyChangedEventArgs( nameof(SetDefaultCommand));

    private string m_formulaX = string.Empty;
    private string m_formulaY = string.Empty;

    /// <summary>
    /// Each operand is paired with the _Value property of the same prefix and is exposed read-only;
    /// its fields are set once here.
    /// </summary>
    private readonly IOperand m_a0dx = new VarnameOperand()
    {
      Name = "A",
      Index = string.Empty
    };

    private readonly IOperand m_a0dy = new VarnameOperand()
    {
      Name = "B",
      Index = string.Empty
    };

    private readonly IOperand m_a0dxMin = new VarnameOperand()
    {
      Name = "C",
      Index = string.Empty
    };

    private readonly IOperand m_a0dyMin = new VarnameOperand()
    {
      Name = "D",
      Index = string.Empty
    };

    private bool m_a0dxMinIsVisible;
    private bool m_a0dyMinIsVisible;

    private ICommand m_setDefaultCommand;

    #endregion

    #region public constructors

    public SIA2622013CompareMomentsInputViewModel()
    {
    }

    #endregion

    #region public properties

    public bool IsVisible
    {
      get { return m_isVisible; }

      set
      {
        if (!Equals(m_isVisible, value))
        {
          m_isVisible = value;
          firePropertyChangedEvent(m_isVisibleArgs);
        }
      }
    }

    internal CompareMomentsOption Data
    {
      get
      {
        return m_data;
      }

      set
      {
        // Unsubscribing before replacing the field stops the previous option from still pushing
        // its changes into this view model.
        if (m_data != value)
        {
          if (m_data != null)
          {
            m_data.PropertyChanged -= OnDataChanged;
          }

          m_data=value;

          if ( m_data != null)
          {
            m_data.PropertyChanged += OnDataChanged;
          }

          // An empty property name tells WPF bindings that every property changed, so all values
          // now drawn from the new Data are re-read.
          firePropertyChangedEvent( new PropertyChangedEventArgs( string.Empty ) );
        }
      }
    }

    public string Header => "Beiwerte für Vergleichsmomente";

    public string FormulaX
    {
      get { return m_formulaX; }

      set
      {
        // Compares references, so a new but equal string instance still raises the event.
        if (!ReferenceEquals(m_formulaX, value))
        {
          m_formulaX = value;
          firePropertyChangedEvent(m_formulaXArgs);
        }
      }
    }

    public string FormulaY
    {
      get { return m_formulaY; }

      set
      {
        if (!ReferenceEquals(m_formulaY, value))
        {
          m_formulaY = value;
          firePropertyChangedEvent(m_formulaYArgs);
        }
      }
    }

    public bool IsActive
    {
      get
      {
        return m_data != null && m_data.IsActive;
      }

      set
      {
        // Setters raise nothing themselves; any view update arrives when the option's own
        // PropertyChanged reaches OnDataChanged.
        if (m_data != null && !Equals(m_data.IsActive, value))
        {
          m_data.IsActive = value;
        }
      }
    }

    public string IsActive_Description => "individuelle Vergleichsmomente";

    public IOperand a0dx => m_a0dx;
    public double a0dx_Value
    {
      get
      {
        if (m_data != null)
        {
          return m_data.a0dx;
        }

        // Without Data the view reads zero instead of failing on a null dereference.
        return 0.0;
      }

      set
      {
        // Without Data, the assigned value is dropped and is not kept for a later Data.
        if (m_data != null && !Equals(m_data.a0dx, value))
        {
          m_data.a0dx = value;
        }
      }
    }

    public IOperand a0dy => m_a0dy;
    public double a0dy_Value
    {
      get
      {
        if (m_data != null)
        {
          return m_data.a0dy;
        }

        return 0.0;
      }

      set
      {
        if (m_data != null && !Equals(m_data.a0dy, value))
        {
          m_data.a0dy = value;
        }
      }
    }

    public IOperand a0dxMin => m_a0dxMin;
    public double a0dxMin_Value
    {
      get
      {
        if (m_data != null)
        {
          return m_data.a0dx_min; 
        }
        return 0.0;
      }

      set
      {
        if (m_data != null && !Equals(m_data.a0dx_min, value))
        {
          m_data.a0dx_min = value;
        }
      }
    }

    /// <summary>
    /// Held here rather than on Data, so it survives a change of Data; nothing in this class sets
    /// it.
    /// </summary>
    public bool a0dxMin_IsVisible
    {
      get { return m_a0dxMinIsVisible; }

      set
      {
        if (!Equals(m_a0dxMinIsVisible, value))
        {
          m_a0dxMinIsVisible = value;
          firePropertyChangedEvent(m_a0dxMinIsVisibleArgs);
        }
      }
    }


    public IOperand a0dyMin => m_a0dyMin;
    public double a0dyMin_Value
    {
      get
      {
        if ( m_data != null)
        {
          return m_data.a0dy_min;
        }

        return 0.0;
      }

      set
      {
        if (m_data != null && !Equals(m_data.a0dy_min, value))
        {
          m_data.a0dy_min = value;
        }
      }
    }

    public bool a0dyMin_IsVisible
    {
      get { return m_a0dyMinIsVisible; }

      set
      {
        if (!Equals(m_a0dyMinIsVisible, value))
        {
          m_a0dyMinIsVisible = value;
          firePropertyChangedEvent(m_a0dyMinIsVisibleArgs);
        }
      }
    }

    /// <summary>
    /// Nothing in this class creates the command, so it stays null until the owner assigns it.
    /// </summary>
    public ICommand SetDefaultCommand
    {
      get
      {
        return m_setDefaultCommand;
      }
      set
      {
        if (m_setDefaultCommand!=value)
        {
          m_setDefaultCommand = value;
          firePropertyChangedEvent( m_setDefaultCommandArgs);
        }
      }
    }

    public string SetDefaultCommand_Content => "Standardwerte";
    #endregion

    #region public methods

    /// <summary>
    /// Header and the descriptions are constant strings here, so the blank-name event only makes
    /// bindings re-read the current values.
    /// </summary>
    public void RefreshLanguage()
    {
      firePropertyChangedEvent( new PropertyChangedEventArgs( string.Empty ) );
    }

    #endregion

    #region private methods

    /// <summary>
    /// Only names prefixed with "CompareMoments." match, so an option raising a bare "a0dx" would
    /// not refresh the view; unmatched names are ignored.
    /// </summary>
    private void OnDataChanged(object sender, PropertyChangedEventArgs e)
    {
      switch (e.PropertyName)
      {
        case "CompareMoments." + nameof(CompareMomentsOption.IsActive):
          firePropertyChangedEvent(m_isActiveArgs);
          break;
        case "CompareMoments." + nameof(CompareMomentsOption.a0dx):
          firePropertyChangedEvent(m_a0dxArgs);
          break;
        case "CompareMoments." + nameof(CompareMomentsOption.a0dy):
          firePropertyChangedEvent(m_a0dyArgs);
          break;
        case "CompareMoments." + nameof(CompareMomentsOption.a0dx_min):
          firePropertyChangedEvent(m_a0dxMinArgs);
          break;
        case "CompareMoments." + nameof(CompareMomentsOption.a0dy_min):
          firePropertyChangedEvent(m_a0dyMinArgs);
          break;
      }
    }

    #endregion
  }
}
