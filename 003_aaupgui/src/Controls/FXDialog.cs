using System.Linq;
using System.Windows;

namespace aaup_gui.Controls
{
    /// <summary>
    /// A dialog window; ActiveModalWindow is the application's active window, which message
    /// windows take as their owner.
    /// </summary>
    public class FXDialog : Window
    {
        public static Window ActiveModalWindow
        {
            get
            {
                return Application.Current == null ? null : Application.Current.Windows.OfType<Window>().FirstOrDefault(w => w.IsActive);
            }
        }
    }
}
