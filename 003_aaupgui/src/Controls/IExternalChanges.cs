using System;

namespace aaup_gui.Controls
{
    /// <summary>
    /// Interface to handle external changes.
    /// </summary>
    public interface IExternalChanges
    {
        /// <summary>
        /// Event raised when IsDelayed property is changed.
        /// </summary>
        event EventHandler IsDelayedChanged;

        /// <summary>
        /// Delay notification.
        /// </summary>
        /// <returns>A class that implements the IDisposable interface.</returns>
        /// <remarks>The class returned by this method will be an internal, private class.</remarks>
        IDisposable DelayNotification();

        /// <summary>
        /// Gets a value indicating whether notification is currently being delayed.
        /// </summary>
        bool IsDelayed { get; }
    }
}
