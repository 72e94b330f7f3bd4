/*
 * Passes got-focus and lost-focus keys to the base focus provider. When the callback reports no
 * split, it renames an X ratio key to the combined one, and it asks the callback on every event.
 */
using System;
using SOLRITO.Contracts;
using ASFrame.Extensions;

namespace SOLRITO.ViewModel
{
    internal class RohFocusProvider : FocusProvider
    {
        private readonly Func<bool> m_isSplittedRoh;

        public RohFocusProvider(IFocusService focusService, Func<bool> isSplittedRoh) : base(focusService)
        {
            m_isSplittedRoh = isSplittedRoh.ThrowIfNull(nameof(isSplittedRoh));
        }

        protected override void executeGotFocus(string parameter)
        {
            // Only the X key is remapped, e.g. "reinfArea.RohX" becomes "reinfArea.Roh"; a Y key
            // passes through.
            if (parameter.Contains("RohX") && !m_isSplittedRoh()) parameter = parameter.Replace("RohX", "Roh");
            base.executeGotFocus(parameter);
        }

        protected override void executeLostFocus(string parameter)
        {
            if (parameter.Contains("RohX") && !m_isSplittedRoh()) parameter = parameter.Replace("RohX", "Roh");
            base.executeLostFocus(parameter);
        }
    }
}
