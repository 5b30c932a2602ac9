using System.Windows;

namespace aaup_gui.Controls
{
    /// <summary>
    /// The base of the utility's own windows (About, Updates).
    /// </summary>
    public class FXWindow : Window
    {
    }
}
