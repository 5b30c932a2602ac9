using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace aaup_gui.ResourceManager
{
    /// <summary>
    /// Interface that exposes accessible resource methods.
    /// </summary>
    public interface IResourceManager
    {
        /// <summary>
        /// Return a resource dictionary from the known tables.
        /// </summary>
        /// <param name="o">Object to restrict search by assembly.</param>
        /// <param name="name">Name of the requested dictionary object.</param>
        /// <returns>The requested object.</returns>
        ResourceDictionary GetResourceDictionary(object o, string name);

        byte[] GetByteArray(object o, string key);

        Cursor GetCursor(object o, string key);

        DataTemplate GetDataTemplate(object o, string name);

        DrawingImage GetDrawingImage(object o, string name);

        FrameworkElement GetElement(object o, string name);

        ImageSource GetImageSource(object o, string name);

        Image GetImage(object o, string name);

        Model3DGroup GetModel3DGroup(object o, string name);

        Style GetStyle(object o, string name);

        string GetString(object o, string key);

        string GetExceptionMessage(object o, string key);

        string GetString(object o, string key, CultureInfo info);

        T Get<T>(object o, string key) where T : class;

        ResourceDictionary GetExternalResourceDictionary(string xamlFilename, CultureInfo culture);

        ResourceDictionary GetExternalResourceDictionary(string xamlFilename);
    }
}
