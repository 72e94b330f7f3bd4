/*
 * A layout command whose Execute only checks its argument and throws ArgumentNullException when no
 * docking control is passed.
 */
using SOLRITO.Windows.Docking.Config;
using SOLRITO.Windows.Docking.Controllers;
using SellaVia.Common;
using System;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    internal class CreateNewLayoutCommand : AbstractLayoutCommand
    {
        public CreateNewLayoutCommand(LayoutController layoutController) : base(layoutController)
        { }

        /// <summary>
        /// Reports that it can run for any argument, including null, so CanExecute cannot be used
        /// to screen out a missing docking control.
        /// </summary>
        public override bool CanExecute(RadDocking parameter)
        {
            return true;
        }

        public override void Execute(RadDocking parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }
        }
    }
}
