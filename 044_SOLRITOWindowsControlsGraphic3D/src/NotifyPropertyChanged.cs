using System;
using System.ComponentModel;

namespace SOLRITO.Windows.Controls.Graphic3D
{
    /// <summary>
    /// HandlerProperty Changed된 속성들을 바인딩할 수 있도록 해주는 기본인터페이스
    /// 자식class는 firePropertyChanged()를 쓰면됨.
    /// </summary>
    [Serializable]
    public abstract class NotifyPropertyChanged : INotifyPropertyChanging, INotifyPropertyChanged
    {
        #region Events

        /// <summary>
        /// hander property change 이벤트 핸들러.(Binding of property change event)
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangingEventHandler PropertyChanging;

        /// <summary>
        /// hander property change 이벤트 핸들러.(Binding of property change event)
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        public NotifyPropertyChanged()
        {
        }

        /// <summary>
        /// Call before the value changes so handlers still see the old value; an override that
        /// skips base never raises PropertyChanging.
        /// </summary>
        protected virtual void firePropertyChanging(PropertyChangingEventArgs args)
        {
            // Does nothing with no subscribers, including after deserialization, because the event
            // fields are not serialized.
            PropertyChanging?.Invoke(this, args);
        }
        
        /// <summary>
        /// Call after the new value is stored.
        /// </summary>
        protected void firePropertyChanged(PropertyChangedEventArgs args)
        {
            PropertyChanged?.Invoke(this, args);
        }
    }
}
