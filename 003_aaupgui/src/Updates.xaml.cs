/*
 * Downloads an update package, unpacks it and starts its installer, in a window that refuses to
 * close until the work ends. On load it asks Deployment.Updates for the package link and builds a
 * target path under the user's application data folder from the entry assembly's company and
 * title. It then subscribes to the downloader's events and starts a BackgroundWorker that runs the
 * download. Progress, size and failure events arrive off the UI thread and are marshalled through
 * the dispatcher. On completion, unless the failure flag was set, the archive is extracted with
 * 7za.exe, setup.exe is started and the main window is closed.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using aaup_gui.Controls;
using ClassLibrary_WebFileDownloader;

namespace aaup_gui
{
    /// <summary>
    /// Interaction logic for Updates.xaml
    /// </summary>
    public partial class Updates : FXWindow
    {
        //objects
        BLWebFileDownloader objWebFileDownloader = new BLWebFileDownloader();
        /// <summary>
        /// Holds the download URL and the local target path. Both are filled in on load and read by
        /// the worker and the completion handler.
        /// </summary>
        BLFile file = new BLFile();
        BackgroundWorker bw = new BackgroundWorker();
        /// <summary>
        /// Passed to DownloadFile, and set to false before the worker starts.
        /// </summary>
        private bool resumeDownload;
        /// <summary>
        /// Set by the worker's catch block or by the downloader's failure event. When true,
        /// completion skips extraction and installation.
        /// </summary>
        private bool filedownloadFailed;
        /// <summary>
        /// Read by Update_Closing: until this is true, every close request is cancelled.
        /// </summary>
        private bool allowClose;
        /// <summary>
        /// The window passed to the constructor, which is closed once the installer has been
        /// started.
        /// </summary>
        System.Windows.Window mainWindow;

        public Updates(Window instance)
        {
            InitializeComponent();
            this.Closing += new CancelEventHandler(Update_Closing);
            mainWindow = instance;
        }


        private void FXWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Handlers are attached before the worker starts so that no early progress, size or
            // failure event is missed.
            objWebFileDownloader.AmountDownloadedChanged += new BLWebFileDownloader.AmountDownloadedChangedEventHandler(AmountDownloadChanged);
            objWebFileDownloader.FileDownloadSizeObtained += new BLWebFileDownloader.FileDownloadSizeObtainedEventHandler(FileDownloadSizeObtainedEventHandler);
            objWebFileDownloader.FileDownloadFailed += new BLWebFileDownloader.FileDownloadFailedEventHandler(objWebFileDownloader_FileDownloadFailed);
            Assembly assembly = Assembly.GetEntryAssembly();
            AAUP_BusinessLogic.BLSystemInformation objSysInfo = new AAUP_BusinessLogic.BLSystemInformation();
            lblUpdateDownloadProgress.Content = "";
            pbUpdateDownloadProgress.Value = 0;
            Deployment.Updates updatesSetup = new Deployment.Updates();
            // Only the first row of the returned view is read, and an empty view makes the indexer
            // throw.
            System.Data.DataView returnedData = updatesSetup.GetUpdateInfo(1, objSysInfo.GetOperatingSystemArchitecture);
            file.URL = returnedData[0]["link"].ToString();
            // Example: a link ending in a/b/pkg.zip gives AppData\Company\Title\pkg.zip.
            // GetFileNameFromURL supplies the leading backslash before the file name.
            file.Path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)  + @"\" + GetCompanyName(assembly) + @"\" + GetApplicationName(assembly) + GetFileNameFromURL(file.URL);
            try
            {
                // Only FileNotFoundException is swallowed. Any other exception from
                // CreateDirectory leaves the Loaded handler, and the worker is then never started.
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + GetCompanyName(assembly) + @"\" + GetApplicationName(assembly));
            }
            catch (FileNotFoundException)
            {
            }
            
            bw.DoWork += new DoWorkEventHandler(bw_DoWork);
            bw.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bw_RunWorkerCompleted);
            objWebFileDownloader.downloadCancelled = false;
            resumeDownload = false;
            // DoWork runs on a pool thread. RunWorkerCompleted comes back on the UI thread because
            // the worker is started from it.
            bw.RunWorkerAsync();
        }

        /// <summary>
        /// Gets the company name of the application
        /// </summary>
        /// <returns></returns>
        public string GetCompanyName(Assembly assembly)
        {
            // Returns the Company of the first AssemblyCompanyAttribute, including inherited ones,
            // or an empty string when there is none.
            var titleAttr = string.Empty;
            object[] objects = assembly.GetCustomAttributes(
                typeof(AssemblyCompanyAttribute), true);
            if (objects != null && objects.Length > 0)
            {
                AssemblyCompanyAttribute titleAttribute =
                objects[0] as AssemblyCompanyAttribute;
                if (titleAttribute != null)
                {
                    titleAttr = titleAttribute.Company;
                }
            }
            return titleAttr;
        }

        /// <summary>
        /// Gets the application name
        /// </summary>
        /// <returns></returns>
        public string GetApplicationName(Assembly assembly)
        {
            // Same lookup as GetCompanyName, but it reads the Title of the first
            // AssemblyTitleAttribute.
            var titleAttr = string.Empty;
            object[] objects = assembly.GetCustomAttributes(
                typeof(System.Reflection.AssemblyTitleAttribute), true);
            if (objects != null && objects.Length > 0)
            {
                AssemblyTitleAttribute titleAttribute =
                objects[0] as AssemblyTitleAttribute;
                if (titleAttribute != null)
                {
                    titleAttr = titleAttribute.Title;
                }
            }
            return titleAttr;
        }
        private void Update_Closing(object sender, System.ComponentModel.CancelEventArgs args)
        {
            // Every close is cancelled until allowClose is set. That happens on a failure event or
            // at the end of completion.
            if (allowClose) 
            { 
                args.Cancel = false; 
            } 
            else
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Handling any class library exceptions
        /// </summary>
        /// <param name="ex"></param>
        private void handleException(Exception ex) 
        {
            // Also called from the worker thread, so the message box is queued onto the UI
            // dispatcher. BeginInvoke returns without waiting for the user to answer.
            this.lblStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DispatcherOperationCallback(delegate(object arg)
            {
                new FXMessageManager().Show(ex.Message, Properties.Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }), null);
        }

        /// <summary>
        /// BackgroundWorker method
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void bw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Runs on the worker thread. An exception here is shown to the user and marks the
                // download failed, so it does not reach RunWorkerCompleted's e.Error.
                objWebFileDownloader.DownloadFile(file, true, resumeDownload);
            }
            catch (Exception ex)
            {
                filedownloadFailed = true;
                handleException(ex);
            }

        }


        /// <summary>
        /// BackgroundWorker method
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void bw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // On success and on failure alike, this handler ends by closing the window.
            if (!filedownloadFailed) {
                // show a message that the application will now be installing the updates and then exit
                FXMessageManager m = new FXMessageManager();
                m.Show("The application will now exit to install the updates", Properties.Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);

                this.Hide();

                // setup.exe is taken from the archive's folder. For example, ...\Title\pkg.zip
                // gives ...\Title\setup.exe.
                string fileLocation = file.Path.Substring(0, file.Path.LastIndexOf(@"\")) + @"\" + "setup.exe";
                System.Diagnostics.Process pro = new System.Diagnostics.Process();
                pro.StartInfo.FileName = fileLocation;

                try
                {

                    //Create the processinfo instance and set arguments 
                    System.Diagnostics.ProcessStartInfo ps = new System.Diagnostics.ProcessStartInfo();
                    ps.FileName = "7za.exe";
                    // In 7-Zip, e extracts into the folder given by -o (here the archive's own
                    // folder), and -aoa overwrites existing files. Both paths are quoted so that
                    // spaces in them survive.
                    ps.Arguments = "e " + "\"" + file.Path + "\"" + " " + "-o\"" + file.Path.Substring(0, file.Path.LastIndexOf(@"\")) + "\"" + " " + "-aoa";
                    //Hides the window
                    ps.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                    //Does not show a seperate window for 7-zip to process in
                    ps.UseShellExecute = false;
                    //our process that will call 7-zip
                    System.Diagnostics.Process.Start(ps).WaitForExit();

                    // The installer starts only after the extractor has exited, because setup.exe
                    // comes out of the archive.
                    pro.Start();
                    // The main window is closed only after the launch. If extraction or launch
                    // throws, the main window stays open and the error is shown.
                    mainWindow.Close();
                }
                catch (Exception ex)
                {
                    handleException(ex);
                }
            }
            // Set before Close so that Update_Closing lets this window close after both success
            // and failure.
            allowClose = true;
            this.Close();
        }

        /// <summary>
        /// Updating the progress bar while the file is being downloaded
        /// </summary>
        /// <param name="iNewProgress"></param>
        public void AmountDownloadChanged(long iNewProgress)
        {
            this.pbUpdateDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DispatcherOperationCallback(delegate(object arg)
            {
                // Progress and maximum are both halved, so sizes up to about 4 GiB still fit
                // Convert.ToInt32. For example, 300,000,000 of 600,000,000 bytes gives a value of
                // 150,000,000 on a maximum of 300,000,000. The label doubles the maximum back to
                // show the total.
                pbUpdateDownloadProgress.Value = (Convert.ToInt32(iNewProgress / 2));
                Int64 FileSize = (Int64)pbUpdateDownloadProgress.Maximum;
                lblUpdateDownloadProgress.Content = (objWebFileDownloader.FormatFileSize(iNewProgress) + " of "
                    + objWebFileDownloader.FormatFileSize(FileSize * 2) + " downloaded");
                return null;
            }), null);
        }

        public void FileDownloadSizeObtainedEventHandler(long iFileSize)
        {
            this.pbUpdateDownloadProgress.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new DispatcherOperationCallback(delegate(object arg)
            {
                pbUpdateDownloadProgress.Value = 0;
                // Integer division drops the remainder, so a 1,001-byte file gives a maximum of
                // 500.
                pbUpdateDownloadProgress.Maximum = Convert.ToInt32(iFileSize / 2);
                return null;
            }), null);
        }

        private void FileDownloadCompleteEventHandler(string file)
        {
            // Sets controls directly, so it must run on the UI thread.
            pbUpdateDownloadProgress.Value = pbUpdateDownloadProgress.Maximum;
			FXMessageManager m = new FXMessageManager();
            m.Show("The file " + file + " was downloaded.", Properties.Settings.Default.appName, MessageBoxButton.OK, MessageBoxImage.Information);
        }

        private void objWebFileDownloader_FileDownloadFailed(Exception ex)
        {
            // Raised by the downloader. Setting both flags makes completion skip installation and
            // lets the window close.
            filedownloadFailed = true;
            allowClose = true;
            handleException(ex);
        }

        private void FileDownloadCanceledEventHandler()
        {

        }


        #region updates

        /// <summary>
        /// Gets the file name of the update to download
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        private string GetFileNameFromURL(string url) 
        {
            // A URL with no slash yields an empty name, which leaves the path as the folder
            // itself. Otherwise the text after the last slash is returned with a leading
            // backslash.
            if (url.IndexOf("/") == -1)
            {
                return String.Empty;
            }

            return @"\" + url.Substring(url.LastIndexOf("/") + 1);
        }
        #endregion
    }
}
