/*
 * Describes a theme by its name, its system flag and its resource dictionary.
 */
using System.Windows;

namespace aaup_gui.Themes
{
	public interface ITheme
    {
        bool IsSystemTheme { get; }

        string Name { get; }

        ResourceDictionary ResourceDictionary { get; }
    }
}
