/*
 * Defines handler delegates and the answer and icon values used by message windows. MessageChoice
 * uses powers of two so that several buttons combine into one value.
 */
using System;
using System.Windows;

namespace aaup_gui
{
    public delegate void SimpleEventHandler();

    public delegate void MethodInvoker();

    [Flags()]
    public enum MessageChoice
    {
        None = 0,
        OK = 1,
        Cancel = 2,
        Yes = 4,
        No = 8,
        Help = 16
    }

    public enum MessageIcon
    {
        None = 0,
        Warning = 1,
        Error = 2,
        Question = 3,
        Information = 4
    }
}
