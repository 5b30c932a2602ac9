/*
 * Converts a boolean to Visible when true and Collapsed when false, with InvertBoolean swapping
 * the two, and converts Visibility back to a boolean.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace aaup_gui.Converters
{
    public class BoolToVisibilityCollapsedConverter : IValueConverter
    {
        private bool invertBoolean;

        public bool InvertBoolean
        {
            get
            {
                return invertBoolean;
            }
            set
            {
                invertBoolean = value;
            }
        }

        public object Convert(object o, Type targetType, object parameter,
                              CultureInfo culture)
        {
            Visibility visibility = Visibility.Collapsed;
            // A boxed bool? is boxed as a plain bool, so this branch catches every boolean; null
            // or non-boolean input ends as Collapsed. Example: InvertBoolean true and input true
            // gives true ^ true = false, so Collapsed.
            if (o is bool?)
            {
                if (((bool?)o).Value ^ invertBoolean)
                {
                    visibility = Visibility.Visible;
                }
                return visibility;
            }
            if (o is bool && (((bool)o) ^ invertBoolean))
            {
                visibility = Visibility.Visible;
            }
            return visibility;
        }

        public object ConvertBack(object o, Type targetType,
                                  object parameter, CultureInfo culture)
        {
            // Only Visible maps to true before inversion; Hidden and Collapsed both map to false,
            // and a non-Visibility value throws on the cast.
            Visibility visibility = (Visibility)o;
            return (visibility == Visibility.Visible) ^ invertBoolean;
        }
    }
}
