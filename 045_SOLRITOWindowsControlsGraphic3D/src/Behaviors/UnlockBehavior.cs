/*
 * Passes SerialNumber to the attached viewport's Unlock method when the behavior attaches, and
 * again each time SerialNumber changes while attached, including changes to null.
 */
using System.Windows;
using System.Windows.Interactivity;
using SOLRITO.Windows.Controls.Graphic3D.Controls;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    class UnlockBehavior : Behavior<View3DViewportLayout>
    {
        public static readonly DependencyProperty SerialNumberProperty =
            DependencyProperty.Register(
                nameof(SerialNumber), typeof(string), typeof(UnlockBehavior));

        public UnlockBehavior()
        {
        }

        #region Getters & Setters
        public string SerialNumber
        {
            get
            {
                return (string)GetValue(SerialNumberProperty);
            }
            set
            {
                SetValue(SerialNumberProperty, value);
            }
        }
        #endregion Getters & Setters

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            // A change made before attaching reaches TryUnlock, which does nothing until
            // AssociatedObject is set; OnAttached then passes the latest value.
            if (e.Property == SerialNumberProperty)
            {
                TryUnlock();
            }
            base.OnPropertyChanged(e);
        }

        protected override void OnAttached()
        {
            TryUnlock();
            base.OnAttached();
        }

        void TryUnlock()
        {
            if (AssociatedObject != null)
            {
                // The value is forwarded as is, so a null or unset SerialNumber reaches Unlock
                // without any check here.
                AssociatedObject.Unlock(SerialNumber);
            }
        }
    }
}
