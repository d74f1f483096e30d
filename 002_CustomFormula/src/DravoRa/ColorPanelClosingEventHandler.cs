/*
 * Internal delegate for handlers that receive the sender and plain EventArgs.
 */
using System;

namespace DravoRa
{
    internal delegate void ColorPanelClosingEventHandler(
        object sender, EventArgs e);
}
