/*
 * Locates an existing game install: the user picks its folder and one of the supported versions,
 * and both are stored in the game's key under HKEY_LOCAL_MACHINE (Folder and Version), where
 * BLDetermineLocation and BLMain read them.
 */
using System;
using System.Net;
using System.Windows;
using AAUP_BusinessLogic;
using Microsoft.Win32;
using aaup_gui.Controls;
using aaup_gui.Properties;

namespace aaup_gui
{
    public partial class wAddGame : Window
    {
        public wAddGame()
        {
            this.InitializeComponent();
            try
            {
                // Only a WebException is caught here; the window then still opens with no versions
                // listed, so SelectedIndex stays -1 and Save can only show its warning.
                cmbVersion.ItemsSource = new BLMain().GetSupportedGameVersions();
            }
            catch (WebException ex)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.FolderBrowserDialog folderDialog = new System.Windows.Forms.FolderBrowserDialog();
            if (folderDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                txtLocation.Text = folderDialog.SelectedPath;
            }
        }

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            // This check also keeps the later SelectedValue.ToString() from running on a null
            // value, which would throw.
            if (txtLocation.Text == String.Empty || cmbVersion.SelectedIndex == -1)
            {
                new FXMessageManager().Show("Please choose the game folder and its version", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            RegistryKey AAInstallDir;
            // On 64-bit Windows the same key is written under Wow6432Node, the 32-bit registry
            // view's path, so both branches end at the one Operations key.
            if (new BLSystemInformation().GetOperatingSystemArchitecture == 32)
            {
                // CreateSubKey opens the key when it already exists, so saving again overwrites
                // Folder and Version instead of failing.
                AAInstallDir = Registry.LocalMachine.CreateSubKey("SOFTWARE\\US Army\\America's Army\\Operations");
            }
            else
            {
                AAInstallDir = Registry.LocalMachine.CreateSubKey("SOFTWARE\\Wow6432Node\\US Army\\America's Army\\Operations");
            }
            AAInstallDir.SetValue("Folder", txtLocation.Text);
            AAInstallDir.SetValue("Version", cmbVersion.SelectedValue.ToString());
            AAInstallDir.Close();

            Close();
        }
    }
}
