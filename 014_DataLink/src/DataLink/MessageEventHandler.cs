/*
 * Declares a delegate type for handlers that take a sender and plain EventArgs.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace DataLink
{
    public delegate void MessageEventHandler(object sender, EventArgs e);

}
