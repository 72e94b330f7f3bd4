/*
 * Declares two plain EventHandler events, Invalidate and ZoomFit, for an implementing source to
 * raise.
 */
using System;

namespace SOLRITO.Windows.Controls.Graphic3D.ViewModel
{
    public interface IRequestSource
    {
        event EventHandler Invalidate;
        event EventHandler ZoomFit;
    }

}
