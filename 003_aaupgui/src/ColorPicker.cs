using System.Windows.Media;

namespace aaup_gui
{
    /// <summary>
    /// Method that represents the address of a method with a perticular type
    /// parameter and return type.
    /// </summary>
    /// <param name="color">Parameter of type Color.</param>
    /// <returns>Returns a Color type.</returns>
    public delegate Color ColorCallback(Color color);
    public delegate object DoEventsDelegate(object arg);
}
