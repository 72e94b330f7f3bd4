/*
 * Hosts a 3D viewport layout that ties its redraw and zoom-to-fit to whatever IRequestSource is
 * bound to it. Setting RequestSource moves the event subscriptions from the old source to the new
 * one. Loading and unloading switch the shared 3D graphics service's Enable3D flag on and off.
 * Disposal raises Disposing, clears DataContext and RequestSource, then raises Disposed. Planar
 * reflections, silhouettes and shadows are switched off before every render.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using devDept.Eyeshot;
using devDept.Graphics;
using SOLRITO.Contracts;
using SOLRITO.Windows.Controls.Graphic3D.ViewModel;
using SOLRITO.Project;

namespace SOLRITO.Windows.Controls.Graphic3D.Controls
{
    /// <summary>
    /// 2ÉDÉrÉÖÅ[É|Å[Égåh
    /// </summary>
    public partial class View3DViewportLayout : ViewportLayout
    {
        /// <summary>
        /// éãÇﬂÇÍÇÈÇ±Ç∆Çå¾åÍÇ∑ÇÈÉCÉxÉìÉg
        /// </summary>
        public static readonly RoutedEvent DisposingEvent = EventManager.RegisterRoutedEvent("Disposing", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(View3DViewportLayout));

        /// <summary>
        /// éãÇﬂÇÈÇ±Ç∆Çé¶Ç∑ÉCÉxÉìÉg
        /// </summary>
        public static readonly RoutedEvent DisposedEvent = EventManager.RegisterRoutedEvent("Disposed", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(View3DViewportLayout));

        /// <summary>
        /// RequestSource ÉvÉçÉpÉeÉB
        /// </summary>
        public static readonly DependencyProperty RequestSourceProperty =
            DependencyProperty.Register(nameof(RequestSource), typeof(IRequestSource), typeof(View3DViewportLayout), new PropertyMetadata(null));

        /// <summary>
        /// Set by Dispose whether or not disposing is true, so any second Dispose call returns at
        /// once and does not raise the routed events again.
        /// </summary>
        private bool m_isDisposed = false;

        /// <summary>
        /// 3DÉrÉÖÅ[É|Å[Égåhï€éùÉNÉâÉXÇÃêVÇµÇ¢ÉCÉìÉXÉ^ÉìÉXÇèâä˙âªÇµÇ‹Ç∑ÅB
        /// </summary>
        public View3DViewportLayout()
        {
            this.InitializeComponent();

            // Registers the dash pattern {4, -2} under the key "Dash", so entities can refer to it
            // by that name.
            this.LineTypes.Add("Dash", new float[] { 4, -2 });

            // Turns on lighting for the view cube icon that the layout returns.
            this.GetViewCubeIcon().Lighting = true;

            // ÉçÅ[Éhéûê›íË
            this.Loaded += (s, e) =>
            {
                // Skipped in the designer, so the designer never looks up application services.
                if (!DesignerProperties.GetIsInDesignMode(this))
                {
                    // ÉçÅ[Éh
                    IGraphic3DService service = ApplicationServices.getSingletonService<IGraphic3DService>();
                    // When no IGraphic3DService singleton is registered, loading does nothing
                    // else.
                    if (service != null)
                        service.Enable3D = true;
                }
            };

            // çÌèúéûÇÃê›íË
            this.Unloaded += (s, e) => {
                // Undoes the Loaded handler. The flag lives on a singleton, so whichever Loaded or
                // Unloaded ran last, across all instances, sets its value.
                if (!DesignerProperties.GetIsInDesignMode(this))
                {
                    // àÍâû
                    IGraphic3DService service = ApplicationServices.getSingletonService<IGraphic3DService>();
                    // When the service is missing, unloading leaves nothing to reset.
                    if (service != null)
                        service.Enable3D = false;
                }
            };
        }

        /// <summary>
        /// RequestSource ÉvÉçÉpÉeÉBÇÃéÊìæÇÊÇ—ê›íËÇè
        /// </summary>
        public IRequestSource RequestSource
        {
            // Reads the dependency property, so a bound or styled value is returned as well as a
            // locally set one.
            get { return (IRequestSource)this.GetValue(RequestSourceProperty); }
            // SetValue reaches OnPropertyChanged, which moves the event subscriptions, so
            // assigning null here, as Dispose does, detaches the current source.
            set { this.SetValue(RequestSourceProperty, value); }
        }

        /// <summary>
        /// DependencyProperty  ÇÃílÇÃïœçXéûÇÃâºëzÉÅÉ\ÉbÉh
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            // OnPropertyChanged runs for every dependency property change. Only RequestSource gets
            // extra handling, and the base method is still called for all of them.
            var prop = e.Property;

            // RequestSource ÉvÉçÉpÉeÉB
            if (prop == RequestSourceProperty)
            {
                // RequestSource ÉvÉçÉpÉeÉBÇÃïœçXÇÉnÉìÉhÉäÉìÉOÇ∑ÇÈÅB
                this.OnRequestSourceChanged(e);
            }

            // éQè∆ÇèâäˆâªÅB
            base.OnPropertyChanged(e);
        }

        /// <summary>
        /// RequestSource ÉvÉçÉpÉeÉBÇÃïœçXÅB
        /// </summary>
        /// <param name="e"></param>
        protected void OnRequestSourceChanged(DependencyPropertyChangedEventArgs e)
        {
            // éQè∆ÇèâäˆâªÅB
            if (e.OldValue != null)
            {
                // IRequestSourceÇìæÇÈÅB
                IRequestSource oldRequestSource = (IRequestSource)e.OldValue;

                // É|ÉWÉVÉáÉìÇèâäˆâªÅB
                oldRequestSource.Invalidate -= OnInvalidateRequested;
                // Once both handlers are removed, a replaced source can no longer redraw or zoom
                // this view.
                oldRequestSource.ZoomFit -= OnZoomFitRequested;
            }

            // éQè∆Ç0Ç≈Ç»ä˘
            if (e.NewValue != null)
            {
                // IRequestSourceÇìæÇÈÅB
                IRequestSource newRequestSource = (IRequestSource)e.NewValue;

                // The same handler methods are used for += and -=, so the removal above matches
                // this subscription exactly.
                newRequestSource.Invalidate += OnInvalidateRequested;
                // A ZoomFit raised by the source reaches OnZoomFitRequested, which may skip it.
                newRequestSource.ZoomFit += OnZoomFitRequested;
            }
        }

        /// <summary>
        /// è„èëÇ´ÅB
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnInvalidateRequested(object sender, EventArgs e)
        {
            // è„èëÇ´ÅH
            this.Invalidate();
        }

        /// <summary>
        /// óvãÅÅB
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnZoomFitRequested(object sender, EventArgs e)
        {
            // If the source asks for a zoom before the native handle exists, the request is
            // dropped rather than queued. A later ZoomFit event is needed once the handle is
            // there.
            if (this.IsHandleCreated)
            {
                // ZoomFit ÉÅÉ\ÉbÉhÅB
                this.ZoomFit();
            }
        }

        /// <summary>
        /// Ç±ÇÃÉCÉìÉXÉ^ÉìÉXÇ™égópÇ≥ÇÍÇÈÇÃÇèIóπÇµÇΩÇ∆Ç´Ç…
        /// ontrolÇ™égópÇµÇƒÇ¢ÇÈÉäÉ\Å[ÉXÇâï˙Ç∑ÇÈÇÃÇ…égópÇ≥ÇÍÇ‹Ç∑ÅB
        /// </summary>
        /// <param name="disposing"></param>
        public override void Dispose(bool disposing)
        {
            // Ç∑Ç≈Ç…ébï˙Ç≥ÇÍÇƒÇ¢ÇÈÇ©
            if (m_isDisposed)
                return;
            // Handlers are raised and bindings cleared only when disposing is true; Disposed is
            // likewise raised only then.
            if (disposing)
            {
                // äeéÌóÃòaé˚Ç™ÇÕÇÃë±ÇØÇÈÇÃÇé¶ÇÈÇΩÇﬂÇÃÉCÉxÉìÉgÇî≠â
                this.fireDisposing();

                // DataContextÇÃéQè∆ÇâïÅB
                this.DataContext = null;

                // IRequestSourceé¿ëïÉNÉâÉXÇÃé¿ëïÇÃéQè∆ÇâïÅB
                this.RequestSource = null;
            }

            // é©énï˚ÇÃébï˙ÇÃê›íËÅB
            m_isDisposed = true;

            // ébï˙ÅB
            base.Dispose(disposing);

            // äeéÌóÃòaé˚Ç™ÇÕÇÃéÊÇËñêÇ–ÇéãîıÇµÇΩÇ±Ç∆Çé¶Ç∑ÉCÉxÉìÉgÇî≠âÇµÇ‹Ç∑ÅB
            if (disposing)
                this.fireDisposed();
        }

        /// <summary>
        /// REventÇî≠âÇ∑ÇÈÅB
        /// </summary>
        private void fireDisposing()
        {
            // RoutedEventArgsÇê∂ê¨ÅB
            RoutedEventArgs routedEventArgs = new RoutedEventArgs(View3DViewportLayout.DisposingEvent);

            // RoutedEventÇî≠âÇ∑ÇÈÅB
            this.RaiseEvent(routedEventArgs);
        }

        /// <summary>
        /// REventÇî≠âÇ∑ÇÈÅB
        /// </summary>
        private void fireDisposed()
        {
            // RoutedEventArgsÇê∂ê¨ÅB
            RoutedEventArgs routedEventArgs = new RoutedEventArgs(View3DViewportLayout.DisposedEvent);

            // RoutedEventÇî≠âÇ∑ÇÈÅB
            this.RaiseEvent(routedEventArgs);
        }

        /// <summary>
        /// ï`âÊ
        /// </summary>
        /// <param name="dc">ï`âÊÉåÉCÉÑ</param>
        protected override void OnRender(DrawingContext dc)
        {
            // GPUì‡â¡é⁄â∫(RenderÇÕ2âÒÅ®éÊÇËÇÓÇ¶Ç∏)
            base.Rendered.PlanarReflections = false;
            // Set on every render, so any other silhouette mode assigned elsewhere is overwritten
            // before drawing.
            base.Rendered.SilhouettesDrawingMode = silhouettesDrawingType.None;
            // Like the two settings above it, ShadowMode is reset to None on each pass.
            base.Rendered.ShadowMode = shadowType.None;

            // The base draws the scene with the settings just applied.
            base.OnRender(dc);
        }
    }
}
