using System;

namespace aaup_gui
{
    /// <summary>
    /// Method that represents the current button command handler.
    /// </summary>
    /// <param name="target">Object that is the target of the delegate.</param>
    public delegate void ButtonCommandHandler(object target);
}
