/*
 * Shows the installed version in the about window, read from the Version value of the tool's key
 * under HKEY_LOCAL_MACHINE.
 */
using aaup_gui.Controls;

using Microsoft.Win32;

namespace aaup_gui
{
    public partial class wAbout : aaup_gui.Controls.FXWindow
    {
        #region Constructors

        public wAbout()
        {
            InitializeComponent();

            RegistryKey baseKey = Registry.LocalMachine.OpenSubKey(@"Software\JaldeVex\America's Army Utility Package");
            this.lblVersion.Content = baseKey?.GetValue("Version")?.ToString();
            baseKey?.Close();

        }
        #endregion //Constructors

    }
}
