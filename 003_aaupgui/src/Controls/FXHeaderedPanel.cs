/*
 * Makes this headered content control use a default style keyed by its own type instead of
 * HeaderedContentControl's.
 */
using System.Windows;
using System.Windows.Controls;

namespace aaup_gui.Controls
{
    public class FXHeaderedPanel : HeaderedContentControl
    {
        static FXHeaderedPanel()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(FXHeaderedPanel), new FrameworkPropertyMetadata(typeof(FXHeaderedPanel)));
        }
    }
}
