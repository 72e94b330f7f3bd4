/*
 * Keeps a view model's IsVisible flag in step with a condition object. A derived class assigns
 * VisibilityCondition, and the setter moves the ConditionChanged subscription from the old
 * condition to the new one and copies the new condition's current value. OnVisibilityChanged
 * copies the value again on each later change. IsVisible can change only along this path, because
 * its setter is private.
 */
namespace SOLRITO.ViewModel
{
    using SOLRITO.Contracts;

    public abstract class AVisibilityControlViewModel : ViewModelBase
    {
        /// <summary>
        /// Starts false, so the control reads as hidden until a condition is assigned.
        /// </summary>
        private bool m_isVisible;
        private SOLRITO.ViewModel.Conditions.ICondition m_visibilityCondition;

        public AVisibilityControlViewModel()
        {
        }

        protected AVisibilityControlViewModel(bool viewControllerAttache, bool varNameServiceAttache, bool validationServiceAttache, bool measurementServiceAttache)
            : base(viewControllerAttache, varNameServiceAttache, validationServiceAttache, measurementServiceAttache)
        {
        }

        public bool IsVisible
        {
            get { return m_isVisible; }
            private set
            {
                // PropertyChanged is raised only on a real change, so a condition that fires with
                // an unchanged value does not trigger bindings.
                if (value != m_isVisible)
                {
                    m_isVisible = value;
                    this.OnPropertyChanged("IsVisible");
                }
            }
        }

        public SOLRITO.ViewModel.Conditions.ICondition VisibilityCondition
        {
            get { return m_visibilityCondition; }
            protected set
            {
                // Null is refused, so OnVisibilityChanged can read Condition without a null check.
                if (value == null) throw new System.ArgumentNullException("VisibilityCondition");
                if (value != m_visibilityCondition)
                {
                    // alten Condition-Handler entfernen
                    if (m_visibilityCondition != null)
                        m_visibilityCondition.ConditionChanged -= OnVisibilityChanged;

                    // neue Bedingung Speichern
                    m_visibilityCondition = value;

                    // neue Bedingung abbonieren
                    m_visibilityCondition.ConditionChanged += OnVisibilityChanged;

                    // aktuellen Wert der Bedingung holen
                    this.IsVisible = m_visibilityCondition.Condition;

                    // nachricht feuern, was sich geändert hat
                    this.OnPropertyChanged("VisibilityCondition");
                }
            }
        }

        private void OnVisibilityChanged(object sender, System.EventArgs args)
        {
            // neuen Zustand holen aus der Condition, und hier speichern
            this.IsVisible = this.VisibilityCondition.Condition;
        }
    }
}
