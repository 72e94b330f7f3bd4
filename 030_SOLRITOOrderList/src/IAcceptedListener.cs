/*
 * Contract for objects that receive an event-style Accepted callback.
 */
using System;

namespace SOLRITO.OrderList
{
    internal interface IAcceptedListener
    {
        void Accepted(object sender, EventArgs e);
    }
}
