/*
 * Base for view models that show one calculation-option object of type T. Assigning CalcOptions
 * stores the object, then OnCalcOptionsChanged recomputes visibility and calls OnUpdate.
 * Visibility comes from a private SimpleCondition that the constructor installs as
 * VisibilityCondition. That condition is true only while CalcOptions is non-null.
 */
#region Using Directives

using System;

using SOLRITO.Project;

using SOLRITO.ViewModel.Conditions;

#endregion

namespace SOLRITO.ViewModel
{
  /// <summary>
  /// Abstracte Basis ViewModel für Bemessungsnormen .
  /// </summary>
  public abstract class ALoadOptionViewModel<T> : AVisibilityControlViewModel where T : class, ICalcOption
  {
    #region private fields

    private T m_calcOptions;

    private string m_header = String.Empty;
    private readonly SimpleCondition m_visibilityCondition = new SimpleCondition();

    #endregion

    #region public constructors

    /// <summary>
    /// Instanziiert eine neue Single of type <see cref="ALoadOptionViewModel&lt;T&gt;" />.
    /// </summary>
    public ALoadOptionViewModel()
        : base(false, false, false, false)
    {
      IsViewControllerAttached = true;
      IsMeasurementServiceAttached = true;

      VisibilityCondition = m_visibilityCondition;
    }

    #endregion

    #region public properties

    public string Header
    {
      [System.Diagnostics.DebuggerStepThrough]
      get
      {
        return m_header;
      }

      set
      {
        if (value != m_header)
        {
          m_header = value;
          OnPropertyChanged(nameof(Header));
        }
      }
    }

    public T CalcOptions
    {
      get
      {
        return m_calcOptions;
      }

      set
      {
        // T is constrained to class, so this compares references: reassigning the same instance
        // raises nothing and skips OnUpdate.
        if (value!=m_calcOptions)
        {
          T oldValue = m_calcOptions;
          m_calcOptions = value;          
          OnCalcOptionsChanged( oldValue, value );
        }
      }
    }

    #endregion

    #region protected methods

    protected  void setVisible()
    {
      m_visibilityCondition.Condition = CalcOptions != null;
    }

    /// <summary>
    /// An override that does not call the base leaves the visibility condition stale and skips
    /// OnUpdate.
    /// </summary>
    protected virtual void OnCalcOptionsChanged( T oldValue, T newValue )
    {
      setVisible();
      OnUpdate();
    }

    #endregion
  }
}
