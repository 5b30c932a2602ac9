using System;
using System.Windows.Input;


namespace aaup_gui.Themes
{
	/// <summary>
    /// Interface to a themes manager.
    /// </summary>
    public interface IThemeManager
    {
        /// <summary>
        /// Event raised when theme is changed.
        /// </summary>
        event EventHandler ThemeChanged;

        /// <summary>
        /// String to the current active theme.
        /// </summary>
        string ActiveTheme { get; set; }

        ICommand NextThemeCommand { get; }

        /// <summary>
        /// Contains the collection of theme.
        /// </summary>
        IThemeCollection Themes { get; }

        /// <summary>
        /// Method to handle the next theme request.
        /// </summary>
        void NextTheme();

        /// <summary>
        /// Method to update the current system theme based on the active theme.
        /// </summary>
        void UpdateActiveTheme();
    }
}
