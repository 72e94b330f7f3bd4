// Stand-in for devDept Eyeshot (devDept.Eyeshot): the WPF viewport control with its entity, label, block, layer, text style and material lists; nothing is drawn.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Controls;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using devDept.Graphics;
using Label = devDept.Eyeshot.Labels.Label;

namespace devDept.Eyeshot
{
    public enum viewType
    {
        Dimetric
    }

    public enum rendererType
    {
        Native,
        OpenGL,
        Direct3D
    }

    public enum actionType
    {
        None
    }

    public class Camera
    {
        internal Camera(viewType view)
        {
            View = view;
        }

        internal viewType View { get; }
    }

    public class Layer
    {
    }

    public class TextStyle
    {
    }

    public class Block
    {
        public Block(string name)
        {
        }

        public string Description { get; set; }

        public EntityList Entities { get; } = new EntityList();

        public void Dispose()
        {
            Entities.Clear();
        }
    }

    public class EntityList : List<Entity>
    {
        public void ClearSelection()
        {
            ForEach(e => e.Selected = false);
        }
    }

    public class LabelList : List<Label>
    {
        public void ClearSelection()
        {
            ForEach(l => l.Selected = false);
        }
    }

    public class WorkCompletedEventArgs : EventArgs
    {
    }

    public class WorkFailedEventArgs : EventArgs
    {
        public Exception Error { get; set; }
    }

    public class Viewport
    {
        internal Viewport(ViewportLayout owner)
        {
            Owner = owner;
        }

        private ViewportLayout Owner { get; }

        public Size Size => Owner.Size;

        /// <summary>Writes a blank image of the viewport's size, times the scale.</summary>
        public void WriteToFileRaster(float scale, string fileName, ImageFormat format, bool transparentBackground, bool antialiasing)
        {
            var size = new Size(Math.Max(1, (int)(Size.Width * scale)), Math.Max(1, (int)(Size.Height * scale)));
            using (Bitmap bitmap = Owner.RenderToBitmap(size, transparentBackground, antialiasing))
                bitmap.Save(fileName, format);
        }
    }

    public class CoordinateSystemIcon
    {
        public bool Visible { get; set; } = true;
    }

    public class ViewCubeIcon
    {
        public bool Lighting { get; set; }
    }

    public class DisplayModeSettingsRendered
    {
        public bool PlanarReflections { get; set; }

        public silhouettesDrawingType SilhouettesDrawingMode { get; set; }

        public shadowType ShadowMode { get; set; }
    }

    public class ViewportLayout : Control, IDisposable
    {
        private readonly CoordinateSystemIcon m_coordinateSystemIcon = new CoordinateSystemIcon();
        private readonly ViewCubeIcon m_viewCubeIcon = new ViewCubeIcon();
        private viewType m_view;

        public ViewportLayout()
        {
            Viewports = new List<Viewport> { new Viewport(this) };
        }

        public class CameraMoveEventArgs : EventArgs
        {
        }

        public EntityList Entities { get; } = new EntityList();

        public LabelList Labels { get; } = new LabelList();

        public List<Block> Blocks { get; } = new List<Block>();

        public List<Layer> Layers { get; } = new List<Layer>();

        public List<TextStyle> TextStyles { get; } = new List<TextStyle>();

        public List<Material> Materials { get; } = new List<Material>();

        public Dictionary<string, float[]> LineTypes { get; } = new Dictionary<string, float[]>();

        public List<Viewport> Viewports { get; }

        public DisplayModeSettingsRendered Rendered { get; } = new DisplayModeSettingsRendered();

        public rendererType Renderer { get; set; }

        public bool AskForDirect3DLevel9_3 { get; set; }

        public actionType ActionMode { get; set; }

        public viewType InitialView { get; set; }

        public Size Size { get; set; } = new Size(1, 1);

        public IntPtr windowHandle { get; set; }

        public bool IsHandleCreated { get; private set; }

        /// <summary>
        /// This is always false here; Eyeshot's viewport reports true while a background work unit
        /// is running.
        /// </summary>
        public bool IsBusy => false;

        public void CreateControl()
        {
            IsHandleCreated = true;
        }

        /// <summary>The stand-in accepts no serial: the control stays locked, as without a licence.</summary>
        public void Unlock(string serialNumber)
        {
        }

        public CoordinateSystemIcon GetCoordinateSystemIcon()
        {
            return m_coordinateSystemIcon;
        }

        public ViewCubeIcon GetViewCubeIcon()
        {
            return m_viewCubeIcon;
        }

        public void Invalidate()
        {
            InvalidateVisual();
        }

        /// <summary>
        /// This does nothing here; Eyeshot moves the camera so that the visible entities fit in the
        /// view.
        /// </summary>
        public void ZoomFit()
        {
        }

        public void SetView(viewType view)
        {
            m_view = view;
        }

        /// <summary>
        /// Only the view type is saved and restored here; an Eyeshot Camera records the whole
        /// camera, such as its position, rotation and zoom.
        /// </summary>
        public void SaveView(out Camera camera)
        {
            camera = new Camera(m_view);
        }

        public void RestoreView(Camera camera)
        {
            m_view = camera.View;
        }

        /// <summary>Nothing is drawn, so no label or entity is ever under the cursor.</summary>
        public int GetLabelUnderMouseCursor(Point mousePosition, bool firstOnly)
        {
            return -1;
        }

        public int GetEntityUnderMouseCursor(Point mousePosition, bool firstOnly)
        {
            return -1;
        }

        /// <summary>A blank image of the given size, white or transparent.</summary>
        public Bitmap RenderToBitmap(Size size, bool transparentBackground, bool antialiasing)
        {
            var bitmap = new Bitmap(size.Width, size.Height);
            using (var graphics = System.Drawing.Graphics.FromImage(bitmap))
                graphics.Clear(transparentBackground ? System.Drawing.Color.Transparent : System.Drawing.Color.White);
            return bitmap;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public virtual void Dispose(bool disposing)
        {
        }
    }
}
