/*
 * Edits the proxy settings kept in a Network subkey under HKEY_CURRENT_USER: the constructor
 * copies the stored values into the form, and Save writes them back and closes the window. The
 * stored password is never decrypted for display; a placeholder only marks that one exists. A
 * newly typed password is encrypted with DPAPI for the current user, using an entropy value kept
 * in the parent key, before it is stored.
 */
using System;
using System.Text;
using System.Windows;

using Microsoft.Win32;
using System.Security.Cryptography;

namespace aaup_gui
{
	/// <summary>
	/// Interaction logic for wOptions.xaml
	/// </summary>
	public partial class wOptions : System.Windows.Window
	{
        /// <summary>
        /// Encrypted password bytes as read from the registry; null when none is stored or loading
        /// failed.
        /// </summary>
        private byte[] registryPassword;
        /// <summary>
        /// DPAPI output for the password typed at save time.
        /// </summary>
        private byte[] currentPassword;

		public wOptions()
		{
			this.InitializeComponent();
            try
            {
                // access to registry subfolder Network and set the corresponding controls
                RegistryKey configKey = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network");
                // Convert turns a missing value into false or an empty string; if the key itself
                // is missing, OpenSubKey gives null, the next call throws, and the catch leaves
                // the form at its defaults.
                this.cbUseProxy.IsChecked = Convert.ToBoolean(configKey.GetValue("useProxy"));
                this.txtHostname.Text = Convert.ToString(configKey.GetValue("proxyHost"));
                this.txtPort.Text = Convert.ToString(configKey.GetValue("proxyPort"));
                this.txtUsername.Text = Convert.ToString(configKey.GetValue("proxyUsername"));
                this.registryPassword = (byte[])configKey.GetValue("proxyPassword");

                // if a password is set in registry
                if ((registryPassword != null) && (registryPassword.Length > 0))
                {
                    // set a default password in passwordbox (for filling)
                    passwordBox.Password = "password";
                }
            }
            catch (Exception)
            {
            }
		}

		#region event handling

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            // create the subfolder Network (there's no other way)
            RegistryKey networkKey = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\CALRELIO-Solutions\America's Army Utility Package\Network");

            // Load all values from the controlls to the corresponding registry keys
            networkKey.SetValue("useProxy", this.cbUseProxy.IsChecked.Value);       // this is not null (CheckBox with bool)
            networkKey.SetValue("proxyHost", this.txtHostname.Text);
            networkKey.SetValue("proxyPort", this.txtPort.Text);
            networkKey.SetValue("proxyUsername", this.txtUsername.Text);

            byte[] pass;

            // The password has to be encrypted
            if (passwordBox.Password != string.Empty)
            {
                // get the entropy key for the encryption from the register
                RegistryKey configKey = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\CALRELIO-Solutions\America's Army Utility Package");
                byte[] entropy = (byte[])configKey.GetValue("entropy");
                configKey.Close();

                // now encrypt the password but save the original as well
                pass = Encoding.ASCII.GetBytes(passwordBox.Password);
                // Only the same Windows user can decrypt this, and the same entropy bytes are
                // needed to unprotect it; ASCII encoding turns any non-ASCII character into '?'.
                currentPassword = ProtectedData.Protect(pass, entropy, DataProtectionScope.CurrentUser);

                // store only if the password is not the placeholder "password" that stands for the stored one
                if ((registryPassword != currentPassword) && (passwordBox.Password != "password"))
                {
                    // Leaving the box empty or at the placeholder keeps the stored password;
                    // typing literally "password" also keeps it.
                    networkKey.SetValue("proxyPassword", currentPassword);
                }
            }

            // set to null and close the window
            pass = null;
            networkKey.Close();
            Close();
        }

        #endregion Methods
	}
}
