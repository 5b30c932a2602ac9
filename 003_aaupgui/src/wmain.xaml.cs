/*
 * Main window of the utility; it connects its tabs to business-logic objects and keeps them
 * responsive with background workers and dispatcher callbacks. The constructor restores checkbox
 * and mode choices from a per-user registry key, and wMain_Closing writes them back, postponing
 * the close while the system-info worker is still busy. Window_Loaded starts the news and network
 * workers and a one-second system-info timer, subscribes to downloader and repair events, and then
 * checks the registry version entry and the installed game version. Events from the downloader and
 * repair objects reach controls only through Dispatcher.BeginInvoke. Several actions need
 * administrator rights; without them the window offers a restart through aaup_launcher.exe and
 * closes itself.
 */
using System;
using System.Diagnostics;
using System.ComponentModel;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using System.Windows.Documents;
using System.Net;
using System.IO;
using System.Security.Principal;
using System.Reflection;
using System.Collections;
using AAUP_BusinessLogic;
using Microsoft.Win32;
using ClassLibrary_WebFileDownloader;
using aaup_gui.Controls;
using aaup_gui.Properties;

namespace aaup_gui
{
	/// <summary>
	/// Interaction logic for wmain.xaml
	/// </summary>
	public partial class wMain : Window
	{
		private string newsAAUP = "";
        private string newsAA = "";
        /// <summary>
        /// One downloader serves every download; Window_Loaded subscribes its events once, and
        /// btnDownload_Click clears its downloadCancelled flag before each start.
        /// </summary>
        private BLWebFileDownloader objWebFileDownloader = new BLWebFileDownloader();
        /// <summary>
        /// Set on the UI thread in btnDownload_Click before the worker starts, then read by
        /// bw_DoWork on the worker thread.
        /// </summary>
        private bool resumeDownload = false;
        /// <summary>
        /// Shared by the system-info timer, the closing logic and the bwExited handler, so all of
        /// them see the same worker state.
        /// </summary>
        private BLSystemInformation objSystemInfo = new BLSystemInformation();
        private BLRepairInstallation objRepairInstall = new BLRepairInstallation();
        /// <summary>
        /// Download worker reused across downloads, which is why btnDownload_Click detaches its
        /// handlers before attaching them again.
        /// </summary>
        private BackgroundWorker bw = new BackgroundWorker();
        private BackgroundWorker bwNews = new BackgroundWorker();
        /// <summary>
        /// Restarts itself from its completed handler, giving a network refresh about every 30
        /// seconds for as long as the window lives.
        /// </summary>
        private BackgroundWorker bwNetworkUpdater = new BackgroundWorker();
        /// <summary>
        /// Set after the first embedded navigation so that refocusing the Live Support tab does not
        /// reload the chat page.
        /// </summary>
        private bool ircLoaded = false;
        /// <summary>
        /// Set when a close is postponed because the system-info worker was busy; Window_Loaded
        /// reads it to skip the version check.
        /// </summary>
        private bool isClosing = false;
        /// <summary>
        /// Target chosen in btnBrowse_Click and read by btnDownload_Click and bw_DoWork, so the
        /// Download button stays disabled until Browse has set it.
        /// </summary>
        private BLFile file;
        /// <summary>
        /// Parallel to kickMessages: the solution at index i belongs to the message at index i, and
        /// the selection handler reads both lists with one combo index.
        /// </summary>
        private ArrayList kickSolutions = new ArrayList();
        private ArrayList kickMessages = new ArrayList();
        private MessageBoxResult resultResumeDownload;

		public wMain()
		{
			// InitializeComponent must run first so the named checkboxes and menu items exist
			// before saved values are applied to them.
			this.InitializeComponent();

            //Load previous settings
            RegistryKey AAUPInstallDir = Registry.CurrentUser.OpenSubKey("Software\\JaldeVex\\America's Army Utility Package", false);
            // wMain_Closing stores these values by passing a bool to SetValue, which the registry
            // keeps as the text "True" or "False"; Convert.ToBoolean parses that text and turns an
            // absent (null) value into false.
            cbDCDS.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("iMaps"));
            cbSettings.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("iSettings"));
            cbPB.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("iPb"));
            cbTxt.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("iText"));
            Menu_EUpdate.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("eUpdate"));
            Menu_EInstall.IsChecked = Convert.ToBoolean(AAUPInstallDir.GetValue("eInstall"));
            AAUPInstallDir.Close();

            //Determine what scenario is selected to adjust gui.
            if (Menu_EInstall.IsChecked)
            {
                // If both modes were saved as checked, install wins because UpdateAdjustGUI then
                // clears the update item; with neither checked, the Menu_EUpdate call falls
                // through to the repair layout.
                UpdateAdjustGUI(Menu_EInstall);
            }
            else
            {
                UpdateAdjustGUI(Menu_EUpdate);
            }
		}

        /// <summary>
        /// Order matters here: the Closing handler is attached before ReWriteRegistryVersion can
        /// call Close, and the download button stays disabled until btnBrowse_Click has created a
        /// target file.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            //Check if window is closing
            Closing += new CancelEventHandler(wMain_Closing);

            //fill filelist
            updateFileList();

            //Navigate to website
            wbNews.Navigate(new Uri("http://portal.example"));

            //disable download button
            btnDownload.IsEnabled = false;

            //Start systeminfo backgrounworker
            objSystemInfo.UpdateSystemInfo();

            //Check for bwExited event
            objSystemInfo.bwExited += new BLSystemInformation.bwExitedEventHandler(objSystemInfo_bwExited);

            //Work on news feeds
            bwNews.DoWork += new DoWorkEventHandler(bwNews_DoWork);
            // RunWorkerCompleted runs on the UI thread, which is why the news HTML is fetched in
            // DoWork but handed to the browser only in the completed handler.
            bwNews.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bwNews_RunWorkerCompleted);
            bwNews.RunWorkerAsync();

            //Work on network
            bwNetworkUpdater.DoWork += new DoWorkEventHandler(bwNetworkUpdater_DoWork);
            bwNetworkUpdater.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bwNetworkUpdater_RunWorkerCompleted);
            bwNetworkUpdater.RunWorkerAsync();

            //Update system info every second
            DispatcherTimer t = new DispatcherTimer();
            // DispatcherTimer ticks on the UI thread, so updateSysInfo can set labels directly
            // without any dispatcher call.
            t.Interval = TimeSpan.FromMilliseconds(1000);
            t.Tick += new EventHandler(updateSysInfo);
            t.Start();

            //bind events for file download
            objWebFileDownloader.AmountDownloadedChanged += new BLWebFileDownloader.AmountDownloadedChangedEventHandler(AmountDownloadChanged);
            // FileDownloadSizeObtained sets the progress-bar scale that AmountDownloadChanged
            // later reports against, so both are wired before any download can start.
            objWebFileDownloader.FileDownloadSizeObtained += new BLWebFileDownloader.FileDownloadSizeObtainedEventHandler(FileDownloadSizeObtainedEventHandler);
            objWebFileDownloader.FileDownloadComplete += new BLWebFileDownloader.FileDownloadCompleteEventHandler(FileDownloadCompleteEventHandler);
            objWebFileDownloader.FileDownloadCanceled += new BLWebFileDownloader.FileDownloadCanceledEventHandler(FileDownloadCanceledEventHandler);
            objWebFileDownloader.FileDownloadFailed += new BLWebFileDownloader.FileDownloadFailedEventHandler(objWebFileDownloader_FileDownloadFailed);

            //Kicked tab
            cmbKickMessages.SelectionChanged += new SelectionChangedEventHandler(cmbKickMessages_SelectionChanged);

            //Repair tab
            objRepairInstall.DownloadCompleted += new BLRepairInstallation.DownloadCompletedEventHandler(objRepairInstall_DownloadCompleted);
            objRepairInstall.DownloadStatus += new BLRepairInstallation.DownloadStatusEventHandler(objRepairInstall_DownloadStatus);
            objRepairInstall.GlobalComplete += new BLRepairInstallation.GlobalCompleteEventHandler(objRepairInstall_GlobalComplete);
            objRepairInstall.RepairReportProgress += new BLRepairInstallation.RepairReportProgressEventHandler(objRepairInstall_RepairReportProgress);
            objRepairInstall.RepairReportStatus += new BLRepairInstallation.RepairReportStatusEventHandler(objRepairInstall_RepairReportStatus);
            objRepairInstall.RepairError += new BLRepairInstallation.RepairErrorEventHandler(objRepairInstall_RepairError);

            // Runs before the version check, and it can close or hide the window if the user
            // declines to correct the registry entry.
            ReWriteRegistryVersion();

            // isClosing is set when wMain_Closing postponed a close requested during
            // ReWriteRegistryVersion; in that case the version prompt is skipped for a window that
            // is already hidden.
            if (!isClosing)
            {
                IsLatestVersion();
            }            
        }

        private void wMain_Closing(object sender, CancelEventArgs args)
        {
            // If the system-info worker is still busy, the close is cancelled and the window only
            // hidden; objSystemInfo_bwExited calls Close again once the component reports that its
            // worker exited, which re-enters this handler and takes the save branch.
            objSystemInfo.CancelSysInfoUpdates = true;

            if (objSystemInfo._bgwUpdateSystemInfo.IsBusy)
            {
                isClosing = true;

                args.Cancel = true;

                Hide();
            }
            else
            {
                //Save settings
                RegistryKey AAUPInstallDir = Registry.CurrentUser.OpenSubKey("Software\\JaldeVex\\America's Army Utility Package", true);
                // CheckBox.IsChecked is bool?, hence .Value, while MenuItem.IsChecked is a plain
                // bool; all six values go to the same key the constructor reads.
                AAUPInstallDir.SetValue("iMaps", cbDCDS.IsChecked.Value);
                AAUPInstallDir.SetValue("iSettings", cbSettings.IsChecked.Value);
                AAUPInstallDir.SetValue("iPb", cbPB.IsChecked.Value);
                AAUPInstallDir.SetValue("iText", cbTxt.IsChecked.Value);
                AAUPInstallDir.SetValue("eUpdate", Menu_EUpdate.IsChecked);
                AAUPInstallDir.SetValue("eInstall", Menu_EInstall.IsChecked);
                AAUPInstallDir.Close();

                args.Cancel = false;
            }           
        }

        private void HandleException(Exception ex)
        {
            // Called from worker threads, so the message box is posted to the UI dispatcher
            // through tabControl1; BeginInvoke returns at once, and the worker finishes while the
            // message appears later.
            tabControl1.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }, null);
        }

        /// <summary>
        /// An empty installed version is treated as the game not being found. When the game is
        /// found, gameVersionCheck decides whether only an informational prompt about an older
        /// version is shown. When it is not found, an administrator gets the wAddGame dialog to
        /// locate the install, and anyone else may restart through aaup_launcher.exe. WebException
        /// from these queries is shown in a message box.
        /// </summary>
        private void IsLatestVersion()
        {
            BLMain main = new BLMain();
            try
            {
                if (main.GetInstalledGameVersion() != "")
                {
                    if (!main.gameVersionCheck())
                    {
                        new FXMessageManager().Show("You are using an old version of America's Army (" + main.GetInstalledGameVersion() + "). \n"
                            + "You can download the latest version by clicking 'Downloads'.");
                    }
                }
                else
                {
                    if (IsAdmin())
                    {
                        //Prompt to set game location
                        MessageBoxResult result = new FXMessageManager().Show("America's Army was not found on your pc. If you have the game installed, press 'Ok' to locate the game.",
                            Settings.Default.appName, MessageBoxButton.OKCancel, MessageBoxImage.Warning);

                        if (result == MessageBoxResult.OK)
                        {
                            wAddGame addGame = new wAddGame();
                            addGame.Owner = this;
                            addGame.ShowDialog();
                        }
                    }
                    else
                    {
                        //Prompt to set game location
                        MessageBoxResult result = new FXMessageManager().Show("America's Army was not found on your pc. If you have the game installed press OK, if the game is not installed press CANCEL." +
                            " If you press OK the application will restart to resolve the issue.",
                            Settings.Default.appName, MessageBoxButton.OKCancel, MessageBoxImage.Information);

                        if (result == MessageBoxResult.OK)
                        {
                            try
                            {
                                //Reopen app with elevated permissions
                                main.StartProcess("aaup_launcher.exe", "\"" + Assembly.GetExecutingAssembly().GetName().CodeBase + "\"", false);

                                //Close current instance
                                this.Close();
                            }
                            catch (Win32Exception ex)
                            {
                                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                            }
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// The dispatcher call is queued first and the sleep follows, so each cycle posts one
        /// refresh and then waits 30 seconds before RunWorkerCompleted starts the next cycle; the
        /// NetworkStatus query itself runs on the UI thread inside the posted delegate.
        /// </summary>
        private void bwNetworkUpdater_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                updateNetwork();
                System.Threading.Thread.Sleep(30000);
            }
            catch (Exception ex)
            {
                HandleException(ex);
            }
        }

        private void bwNetworkUpdater_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Restarting here is possible because RunWorkerCompleted fires only after the worker
            // is no longer busy, and it keeps the refresh loop going for the window's lifetime.
            bwNetworkUpdater.RunWorkerAsync();
        }

        private void updateNetwork()
        {
            lvNetwork.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                BLMain main = new BLMain();
                try
                {
                    DataView dvNetworkStatus = main.NetworkStatus();

                    // The DataView becomes the DataContext that the XAML binds to ItemsSource; on
                    // a WebException the previous DataContext is left unchanged, so the last
                    // received status stays visible.
                    lvNetwork.DataContext = dvNetworkStatus;
                }
                catch (WebException ex)
                {
                    new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                }                
                return null;
            }, null);
        }

        private void MenuExit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void MenuEUpdate_Click(object sender, RoutedEventArgs e)
        {
            UpdateAdjustGUI(sender);
        }

        private void MenuEInstall_Click(object sender, RoutedEventArgs e)
        {
            UpdateAdjustGUI(sender);
        }

        private void UpdateAdjustGUI(object sender)
        {
            MenuItem item = (MenuItem)sender;

            // The sender test matters because clicking a checkable menu item toggles it, and its
            // new state decides the mode, while the other item is cleared to keep the two modes
            // exclusive. For example, clicking Update while Install is checked leaves Update
            // checked and clears Install; clicking Update again unchecks it, and the else branch
            // returns to repair mode with both items cleared.
            if (Menu_EUpdate.IsChecked && item == Menu_EUpdate)
            {
                Menu_EInstall.IsChecked = false;

                btnStartRepair.Content = "Update";
                TabRepair.Header = "Update America's Army";
                lblOverallProgress.Content = "Update Progress:";
            }
            else if (Menu_EInstall.IsChecked && item == Menu_EInstall)
            {
                Menu_EUpdate.IsChecked = false;

                btnStartRepair.Content = "Install";
                TabRepair.Header = "Install America's Army";
                lblOverallProgress.Content = "Installation Progress:";
            }
            else
            {
                Menu_EUpdate.IsChecked = false;
                Menu_EInstall.IsChecked = false;

                btnStartRepair.Content = "Repair Installation";
                TabRepair.Header = "Repair America's Army";
                lblOverallProgress.Content = "Checking files:";
            }
        }

        private void MenuAASupport_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("http://forum.americasarmy.com");
        }

        private void MenuManual_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("http://portal.example/forum/index.php?page=Thread&threadID=2");
        }

        private void MenuAAUPSupport_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("http://portal.example/forum/index.php?page=Board&boardID=14");
        }

        /// <summary>
        /// Bound to the tab's GotKeyboardFocus, so it can run many times. On a 32-bit system the
        /// chat page is loaded once into the embedded browser; on any other reported architecture
        /// the embedded browser stays hidden and a label and button offer the external browser
        /// instead.
        /// </summary>
        private void OpenLiveSupport(object sender, RoutedEventArgs e)
        {
            BLSystemInformation main = new BLSystemInformation();
            if (main.GetOperatingSystemArchitecture == 32)
            {
                if (!ircLoaded)
                {
                    wbLiveSupport.Visibility = Visibility.Visible;

                    string source = "http://irc.americasarmy.com";
                    Uri url = new Uri(source, UriKind.RelativeOrAbsolute);

                    wbLiveSupport.Navigate(url);

                    ircLoaded = true;
                }
            }
            else
            {
                lblLiveSupport64.Visibility = Visibility.Visible;
                btnLiveSupport64.Visibility = Visibility.Visible;
            }
        }

        private void MenuAbout_Click(object sender, RoutedEventArgs e)
        {
            // Owner makes the dialog modal over this window, and ShowDialog blocks until it
            // closes.
            wAbout about = new wAbout();
            about.Owner = this;
            about.ShowDialog();
        }

        private void MenuOptions_Click(object sender, RoutedEventArgs e)
        {
            wOptions options = new wOptions();
            options.Owner = this;
            options.ShowDialog();
        }

        private void btnLiveSupport64_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("http://irc.americasarmy.com");
        }

        private void MenuDonate_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("http://portal.example/index.php?page=Page&pageID=4");
        }

        private void MenuLAA_Click(object sender, RoutedEventArgs e)
        {
            // Only Win32Exception is caught and shown here; any other exception from LaunchGame is
            // not handled in this method.
            BLMain main = new BLMain();
            try
            {
                main.LaunchGame("armyops");
            }
            catch (Win32Exception ex)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
            }            
        }

        private void MenuUP_Click(object sender, RoutedEventArgs e)
        {
            BLMain main = new BLMain();
            try
            {
                main.UpdatePunkBuster("armyops");
            }
            catch (Win32Exception ex)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
            }            
        }

        /// <summary>
        /// Exceptions are caught inside DoWork and reported through HandleException, so
        /// RunWorkerCompleted still runs and navigates to whatever newsAA holds, which stays the
        /// empty initial string if fetching failed.
        /// </summary>
        private void bwNews_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                NewsUpdate();
            }
            catch (Exception ex)
            {
                HandleException(ex);
            }
        }

        private void NewsUpdate()
        {
            BLNews news = new BLNews("#666666");

            newsAA = news.GetAANews();
            news = null;
        }

        private void bwNews_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            wbAANews.NavigateToString(newsAA);
        }

        private void updateFileList()
        {
            // Runs synchronously on the UI thread during Window_Loaded. Each row's size is read as
            // a byte count and replaced by gibibytes rounded to two decimals with a " GB" suffix;
            // for example 1610612736 / 1024 / 1024 / 1024 = 1.5 is shown as "1.5 GB".
            BLDownloads downloads = new BLDownloads();
            DataView downloadlist = downloads.UpdateDownloads();

            for (int i = 0; i < downloadlist.Table.Rows.Count; i++)
            {
                downloadlist[i]["size"] = Math.Round((Convert.ToDouble(downloadlist[i]["size"]) / 1024 / 1024 / 1024), 2) + " GB";
            }

            lvDownloads.DataContext = downloadlist;
        }

        private void btnBrowse_Click(object sender, RoutedEventArgs e)
        {
            if (lvDownloads.SelectedIndex != -1)
            {
                System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();
                DataRowView rowView = (DataRowView)lvDownloads.SelectedItem;

                // Column 4 of the selected row holds the download URL; GetFileNameFromURL returns
                // its last path segment with a leading backslash, which Remove(0, 1) strips, so a
                // URL ending in /files/setup.exe proposes "setup.exe".
                saveFileDialog.FileName = GetFileNameFromURL(rowView.Row[4].ToString()).Remove(0, 1);

                if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // BLFile receives the file name, the chosen full path and the URL; Download is
                    // enabled only now because btnDownload_Click and bw_DoWork read this field.
                    file = new BLFile(GetFileNameFromURL(rowView.Row[4].ToString()).Remove(0, 1), saveFileDialog.FileName, rowView.Row[4].ToString(), "");

                    txtDownloadPath.Text = file.Path;
                    btnDownload.IsEnabled = true;
                }
            }
            else
            {
                new FXMessageManager().Show("Please select a file to download from the list", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        private void btnDownload_Click(object sender, RoutedEventArgs e)
        {
            lblDownloadProgress.Content = "";
            pbDownloadProgress.Value = 0;
            btnDownload.IsEnabled = false;
            btnBrowse.IsEnabled = false;
            // Removing each handler before adding it keeps exactly one subscription however many
            // times Download is clicked, so one RunWorkerAsync runs bw_DoWork once rather than
            // once per earlier click.
            bw.DoWork -= new DoWorkEventHandler(bw_DoWork);
            bw.DoWork += new DoWorkEventHandler(bw_DoWork);
            bw.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(bw_RunWorkerCompleted);
            bw.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bw_RunWorkerCompleted);

            // Cleared so that the cancel state left by btnCancel_Click does not carry over into
            // this download.
            objWebFileDownloader.downloadCancelled = false;
            resumeDownload = false;


            // An existing file at the target path is offered for resume; answering No starts the
            // download with resumeDownload still false.
            if (File.Exists(file.Path))
            {
                resultResumeDownload = new FXMessageManager().Show("The file you are trying to download allready exists, do you wish to resume downloading?", Settings.Default.appName, MessageBoxButton.YesNo,
                    MessageBoxImage.Question);

                if (resultResumeDownload == MessageBoxResult.Yes)
                {
                    resumeDownload = true;
                }
            }

            // Browse and Download were disabled above and are turned back on by the completion
            // handlers or by Cancel.
            bw.RunWorkerAsync();
            
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Only the downloader's downloadCancelled flag is set here; the worker is not stopped
            // by this method. The buttons are re-enabled once the worker has stopped, here or by
            // bw_RunWorkerCompleted, so that the same target can be started again, at which point
            // btnDownload_Click's existence check offers to resume.
            objWebFileDownloader.downloadCancelled = true;
            new FXMessageManager().Show("The download has been cancelled, you may resume it at a later time", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
            lblDownloadProgress.Content = "Download cancelled";
            btnBrowse.IsEnabled = !bw.IsBusy;
            btnDownload.IsEnabled = !bw.IsBusy;
            
        }

        private void bw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Runs on the worker thread; any exception is shown through HandleException
                // instead of reaching RunWorkerCompleted as e.Error.
                objWebFileDownloader.DownloadFile(file, true, resumeDownload);
            }
            catch (Exception ex)
            {
                HandleException(ex);
            }
        }

        private void bw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            btnBrowse.IsEnabled = true;
            btnDownload.IsEnabled = true;
        }

        public void AmountDownloadChanged(long iNewProgress)
        {
            // The bar counts half-bytes to match the Maximum set in
            // FileDownloadSizeObtainedEventHandler, and the label doubles Maximum back to a byte
            // count. For a 3,000,000,000-byte file, Maximum is 1,500,000,000, and after
            // 1,200,000,000 bytes the bar value is 600,000,000.
            pbDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                pbDownloadProgress.Value = Convert.ToInt32(iNewProgress / 2);
                long maximum = (long)pbDownloadProgress.Maximum;
                lblDownloadProgress.Content = objWebFileDownloader.FormatFileSize(iNewProgress) + " of " + objWebFileDownloader.FormatFileSize(maximum * 2) + " downloaded";
                return null;
            }, null);
        }

        public void FileDownloadSizeObtainedEventHandler(long iFileSize)
        {
            pbDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                pbDownloadProgress.Value = 0;
                // Halving lets Convert.ToInt32 accept sizes up to about twice Int32.MaxValue
                // bytes, roughly 4 GiB, without an OverflowException; Value is reset first so
                // progress from a previous download is not shown.
                pbDownloadProgress.Maximum = Convert.ToInt32(iFileSize / 2);
                return null;
            }, null);
        }

        private void FileDownloadCompleteEventHandler(BLFile file)
        {
            // The parameter shadows the file field, so the message names the file that the
            // downloader reports as completed.
            pbDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                pbDownloadProgress.Value = pbDownloadProgress.Maximum;
                btnDownload.IsEnabled = true;
                btnBrowse.IsEnabled = true;
                new FXMessageManager().Show("The file " + file.Name + " was downloaded.", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
                return null;
            }, null);
        }

        private void FileDownloadCanceledEventHandler()
        {

        }

        private void objWebFileDownloader_FileDownloadFailed(Exception ex)
        {
            // Posted to the UI thread like the other downloader events; only the exception message
            // is shown.
            pbDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }, null);
        }

        private string GetFileNameFromURL(string url)
        {
            // Returns the text after the last '/' prefixed by a backslash, or an empty string when
            // the URL has no '/'; a URL that ends in '/' yields a lone backslash.
            if (url.IndexOf("/") == -1)
            {
                return string.Empty;
            }
            else
            {
                return "\\" + url.Substring(url.LastIndexOf("/") + 1);
            }
        }

        private void updateSysInfo(object sender, EventArgs args)
        {
            // Reads the current property values of objSystemInfo on every tick; the network label
            // joins the interface name and the bandwidth with a space.
            lblOsName.Content = objSystemInfo.GetOperatingSystemName;
            lblOsArch.Content = objSystemInfo.GetOperatingSystemArchitecture;
            lblOsInstallDate.Content = objSystemInfo.GetOperatingSystemInstallDate;
            lblOsUpTime.Content = objSystemInfo.GetOperatingSystemUpTime;
            lblSysProcesses.Content = objSystemInfo.GetProcessCount;
            lblDepAvailable.Content = objSystemInfo.IsDepAvailable;
            lblDep32.Content = objSystemInfo.IsDepEnabled32Apps;
            lblDepDrivers.Content = objSystemInfo.IsDepEnabledDrivers;
            lblCpuName.Content = objSystemInfo.GetCpuName;
            lblCpuSpeed.Content = objSystemInfo.GetCpuSpeed;
            lblCpuCores.Content = objSystemInfo.GetCpuCores;
            lblCpuLoad.Content = objSystemInfo.GetCpuLoad;
            lblMainboard.Content = objSystemInfo.GetMainboardName;
            lblVideoName.Content = objSystemInfo.GetVideocardName;
            lblNetwork.Content = objSystemInfo.GetNetworkInterfaceName + " " + objSystemInfo.GetNetworkBandwidth;
            lblMAC.Content = objSystemInfo.GetNetworkMacAddress;
            lblTotalMemory.Content = objSystemInfo.GetTotalSystemRAM;
            lblAvailableMemory.Content = objSystemInfo.GetAvailableSystemRAM;
        }

        private void objSystemInfo_bwExited(bool isExited)
        {
            // Completes the close postponed by wMain_Closing; when isExited is false nothing
            // happens.
            if (isExited)
            {
                this.Close();
            }
        }

        private void btnStartRepair_Click(object sender, RoutedEventArgs e)
        {
            BLMain main = new BLMain();
            // An administrator gets one of three outcomes. If the installed version is supported,
            // RepairInstallation runs against that version with false in repair mode, or against
            // GetLatestVersion with true in update or install mode. If it is unsupported and
            // install mode finds no game, wAddGame runs first. Otherwise an error is shown.
            // Non-administrators are offered a restart through aaup_launcher.exe.
            if (IsAdmin())
            {
                BLDetermineLocation location = new BLDetermineLocation("armyops");

                //Clear formatted document
                rtbStatus.Document.Blocks.Clear();

                if (IsSupportedVersion(main.GetInstalledGameVersion()))
                {
                    // Kept disabled while the work runs; objRepairInstall_GlobalComplete turns it
                    // back on, as do the IOException and error branches below.
                    btnStartRepair.IsEnabled = false;

                    try
                    {
                        if (!Menu_EUpdate.IsChecked && !Menu_EInstall.IsChecked)
                        {
                            objRepairInstall.RepairInstallation(location.gameLocation, main.GetInstalledGameVersion(), PrepareExcludeFileList(), PrepareExcludeFolderList(), false);
                        }
                        else
                        {
                            objRepairInstall.RepairInstallation(location.gameLocation, main.GetLatestVersion(), PrepareExcludeFileList(), PrepareExcludeFolderList(), true);
                        }

                    }
                    catch (IOException ex)
                    {
                        new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                        btnStartRepair.IsEnabled = true;
                    }
                }
                else
                {
                    if (Menu_EInstall.IsChecked)
                    {
                        if (main.GetInstalledGameVersion() == "")
                        {
                            wAddGame addGame = new wAddGame();
                            addGame.Owner = this;
                            addGame.ShowDialog();

                            // The location is read again because wAddGame may have registered the
                            // game; the installed version is also queried again after the dialog.
                            location.getLocation();

                            objRepairInstall.RepairInstallation(location.gameLocation, main.GetInstalledGameVersion(), PrepareExcludeFileList(), PrepareExcludeFolderList(), false);
                        }
                        else
                        {
                            new FXMessageManager().Show("This game is allready installed.", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                            btnStartRepair.IsEnabled = true;
                        }
                    }
                    else
                    {
                        new FXMessageManager().Show("The version you are using (" + main.GetInstalledGameVersion() + ") is not supported. Please install a more recent version by visitng the download section.",
                            Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                        btnStartRepair.IsEnabled = true;
                    }
                }
            }
            else
            {
                MessageBoxResult result = new FXMessageManager().Show("This feature requires elevated permissions. Do you want to restart the application with elevated permissions?",
                    Settings.Default.appName, MessageBoxButton.YesNo, MessageBoxImage.Information);

                if (result == MessageBoxResult.Yes)
                {
                    main.StartProcess("aaup_launcher.exe", "\"" + Assembly.GetExecutingAssembly().GetName().CodeBase + "\"", false);
                    this.Close();
                }
            }

        }

        private bool IsSupportedVersion(string version)
        {
            BLMain main = new BLMain();
            DataView ver = main.GetSupportedGameVersions();

            for (int i = 0; i < ver.Count; i++)
            {
                if (Convert.ToString(ver[i]["gameVersions"]).Equals(version))
                {
                    return true;
                }
            }

            return false;
        }

        private ArrayList PrepareExcludeFileList()
        {
            // Extensions handed to RepairInstallation as the exclude file list: .ini, .aao and
            // .txt follow the Keep settings, Keep downloaded maps and Keep text files boxes, and
            // .bmp, .dem and .log are always added. With only Keep settings checked the list is
            // .ini, .bmp, .dem, .log.
            ArrayList excludeFileList = new ArrayList();

            if (cbSettings.IsChecked.Value)
            {
                excludeFileList.Add(".ini");
            }

            if (cbDCDS.IsChecked.Value)
            {
                excludeFileList.Add(".aao");
            }

            if (cbTxt.IsChecked.Value)
            {
                excludeFileList.Add(".txt");
            }

            excludeFileList.Add(".bmp");
            excludeFileList.Add(".dem");
            excludeFileList.Add(".log");

            return excludeFileList;
        }

        private ArrayList PrepareExcludeFolderList()
        {
            // With Keep PunkBuster checked, three folder names are returned; otherwise the list is
            // empty.
            ArrayList excludeFolderList = new ArrayList();

            if (cbPB.IsChecked.Value)
            {
                excludeFolderList.Add("pb");
                excludeFolderList.Add("pbsetup");
                excludeFolderList.Add("DynamicContent");
            }

            return excludeFolderList;
        }

        private bool IsAdmin()
        {
            // Under User Account Control, a non-elevated process of an administrator account is
            // not in the Administrator role, so this check reflects whether the process runs
            // elevated rather than whether the account is an administrator.
            AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal);
            WindowsIdentity identity = WindowsIdentity.GetCurrent();

            WindowsPrincipal principal = new WindowsPrincipal(identity);
            if (principal.IsInRole(WindowsBuiltInRole.Administrator))
            {
                return true;
            }
            
            return false;
        }

        private void objRepairInstall_DownloadStatus(string fileName, int progress, int max)
        {
            // Per-file progress for the repair tab, posted to the UI thread; the file name, value
            // and maximum come straight from the repair object.
            pbFileDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                lblDownloadingFile.Content = fileName;
                pbFileDownloadProgress.Value = progress;
                pbFileDownloadProgress.Maximum = max;
                return null;
            }, null);
        }

        private void objRepairInstall_DownloadCompleted()
        {
            pbFileDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                pbFileDownloadProgress.Value = pbFileDownloadProgress.Maximum;
                return null;
            }, null);
        }

        private void objRepairInstall_GlobalComplete()
        {
            // Both bars are filled and the button re-enabled. The update message appears only when
            // update mode is checked; every other mode gets the repaired message.
            pbOverallProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                pbOverallProgress.Value = pbOverallProgress.Maximum;
                pbFileDownloadProgress.Value = pbFileDownloadProgress.Maximum;

                btnStartRepair.IsEnabled = true;

                if (!Menu_EUpdate.IsChecked)
                {
                    new FXMessageManager().Show("America's Army installation repaired.", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
                }
                else
                {
                    new FXMessageManager().Show("America's Army installation updated.", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
                }

                return null;
            }, null);
        }

        private void objRepairInstall_RepairReportProgress(int progress)
        {
            pbOverallProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                // The XAML sets no Maximum on pbOverallProgress, so it keeps the ProgressBar
                // default of 100 and the reported progress is read on that scale.
                pbOverallProgress.Value = progress;

                return null;
            }, null);
        }

        private void objRepairInstall_RepairReportStatus(string message)
        {
            rtbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                // Status lines accumulate in the rich text box, which btnStartRepair_Click clears
                // before each start.
                rtbStatus.AppendText(message + Environment.NewLine);
                return null;
            }, null);
        }

        private void objRepairInstall_RepairError(Exception ex)
        {
            rtbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, (DispatcherOperationCallback)delegate(object test)
            {
                // Repair errors are shown as warnings and do not re-enable btnStartRepair.
                new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Warning);
                return null;
            }, null);
        }

        public void ReWriteRegistryVersion()
        {
            BLMain main = new BLMain();
            BLSystemInformation sysInfo = new BLSystemInformation();

            //America's Army is not built to corectly register the game version, this has to be corrected.
            if (main.GetInstalledGameVersion() == "2.8.4")
            {
                if (IsAdmin())
                {
                    MessageBoxResult result = new FXMessageManager().Show("The America's Army version info in the registry is set to an incorrect value. Would you like to correct this now (the application will close if you choose not to correct the issue)?",
                        Settings.Default.appName, MessageBoxButton.YesNo, MessageBoxImage.Warning);

                    if (result == MessageBoxResult.Yes)
                    {
                        RegistryKey AAInstallDir = null;
                        // On a 64-bit system the key is opened under Wow6432Node, where registry
                        // entries of 32-bit programs are kept.
                        if (sysInfo.GetOperatingSystemArchitecture == 32)
                        {
                            AAInstallDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\\US Army\\America's Army\\Operations", true);
                        }
                        else if (sysInfo.GetOperatingSystemArchitecture == 64)
                        {
                            AAInstallDir = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Wow6432Node\\US Army\\America's Army\\Operations", true);
                        }

                        AAInstallDir.SetValue("Version", "2.8.4.0");
                        AAInstallDir.Close();
                        new FXMessageManager().Show("Incorrect value in the Windows registry was repaired.", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                    else
                    {
                        this.Close();
                    }
                }
                else
                {
                    MessageBoxResult result = new FXMessageManager().Show("An incorrect value was detected in the Windows registry, in order to repair it the application has to restart. Do you want to restart the application " +
                            "now (choosing no will close the application)?",
                        Settings.Default.appName, MessageBoxButton.YesNo, MessageBoxImage.Question);

                    if (result == MessageBoxResult.Yes)
                    {
                        try
                        {
                            //Reopen app with elevated permissions
                            main.StartProcess("aaup_launcher.exe", "\"" + Assembly.GetExecutingAssembly().GetName().CodeBase + "\"", false);

                            //Close current instance
                            this.Close();
                        }
                        catch (Win32Exception ex)
                        {
                            new FXMessageManager().Show(ex.Message, Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                        }
                    }
                    else
                    {
                        this.Close();
                    }
                }
            }
        }

        private void btnSearch_Click(object sender, RoutedEventArgs e)
        {
            // A username is required. The game log at the found location is searched with the
            // username and "kick notification", solutions are looked up for the messages found,
            // and the messages fill the combo box; if none are found, an information message is
            // shown.
            if (txtUsername.Text != String.Empty)
            {
                BLArmyOpsLog ArmyOpsLog = new BLArmyOpsLog();
                BLDetermineLocation location = new BLDetermineLocation("armyops");

                kickMessages = ArmyOpsLog.Search(location.gameLocation, txtUsername.Text, "kick notification");
                if (kickMessages.Count != 0)
                {
                    kickSolutions = ArmyOpsLog.SearchKickSolution(kickMessages);

                    cmbKickMessages.ItemsSource = kickMessages;
                }
                else
                {
                    cmbKickMessages.ItemsSource = kickMessages;
                    new FXMessageManager().Show("No kick messages found", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
                }
            }
            else
            {
                new FXMessageManager().Show("Please fill in your America's Army username", Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private void cmbKickMessages_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // SelectedIndex is -1 when the selection is cleared, for example when ItemsSource is
            // replaced; otherwise both parallel lists are read at the same index.
            if (cmbKickMessages.SelectedIndex == -1)
            {
                return;
            }

            txtKickMessage.Text = kickMessages[cmbKickMessages.SelectedIndex].ToString();
            txtPBKickSolution.Text = kickSolutions[cmbKickMessages.SelectedIndex].ToString();
        }

        private void btnHome_Click(object sender, RoutedEventArgs e)
        {
            // Returns the portal browser to its start page, the same page Window_Loaded opens.
            wbNews.Navigate(new Uri("http://portal.example"));
        }

        private void btnBack_Click(object sender, RoutedEventArgs e)
        {
            // GoBack throws when there is no back history, so it is called only when CanGoBack is
            // true.
            if (wbNews.CanGoBack)
            {
                wbNews.GoBack();
            }
        }

    }
}
