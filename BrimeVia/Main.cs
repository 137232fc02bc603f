using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using System.Drawing;
using IxriLia;
using NorvaRen;
using System.Web;
using NorvaRen.VAN;
using NorvaRen.Client;
using System.Reflection;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;
using BrimeVia.Libraries.Logging;
using BrimeVia.Forms;
using BrimeVia.Classes;
using DeviceCL;
using RegistryCL;
using System.Deployment.Application;
using System.Net;
using System.Collections.Specialized;
using System.Globalization;
using BrimeVia.Libraries;

namespace BrimeVia
{
    public partial class Main : Form
    {
        #region " Members "

        private bool f_ServerRunning = false;
        private InterprocessServer f_server;
        private IDevice f_CurrentCaptureDevice = null;
        private bool f_ApplicationTransactionInProgress = false;
        private bool inUpdateApplication = false;

        #endregion

        #region " Properties "

        /// <summary>
        /// Gets the ApplicationsDeployment object.
        /// </summary>
        protected ApplicationDeployment CurrentApplicationDeployment
        {
            get
            {
                if (ApplicationDeployment.IsNetworkDeployed)
                {
                    return ApplicationDeployment.CurrentDeployment;
                }
                else
                {
                    return null;
                }
            }
        }

        // Gets or sets whether system tray icon's animation should stop
        protected bool StopSystemTrayIconAnimation { get; set; }

        // Gets or sets whether an application update is pending.
        protected bool ApplicationUpdatePending { get; set; }

        // Enables or disables tracing
        protected bool Tracing
        {
            get
            {
                return BrimeVia.Properties.Settings.Default.Trace;
            }
            set
            {
                Properties.Settings.Default.Trace = value;
                Properties.Settings.Default.Save();

                // The On and Off menu items are mutually exclusive, so only the opposite action
                // stays enabled.
                if (value)
                {
                    offToolStripMenuItem.Enabled = true;
                    onToolStripMenuItem.Enabled = false;
                    BrimeVia.Libraries.Logging.Trace.ShouldTrace = true;
                }
                else
                {
                    offToolStripMenuItem.Enabled = false;
                    onToolStripMenuItem.Enabled = true;
                    BrimeVia.Libraries.Logging.Trace.ShouldTrace = false;
                }

                // View Log is enabled only if the log file exists at the time tracing is toggled.
                viewLogToolStripMenuItem.Enabled = File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log");
            }
        }

        // Determines whether an application update is in progress.
        protected bool ApplicationUpdateInProgress { get; set; }

        // Gets or sets whether an application transaction is in progress (blocks application update)
        protected bool ApplicationTransactionInProgress
        {
            get { return f_ApplicationTransactionInProgress; }
            set
            {
                f_ApplicationTransactionInProgress = value;

                if (value) // if true, disable refresh timer, check for updates, restart
                {
                    timerForAppUpdate.Stop();
                    checkForUpdatesToolStripMenuItem1.Enabled = false;
                    restartApplicationToolStripMenuItem1.Enabled = false;
                }
                else // if false, enable refresh timer, check for updates, restart
                {
                    timerForAppUpdate.Start();
                    checkForUpdatesToolStripMenuItem1.Enabled = true;
                    restartApplicationToolStripMenuItem1.Enabled = true;
                }
            }
        }

        // Gets or sets the currently selected capture device
        public IDevice CurrentCaptureDevice
        {
            get { return f_CurrentCaptureDevice; }
            set { f_CurrentCaptureDevice = value; }
        }

        // Gets or sets if the device device selection prompt is shown on initial load or not
        public bool ShowCaptureDevicePromptOnLoad { get; set; } = false;

        // Gets or sets whether the settings have been set by the user yet
        public bool UserSettingsSetByUser { get; set; } = false;

        #endregion

        #region " Form Events "

        public Main()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Starts the SDK server.  We do this rather than on a button click.
        /// The result of this code is that we provide the Windows message number to the SDK, 
        /// and then the SDK starts its C# server.  Both the C# and the C++ SDK are required 
        /// to use a common message number, in x in WM_USER + x, in order to communicate with 
        /// each other (the message to request processing).
        /// </summary>
        private void Main_Load(object sender, EventArgs e)
        {
            Icon = Properties.Resources.Icon_BrimeVia_16x16;
            systemTrayIcon.Icon = Properties.Resources.BrimeVia;
            Tracing = BrimeVia.Properties.Settings.Default.Trace;

            ShowMessage(5000, "CytaNix");

            try
            {
                Trace.Write("Starting server");
                f_server = new InterprocessServer();
                InterprocessServer.MessageHandler h = new InterprocessServer.MessageHandler(OnServerRequest);
                // The handle gives the SDK a window to post its request message to. Any positive
                // return means the SDK was not found, and the form then closes.
                int i = f_server.Start(this.Handle, "TORDALOR", "Module", h);
                if (i > 0)
                {
                    throw new Exception(String.Format("Could not find CytaNix SDK. Error Code={0}", Convert.ToString(i)));
                }

                // set running flag
                f_ServerRunning = true;

                if (ApplicationDeployment.IsNetworkDeployed)
                {
                    Trace.Write("Current Version: " + CurrentApplicationDeployment.CurrentVersion.ToString());
                }
            }
            catch (Exception ex)
            {
                Trace.Write(String.Format("Error: {0}", ex.ToString()));
                this.Close();
                return;
            }

            try
            {
                Trace.Write("Writing Registry Values");
                RegistryWriter reg = new RegistryWriter();

                string company = Application.CompanyName;
                string product = Application.ProductName;
                string programsFolder = Environment.GetFolderPath(Environment.SpecialFolder.Programs);
                string pathName = "";

                // A network-deployed copy is started through its Start menu .appref-ms shortcut,
                // which is built as Programs\<company>\<product>.appref-ms. Otherwise the
                // executable path is used.
                if (ApplicationDeployment.IsNetworkDeployed)
                {
                    pathName = Path.Combine(programsFolder, company);
                    pathName = Path.Combine(pathName, product) + ".appref-ms";
                }
                else
                {
                    pathName = System.AppDomain.CurrentDomain.BaseDirectory + "CytaNix.exe";
                }

                // These writes go to HKLM and usually need elevated rights. Failures are only
                // logged, and startup goes on.
                reg.WriteSubKey(KEY_BASE.HKLM, @"SOFTWARE", "Sage Payment Solutions");
                reg.WriteSubKey(KEY_BASE.HKLM, @"SOFTWARE\Sage Payment Solutions", "CytaNix");
                reg.WriteValueName(KEY_BASE.HKLM, @"SOFTWARE\Sage Payment Solutions\CytaNix", "path", pathName);
                reg.WriteValueName(KEY_BASE.HKLM, @"SOFTWARE\Sage Payment Solutions\CytaNix", "tracefile", System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log");

                // Only a network-deployed copy registers itself to run at logon.
                if (ApplicationDeployment.IsNetworkDeployed)
                {
                    reg.WriteValueName(KEY_BASE.HKLM, @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run", "CytaNix", "\"" + pathName + "\"");
                }

            }
            catch (Exception ex)
            {
                Trace.Write(String.Format("Problem writing registry values: {0}", ex.ToString()));
            }

            // The saved user settings are read once at load. Later changes arrive through the
            // settings form's events.
            using (ApplicationSettings settings = new ApplicationSettings())
            {
                UserSettingsSetByUser = settings.SettingsHaveBeenSetByUser;
                CurrentCaptureDevice = settings.CurrentCaptureDevice;
                ShowCaptureDevicePromptOnLoad = settings.ShowCaptureDevicePromptOnLoad;
            }

            // The update event handlers are attached only for network deployments.
            // CurrentApplicationDeployment is null otherwise.
            if (ApplicationDeployment.IsNetworkDeployed)
            {
                Trace.Write("  -- Adding Update Handlers");
                CurrentApplicationDeployment.CheckForUpdateCompleted += new CheckForUpdateCompletedEventHandler(ad_CheckForUpdateCompleted);
                CurrentApplicationDeployment.UpdateProgressChanged += new DeploymentProgressChangedEventHandler(ad_UpdateProgressChanged);
                CurrentApplicationDeployment.UpdateCompleted += new System.ComponentModel.AsyncCompletedEventHandler(ad_UpdateCompleted);
            }

            // The form stays hidden, minimized and fully transparent. Only the tray icon is
            // visible, and the form exists to own the message handle and the dialogs.
            TopMost = true;
            WindowState = FormWindowState.Minimized;
            Hide();
            // Runs the tick handler once at load. It only writes a log line, so updates start only
            // from the menu.
            timerForAppUpdate_Tick(null, null);

        }

        /// <summary>
        /// This function takes the result code from the XMLHandler and returns the appropriate result code
        /// </summary>
        /// <param name="result">XML Response Result</param>
        private int GetResultCode(XMLResponseResult result)
        {
            // Maps a response result to the integer code returned to the client: 0 approved, 1
            // declined, 6 aborted, 7 malformed, 8 not performed, 9 voided, 10 batch not found, 11
            // update in progress. Unknown, non-responsive and any value not listed give -1.
            int ret = -1;

            switch (result)
            {
                case XMLResponseResult.Approved:
                    ret = 0;
                    break;

                case XMLResponseResult.Declined:
                    ret = 1;
                    break;

                case XMLResponseResult.MalformedXMLRequest:
                    ret = 7;
                    break;

                case XMLResponseResult.Unknown:
                case XMLResponseResult.XMLRequestNonResponsive:
                    ret = -1;
                    break;

                case XMLResponseResult.XMLRequestAborted:
                    ret = 6;
                    break;

                case XMLResponseResult.XMLRequestNotPerformed:
                    ret = 8;
                    break;

                case XMLResponseResult.XMLRequestVoided:
                    ret = 9;
                    break;
                case XMLResponseResult.BatchNotFound:
                    ret = 10;
                    break;
                case XMLResponseResult.UpdateInProgress:
                    ret = 11;
                    break;
            }

            return ret;
        }

        /// <summary>
        /// This is the function which is called when the Client application sends a transaction to the service to be processed.
        /// </summary>
        /// <param name="msg">Contains the information that allows us to communicate back to the client.</param>
        private int OnServerRequest(ref InterprocessServer.Message msg)
        {
            ServerRequest sr = new ServerRequest();
            sr.msg = msg;


            // "ACK" is a liveness probe from the client. It is answered straight away, before the
            // update check, and it neither sets the transaction flag nor starts a thread.
            if (msg._request == "ACK")
            {
                msg._response = "ACK";
                return 0;
            }

            Trace.Write("Received request");

            // While an update is downloading, no transaction starts. The client gets "UPDATE IN
            // PROGRESS" with result code 11.
            if (ApplicationUpdateInProgress)
            {
                Trace.Write("Update in progess, processing terminated");
                msg._response = "UPDATE IN PROGRESS";
                return GetResultCode(XMLResponseResult.UpdateInProgress);
            }

            // Setting this flag stops the update timer and disables the Check For Updates and
            // Restart menu items until the request finishes, so an update cannot restart the
            // program mid-transaction.
            ApplicationTransactionInProgress = true;

            // open window in thread
            Thread t = new Thread(new ParameterizedThreadStart(HandleClientRequest));
            t.SetApartmentState(ApartmentState.STA);
            t.Start(sr);

            // Blocks the caller until HandleClientRequest sets the event, so the client's reply
            // and result code only go back once the transaction thread has written both into sr.
            // The response is written to sr.msg, the caller's own Message, and the value returned
            // here comes from sr.ret.
            sr.evt.WaitOne();
            sr.evt.Close();

            Trace.Write("Request processed");

            ApplicationTransactionInProgress = false;

            return sr.ret;
        }

        /// <summary>
        /// Sets the third party logo, default country code, and default capture device settings based on the information in the request information block.
        /// </summary>
        /// <param name="r">The request XML block</param>
        /// <param name="imgByte">The third party logo</param>
        /// <param name="defaultCountryCode">The two character default country code</param>
        private void SetApplicationDefaults(Request_v1 r, ref byte[] imgByte, ref string defaultCountryCode)
        {
            // The outputs are reset first, so every early failure below still leaves a null logo
            // and "US".
            imgByte = null;
            defaultCountryCode = "US";

            VanRequest_v1 vr = new VanRequest_v1();
            vr.ApplicationProfile = new VanRequest_v1.ApplicationProfileType();
            String deviceId = null;
            String startSwipe = null;
            string defaultCountry = null;
            VanResponse_v1.ApplicationProfileResposeType appProfile = null;

            ApplicationCacheItem aci = null;
            aci = ApplicationCacheItem.GetItem(r.Application.ApplicationID);
            // Profiles are cached per application ID for 24 hours. A missing or expired entry
            // triggers a download, and a failed download is not cached, so the next request tries
            // again.
            if ((aci == null) || aci.HasExpired())
            {
                try
                {
                    Trace.Write("Downloading application profile");

                    vr.ApplicationProfile.Application = r.Application;

                    // although we are passing in a class, we are going to convert the data into a string and pass that
                    // this is because we are doing this for the VAN even when the client app does not call the VAN
                    // normally a class is expected to be sent
                    string uriString = "";

                    uriString = Transactions.GetDefaultSettingsStringFromWS(vr);
                    // The service returns a URL-encoded XML string, so it is decoded before it is
                    // parsed.
                    uriString = HttpUtility.UrlDecode(uriString);

                    appProfile = VanResponse_v1.FromXml(uriString).ApplicationProfileResponse;

                    Trace.Write("Downloaded application profile");

                    // The load time is stored in ticks. HasExpired compares it against
                    // DateTime.Now, so the time is local and a clock change moves the expiry.
                    aci = new ApplicationCacheItem();
                    aci.f_profile = appProfile;
                    aci.f_timeLoaded = DateTime.Now.Ticks;
                    ApplicationCacheItem.AddItem(r.Application.ApplicationID, aci);
                }

                catch (Exception ex)
                {
                    appProfile = null;
                    Trace.Write("Failed downloading application profile");
                    Trace.Write(" *** " + ex.ToString());
                }
            }
            else
            {
                Trace.Write("Application profile found in cache");
                appProfile = aci.f_profile;
            }

            if (appProfile != null)
            {
                Trace.Write("Processing application profile");
                try
                {
                    if (appProfile.Logo != null)
                    {
                        imgByte = Convert.FromBase64String(appProfile.Logo);
                    }
                }

                catch (Exception ex)
                {
                    imgByte = null;
                    Trace.Write("Invalid application profile logo");
                    Trace.Write(" *** " + ex.ToString());
                }


                // Settings arrive as a query string, for example
                // "device_id=3&start_swipe=1&default_country=CA ". With these values the device is
                // the one whose DeviceID is "3", the prompt is shown, and the country is "CA"
                // after trimming.
                if ((appProfile.Settings != null) && (appProfile.Settings.Length > 0))
                {
                    try
                    {
                        //HACK: Since we too things in SDK that are C# 2.0 specific, we have to define this as a 1.0 object.  We can't use var here, however.
                        System.Collections.Specialized.NameValueCollection appProperties = new System.Collections.Specialized.NameValueCollection();
                        appProperties = System.Web.HttpUtility.ParseQueryString(appProfile.Settings);

                        deviceId = appProperties["device_id"];
                        startSwipe = appProperties["start_swipe"];
                        defaultCountry = appProperties["default_country"];

                        // Set the capture device and display message property only if the user has not already set the settings.
                        if (UserSettingsSetByUser == false)
                        {
                            Trace.Write("No user settings, using application profile settings as default");

                            if (deviceId != null)
                            {
                                CurrentCaptureDevice = GetIDeviceById(deviceId);
                            }

                            if (startSwipe != null)
                            {
                                // start_swipe must be numeric. "0" gives false and any other
                                // integer gives true. Text such as "true" throws here and is
                                // logged as invalid settings.
                                this.ShowCaptureDevicePromptOnLoad = Convert.ToBoolean(Convert.ToInt16(startSwipe));
                            }
                        }

                        if (defaultCountry != null) defaultCountryCode = defaultCountry.Trim();
                    }
                    catch (Exception ex)
                    {
                        Trace.Write("Invalid application profile settings");
                        Trace.Write(" *** " + ex.ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Returns the IDevice interface for the capture device based on the passed in device id.
        /// </summary>
        /// <param name="deviceId">The device id</param>
        private IDevice GetIDeviceById(string deviceId)
        {
            string dllPath = AppDomain.CurrentDomain.BaseDirectory + "CaptureDevices\\";

            // This holds the device id and the assembly file name
            Dictionary<string, string> captureDevices = new Dictionary<string, string>();

            // Cache the capture devices
            if (Directory.Exists(dllPath))
            {
                IDevice tempCaptureDevice = null;
                FileInfo fi = null;

                foreach (string f in Directory.GetFiles(dllPath, "*.dll", SearchOption.AllDirectories))
                {
                    fi = new FileInfo(f);

                    // LoadCaptureDevice is given only the file name, so a DLL found in a subfolder
                    // is looked up in the top folder and skipped unless a file with the same name
                    // sits there too. A DLL that is no device (no type named after the file) skips
                    // only itself.
                    try
                    {
                        tempCaptureDevice = LoadCaptureDevice(fi.Name);
                    }
                    catch (Exception)
                    {
                        continue;
                    }

                    if (tempCaptureDevice != null)
                    {
                        captureDevices.Add(tempCaptureDevice.DeviceID(), fi.Name);
                    }
                }
            }

            // An id with no installed device gives no device.
            string tempDeviceName = null;
            captureDevices.TryGetValue(deviceId, out tempDeviceName);
            return LoadCaptureDevice(tempDeviceName);
        }

        /// <summary>
        /// Returns a capture device based on the file name of the DLL and returns a capture device.
        /// </summary>
        /// <param name="assemblyName">The file name of the capture device libary</param>
        /// <returns>An IDevice</returns>
        private IDevice LoadCaptureDevice(string assemblyName)
        {
            string dllPath = AppDomain.CurrentDomain.BaseDirectory + "CaptureDevices\\";

            if (System.IO.File.Exists(dllPath + assemblyName))
            {
                // Create a type representing the capture device we are going to use.
                Assembly tempAssembly = Assembly.LoadFrom(dllPath + assemblyName);
                Type tempType = tempAssembly.GetType(assemblyName.Replace(".dll", ""), true, true);
                IDevice tempCaptureDevice = (IDevice)tempAssembly.CreateInstance(tempType.FullName);

                if (tempCaptureDevice != null)
                {
                    return tempCaptureDevice;
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Handles any call from any method.
        /// </summary>
        /// <param name="state">A ServerRequest (ref IxriLia.InterprocessServer.Message msg, ref ManualResetEvent evt)</param>
        private void HandleClientRequest(Object state)
        {
            ServerRequest sr = (ServerRequest)state;

            // build XML from request XML passed back by SDK
            InterprocessServer.Message msg = sr.msg;

            Request_v1 r = null;

            string resp = "UNKNOWN ERROR";
            int ret = GetResultCode(XMLResponseResult.Unknown);
            byte[] appLogo = null;
            string appCountryCode = "US";

            try
            {
                Trace.Write("Processing request data");
                try
                {
                    // Any parse failure becomes a ProcessingException carrying code 7 and the text
                    // "INVALID REQUEST DATA", which the catch below sends back as is.
                    r = Request_v1.FromXml(msg._request);
                }
                catch (Exception)
                {
                    Trace.Write("Request data malformed, processing terminated");
                    throw new ProcessingException(XMLResponseResult.MalformedXMLRequest, "INVALID REQUEST DATA");
                }

                
                // validate fields in the request class
                string fieldMessage = "";
                // A request that fails field validation still gets an XML error response built
                // from the request, with code 7. No screen is shown.
                if (!r.IsValid(ref fieldMessage))
                {
                    resp = BrimeVia.Libraries.Transactions.CreateErrorResponse(r, "000000", fieldMessage);
                    ret = GetResultCode(XMLResponseResult.MalformedXMLRequest);

                    Trace.Write("Request data field validation failed, processing terminated");
                }
                else
                {
                    Trace.Write("Request data valid");

                    // Check the passed in language code and set the cultures based on said code.
                    // If the code or possible conversion fails, we set the culture to the default of EN

                    if (!(r.Application.LanguageID is null))
                    {
                        Trace.Write("Setting UI language");
                        try
                        {
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(r.Application.LanguageID);
                        }
                        catch (Exception)
                        {
                            Trace.Write("Language error, using default EN");
                            System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("EN");
                        }
                    }
                    else
                    {
                        Trace.Write("No language specified, using default EN");
                        System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("EN");
                    }

                    // Get the application logo and default country code
                    SetApplicationDefaults(r, ref appLogo, ref appCountryCode);

                    if (r.Payments != null) // check to see if is legacy payment request
                    {
                        // Exactly one payment block goes to a single-transaction screen chosen by
                        // type. Two or more blocks go to the MultiplePayments screen. An empty
                        // array also takes this branch.
                        if (r.Payments.Length == 1) // if there is one payment block, pull out the TransactionType, and create the proper Transaction Wizard
                        {
                            int v = Convert.ToInt32(r.Payments[0].TransactionBase.TransactionType);
                            Trace.Write(String.Format("Single payment, Transaction Type: {0}", v.ToString()));
                            // Transaction type values of 9 or less run with no dialog. The same
                            // type plus 10 (for example Sale + 10) shows the matching screen
                            // modally. Only the background path animates the tray icon here.
                            if (v <= 9)
                            {
                                Trace.Write("Non UI request, processing in background");
                                // start animating
                                StopSystemTrayIconAnimation = false;
                                MethodInvoker minvoker = new MethodInvoker(AnimateSystemTrayIcon);
                                minvoker.BeginInvoke(null, null);
                            }
                            switch (v)
                            {
                                case (int)TransactionType.Sale:
                                    using (Sale p = new Sale(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Auth:
                                    using (Auth p = new Auth(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.CaptureByRef:
                                    using (CaptureByReference p = new CaptureByReference(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Void:
                                    using (BrimeVia.Forms.Void p = new BrimeVia.Forms.Void(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Force:
                                    using (Force p = new Force(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.CreditByRef:
                                    using (CreditByReference p = new CreditByReference(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Credit:
                                    using (Credit p = new Credit(r))
                                    {
                                        p.AllowTransactionVoids = false;
                                        p.SubmitTransactionRequest();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                // UI variants carry the profile logo, the country code, the
                                // capture device and the prompt setting into the form. Background
                                // variants pass none of these and only turn off voids.
                                case (int)TransactionType.Sale + 10:
                                    using (Sale p = new Sale(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Auth + 10:
                                    using (Auth p = new Auth(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.CaptureByRef + 10:
                                    using (CaptureByReference p = new CaptureByReference(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        // The by-reference screens skip auto swipe and download
                                        // the referenced transaction's data before they show.
                                        p.IgnoreAutoSwipe = true;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.RequiresTransactionDataDownload = true;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Force + 10:
                                    using (Force p = new Force(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.CreditByRef + 10:
                                    using (CreditByReference p = new CreditByReference(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        p.IgnoreAutoSwipe = true;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.RequiresTransactionDataDownload = true;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;

                                case (int)TransactionType.Credit + 10:
                                    using (Credit p = new Credit(r))
                                    {
                                        p.ThirdPartyLogoByteArray = appLogo;
                                        p.CurrentCaptureDevice = this.CurrentCaptureDevice;
                                        p.ShowCaptureDevicePromptOnLoad = this.ShowCaptureDevicePromptOnLoad;
                                        p.DefaultCountryCode = appCountryCode;
                                        p.ShowDialog();
                                        resp = p.XMLResponse;
                                        ret = GetResultCode(p.LastXMLResponseResult);
                                    }
                                    break;
                            }
                        }
                        else
                        {
                            using (MultiplePayments ui = new MultiplePayments(r))
                            {
                                ui.CurrentCaptureDevice = CurrentCaptureDevice;
                                ui.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                                ui.DefaultCountryCode = appCountryCode;
                                ui.TopMost = true;
                                ui.Activate();
                                ui.ShowDialog();
                                resp = ui.XMLResponse;
                                ret = GetResultCode(ui.LastXMLResponseResult);
                            }
                        }
                    }
                    else if (r.VaultOperation != null) // check for vault operation
                    {
                        using (VaultOperation vaultOperationForm = new VaultOperation(r))
                        {
                            vaultOperationForm.ThirdPartyLogoByteArray = appLogo;
                            vaultOperationForm.ShowDialog();
                            resp = vaultOperationForm.XMLResponse;
                            ret = GetResultCode(vaultOperationForm.LastXMLResponseResult);
                        }
                    }
                    else if (r.Batch != null || r.RecurringStatusQueries != null || r.TransactionStatusQueries != null || r.VaultAccount != null || r.AccountQuery != null) // else pass through to the gateway
                    {
                        // start animating
                        StopSystemTrayIconAnimation = false;
                        MethodInvoker minvoker = new MethodInvoker(AnimateSystemTrayIcon);
                        minvoker.BeginInvoke(null, null);

                        using (PassThrough p = new PassThrough(r))
                        {
                            p.SubmitTransactionRequest();
                            resp = p.XMLResponse;
                            ret = GetResultCode(p.LastXMLResponseResult);
                        }
                    }
                }

                resp = resp.Trim();

                // An XML reply is re-parsed so that only its inner Response element goes back to
                // the client. Non-XML error text is returned unchanged. The check ignores case and
                // leading whitespace.
                if (resp.ToLower().StartsWith("<?xml"))
                {
                    resp = VanResponse_v1.FromXml(resp).Response.ToXml();
                }
            }
            catch (InvalidOperationException ex)
            {
                resp = "INVALID REQUEST DATA";
                ret = GetResultCode(XMLResponseResult.MalformedXMLRequest);

                Trace.Write(ex.ToString());
            }
            catch (ProcessingException ex)
            {
                resp = ex.Message;
                ret = GetResultCode(ex.XmlResponseResult);

                Trace.Write("Processing exception, " + ex.Message);
            }
            catch (Exception ex)
            {
                resp = "UNKNOWN ERROR";
                ret = GetResultCode(XMLResponseResult.MalformedXMLRequest);

                Trace.Write(ex.ToString());
            }

            // stop animating
            StopSystemTrayIconAnimation = true;

            // pass back return code and XML
            sr.ret = ret;
            sr.msg._response = resp;

            // set event
            sr.evt.Set();
        }

        /// <summary>
        /// Defines what happens when the Client application reqeusts that we update the application.
        /// </summary>
        private void UpdateApplication()
        {
            // This flag marks the start of a manual check. It is cleared on every early exit below
            // and stays set while a check or download continues asynchronously.
            inUpdateApplication = true;
            timerForAppUpdate.Stop();

            // Create a uri that defines where we are going to access.
            Uri mainTestPageUri = new Uri("https://www.cytanix.com/install/");

            // Create our web request and add content to it that defines the Test Response.
            WebRequest testForHostResponseRequest = WebRequest.Create(mainTestPageUri);

            try
            {
                Trace.Write("Preparing to test URL: " + mainTestPageUri.ToString());

                // A timeout of 900 ms keeps the menu click from blocking long. A slow host goes to
                // the catch and restarts the timer.
                testForHostResponseRequest.Timeout = 900;

                HttpWebResponse httpWebResponse = (HttpWebResponse)testForHostResponseRequest.GetResponse();

                if (httpWebResponse.StatusCode.Equals(HttpStatusCode.OK))
                {
                    Trace.Write("Entering UpdateApplication().");

                    // This return is taken after the reachability test and before the response is
                    // closed. The timer is not restarted here, but the menu handler restarts it.
                    if (ApplicationUpdatePending) // if update has already been downloaded, exit function
                    {
                        Trace.Write("ApplicationUpdatePending is true.  Exiting UpdateApplication().");
                        return;
                    }

                    if (ApplicationDeployment.IsNetworkDeployed)
                    {
                        Trace.Write("ApplicationApplication.IsNetworkDeployed = true.");
                        Trace.Write("Current Version: " + CurrentApplicationDeployment.CurrentVersion.ToString());
                        StopSystemTrayIconAnimation = false;
                        MethodInvoker minvoker = new MethodInvoker(AnimateSystemTrayIcon);
                        minvoker.BeginInvoke(null, null);

                        Trace.Write("Now calling CheckForUpdateAsync() of CurrentApplicationDeployment.");
                        // Returns at once. The animation and the timer are then handled in
                        // ad_CheckForUpdateCompleted.
                        CurrentApplicationDeployment.CheckForUpdateAsync();
                    }
                    else
                    {
                        Trace.Write("ApplicationDeployment.IsNetworkDeployed = false");
                        inUpdateApplication = false;
                        timerForAppUpdate.Start();
                    }
                }
                else
                {
                    Trace.Write("Response was not OK:" + httpWebResponse.StatusCode.ToString());
                    inUpdateApplication = false;
                    timerForAppUpdate.Start();
                }

                httpWebResponse.Close();
            }
            catch (Exception ex)
            {
                Trace.Write("Error during update: " + ex.ToString());
                inUpdateApplication = false;
                timerForAppUpdate.Start();
            }
        }

        /// <summary>
        /// Animates the system tray icon.
        /// </summary>
        private void AnimateSystemTrayIcon()
        {
            // A float is used as the dictionary key. The values stay whole numbers 1 to 6, so the
            // lookups match exactly.
            float i = 1;
            Dictionary<float, System.Drawing.Icon> animationIconDictionary = new Dictionary<float, System.Drawing.Icon>();
            // The caller clears the flag before it starts this, so a stop that comes before the
            // loop begins still ends it.

            animationIconDictionary.Add(1, Properties.Resources.Icon_Progress_16x16_01);
            animationIconDictionary.Add(2, Properties.Resources.Icon_Progress_16x16_02);
            animationIconDictionary.Add(3, Properties.Resources.Icon_Progress_16x16_03);
            animationIconDictionary.Add(4, Properties.Resources.Icon_Progress_16x16_04);
            animationIconDictionary.Add(5, Properties.Resources.Icon_Progress_16x16_05);
            animationIconDictionary.Add(6, Properties.Resources.Icon_Progress_16x16_06);
            // Cycles the six progress frames every 100 ms until StopSystemTrayIconAnimation is
            // set. The loop runs on a thread-pool thread through BeginInvoke.
            do
            {
                if (i > 6)
                {
                    i = 1;
                }

                // The tray icon is changed on the form's own thread: under Mono, drawing it from this
                // thread corrupts memory.
                Invoke((MethodInvoker)delegate { systemTrayIcon.Icon = animationIconDictionary[i]; });
                i++;
                Thread.Sleep(100);
            } while (!StopSystemTrayIconAnimation);

            Invoke((MethodInvoker)delegate { systemTrayIcon.Icon = Properties.Resources.BrimeVia; });
        }


        #endregion

        #region " NotifyIcon Control Events "

        /// <summary>
        /// Displays a balloon tip on the notify icon.
        /// </summary>
        /// <param name="timeoutInMs">The amount of time in milliseconds that the balloon will be displayed or until the user closes it.</param>
        /// <param name="messageToShow">The message to display on the balloon.</param>
        private void ShowMessage(int timeoutInMs, string messageToShow)
        {
            systemTrayIcon.BalloonTipText = messageToShow;
            systemTrayIcon.ShowBalloonTip(timeoutInMs);
        }

        private void Main_Resize(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Remove the system tray icon on close.
        /// </summary>
        private void Main_FormClosing(object sender, FormClosingEventArgs e)
        {
            systemTrayIcon.Visible = false;
            Trace.Write("Form closing...");
        }

        /// <summary>
        /// Handles the notify icon being double clicked.
        /// </summary>
        private void systemTrayIcon_DoubleClick(object sender, EventArgs e)
        {
            Trace.Write("System tray icon was double clicked.");
        }

        /// <summary>
        /// Calls function that will check for update when clicked.
        /// </summary>
        private void checkForUpdatesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Trace.Write("Clicked on Check For Updates tool strip item");
            timerForAppUpdate.Stop();
            Trace.Write("Updates timer was Stopped...");

            // The balloon is shown with a 1 ms timeout. Windows applies its own minimum display
            // time.
            ShowMessage(1, "Checking for updates...");
            Trace.Write("Showing Checking for updates balloon.");

            // if update has already been downloaded, ask user to restart
            if (ApplicationUpdatePending)
            {
                ShowMessage(10000, "A CytaNix update has been downloaded." + Environment.NewLine + "Please restart application.");
                Trace.Write("Application Update is pending.  Balloon prompted asking for a restart.");
            }
            else
            {
                Trace.Write("Application Update not pending.  Now calling UpdateApplication().");
                UpdateApplication();
                Trace.Write("UpdateApplication() finished.");
            }

            timerForAppUpdate.Start();
            Trace.Write("Updates timer was restarted..");
        }

        /// <summary>
        /// Calls restart functions when clicked.
        /// </summary>
        private void restartApplicationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            systemTrayIcon.Visible = false;   // remove icon from system tray
            Trace.Write("Restart Application tool strip item clicked.  Now restarting.");
            Application.Restart();
        }

        /// <summary>
        /// Writes to the log file that tracing has been turned on.
        /// </summary>
        private void onToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Tracing is turned on before the message is written so that the message is logged.
            Tracing = true;
            Trace.Write("Tracing turned ON.");
        }

        /// <summary>
        /// Writes to the log file that tracing has been turned off.
        /// </summary>
        private void offToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The message is written before tracing is turned off so that it still reaches the
            // log.
            Trace.Write("Tracing turned OFF.");
            Tracing = false;
        }

        /// <summary>
        /// Opens the ApplicationSettings form.
        /// </summary>
        private void settingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (ApplicationSettings settingsForm = new ApplicationSettings())
            {
                // Subscribe to the form's settings set change events so that we can change the form's behaviour when it changes.
                settingsForm.CaptureDeviceSet += settings_CaptureDeviceSet;
                settingsForm.ShowCaptureDeviceSet += settings_ShowCaptureDeviceSet;
                settingsForm.UserSettingsSet += settings_UserSettingsSet;

                settingsForm.ShowDialog();
            }
        }

        /// <summary>
        /// Opens the About form.
        /// </summary>
        private void aboutCytaNixToolStripMenuItem_Click(object sender, EventArgs e)
        {

            using (AboutApplication aboutBox = new AboutApplication())
            {
                aboutBox.Text = "About CytaNix";
                if (ApplicationDeployment.IsNetworkDeployed)
                {
                    aboutBox.ApplicationVersion = aboutBox.ApplicationVersion + CurrentApplicationDeployment.CurrentVersion.Major.ToString() + "." + CurrentApplicationDeployment.CurrentVersion.Minor.ToString() + "." + padLeft(CurrentApplicationDeployment.CurrentVersion.Build.ToString(), 3, "0") + "." + padLeft(CurrentApplicationDeployment.CurrentVersion.Revision.ToString(), 3, "0");
                }
                else
                {
                    aboutBox.ApplicationVersion = "X.X.XXX.XXX";
                }

                aboutBox.ShowDialog();
            }
        }

        /// <summary>
        /// Used by the aboutCytaNixToolStripMenuItem method to properly format the application version number.
        /// </summary>
        private string padLeft(string toPad, int padCount, string padString)
        {
            // Left-pads toPad to at least padCount characters with padString. For example, "7"
            // with 3 and "0" gives "007". Text already at or beyond the length is returned
            // unchanged.
            string newPadString = "";
            int i = 0;
            i = toPad.Length;
            for (; i < padCount; i++) newPadString = newPadString + padString;
            newPadString = newPadString + toPad;
            return newPadString;
        }

        #endregion

        #region " Form Settings Event Methods "

        private void settings_ShowCaptureDeviceSet(bool shouldShow)
        {
            ShowCaptureDevicePromptOnLoad = shouldShow;
        }

        private void settings_UserSettingsSet(bool SettingsSet)
        {
            UserSettingsSetByUser = SettingsSet;
        }

        private void settings_CaptureDeviceSet(IDevice selectedDevice)
        {
            CurrentCaptureDevice = selectedDevice;
        }

        #endregion

        #region " Application Deployment Event Method "

        /// <summary>
        /// This event method handles the completion of the download operation.
        /// </summary>
        private void ad_UpdateCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            Trace.Write("Entering UpdateCompleted event of CurrentApplicationDeployment.");

            StopSystemTrayIconAnimation = true;

            // A failed or cancelled download ends the cycle with nothing to restart for.
            if (e.Error != null || e.Cancelled)
            {
                Trace.Write("Update download failed or was cancelled.");
                ApplicationUpdateInProgress = false;
                inUpdateApplication = false;
                timerForAppUpdate.Start();
                return;
            }

            Trace.Write("Will prompt about download complete and ask for restart.");
            if (MessageBox.Show("The latest CytaNix update has been downloaded. " + Environment.NewLine + "This program needs to be restarted in order for changes to take effect." + Environment.NewLine + "Would you like to restart now?", "CytaNix Update Downloaded", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                systemTrayIcon.Visible = false;   // remove icon from system tray
                Trace.Write("User clicked YES. Will now restart application.");
                ApplicationUpdateInProgress = false;
                inUpdateApplication = false;
                // The flags are cleared before the restart because Application.Restart ends this
                // process.
                Application.Restart();
            }
            else
            {
                Trace.Write("User clicked NO.  Setting ApplicationUpdatePending flag to true.");
                // Declining the restart marks the update as pending. Later manual checks only ask
                // for a restart instead of downloading again. inUpdateApplication stays true; the
                // download is over, so requests and Exit are allowed again.
                ApplicationUpdatePending = true;
                ApplicationUpdateInProgress = false;
                Trace.Write("InUpdateApplication left as TRUE.");
                inUpdateApplication = true;
                Trace.Write("Cancel UpdateAsync.");
                // Cancels any pending update check. The downloaded update is kept and applied on
                // the next start.
                CurrentApplicationDeployment.CheckForUpdateAsyncCancel();
            }
        }


        /// <summary>
        /// This method handles the progress event, which is raised
        /// whenever the the state of the update download has changed.
        /// </summary>
        private void ad_UpdateProgressChanged(Object sender, DeploymentProgressChangedEventArgs e)
        {
            switch (e.State)
            {
                case DeploymentProgressState.DownloadingApplicationFiles:
                    Trace.Write(String.Format("DownloadingApplicationFiles: {0} of {1} bytes, {2}%",
                    System.Convert.ToString(e.BytesCompleted),
                    System.Convert.ToString(e.BytesTotal),
                    System.Convert.ToString(e.ProgressPercentage)));
                    break;

                case DeploymentProgressState.DownloadingApplicationInformation:
                    Trace.Write(String.Format("DownloadingApplicationInformation: {0} of {1} bytes, {2}%",
                    System.Convert.ToString(e.BytesCompleted),
                    System.Convert.ToString(e.BytesTotal),
                    System.Convert.ToString(e.ProgressPercentage)));
                    break;

                case DeploymentProgressState.DownloadingDeploymentInformation:
                    Trace.Write(String.Format("DownloadingDeploymentInformation: {0} of {1} bytes, {2}%",
                    System.Convert.ToString(e.BytesCompleted),
                    System.Convert.ToString(e.BytesTotal),
                    System.Convert.ToString(e.ProgressPercentage)));
                    break;
            }
        }

        /// <summary>
        /// This method handles what happens when a CheckForUpdateAsync function is completed by checking to see if an update is available and if it is then downloading it.
        /// </summary>
        private void ad_CheckForUpdateCompleted(object sender, CheckForUpdateCompletedEventArgs e)
        {
            Trace.Write("CheckForUpdateCompleted() entered.");
            string sValues = "";

            try
            {
                sValues = "CheckForUpdateCompletedEventArgs values: " + Environment.NewLine;

                if (e.Error != null)
                {
                    sValues = sValues + "Error: " + e.Error.ToString() + Environment.NewLine;
                }

                if (e.MinimumRequiredVersion != null)
                {
                    sValues = sValues + "MinimumRequiredVersion: " + e.MinimumRequiredVersion.ToString() + Environment.NewLine;
                }

                if (e.AvailableVersion != null)
                {
                    sValues = sValues + "AvailableVersion: " + e.AvailableVersion.ToString() + Environment.NewLine;
                }

                sValues = sValues + "IsUpdateRequired: " + Convert.ToString(e.IsUpdateRequired) + Environment.NewLine;
                sValues = sValues + "UpdateAvailable: " + Convert.ToString(e.UpdateAvailable) + Environment.NewLine;
                sValues = sValues + "UpdateSizeBytes: " + Convert.ToString(e.UpdateSizeBytes);
            }
            catch (Exception ex)
            {
                Trace.Write(ex.ToString());
            }
            finally
            {
                Trace.Write(sValues);
            }

            Trace.Write("e.UpdateAvailable is " + e.UpdateAvailable.ToString());
            Trace.Write("  ***ApplicationUpdateInProgress is " + ApplicationUpdateInProgress.ToString());

            // An update is offered only when one is available and no download is already running.
            if (e.UpdateAvailable && !ApplicationUpdateInProgress) // not in middle of update and update is available.
            {
                Trace.Write("Application update available. Will prompt for upgrade.");
                Trace.Write("Update Timer Disabled....");
                timerForAppUpdate.Stop();

                if (MessageBox.Show("A CytaNix update is available.  Would you like to upgrade to the latest version of CytaNix?", "CytaNix Update Available", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // Set before UpdateAsync so that new client requests are refused and Exit is
                    // blocked while files download.
                    ApplicationUpdateInProgress = true;
                    Trace.Write("User clicked YES.  Will now call UpdateAsync() on CurrentApplicationDeployment.");
                    CurrentApplicationDeployment.UpdateAsync();      // download and install update
                }
                else
                {
                    Trace.Write("User clicked NO.  Stopping icon animation and exiting CheckForUpdateCompleted.");
                    Trace.Write("Cancel UpdateAsync..");
                    // Declining the update ends the cycle here by stopping the animation,
                    // restarting the timer and clearing the in-progress flag.
                    CurrentApplicationDeployment.CheckForUpdateAsyncCancel();
                    StopSystemTrayIconAnimation = true;
                    Trace.Write("Update Timer Enabled and Restarted...");
                    timerForAppUpdate.Start();
                    Trace.Write("InUpdateApplication Set To False.");
                    inUpdateApplication = false;
                }
            }
            else
            {
                // No update, or a download already running, ends the cycle the same way as
                // declining.
                Trace.Write("Cancel UpdateAsync...");
                CurrentApplicationDeployment.CheckForUpdateAsyncCancel();
                Trace.Write("Application update NOT AVAILABLE.  Now exiting CheckForUpdateCompleted.");
                StopSystemTrayIconAnimation = true;
                Trace.Write("Update Timer Enabled and Restarted..");
                timerForAppUpdate.Start();
                Trace.Write("InUpdateApplication set To False");
                inUpdateApplication = false;
            }
        }

        #endregion

        #region " Timer Events "

        /// <summary>
        ///  This method handles the timer event
        /// </summary>
        private void timerForAppUpdate_Tick(object sender, EventArgs e)
        {
            Trace.Write("AutoUpdate Disabled for this version.  Use Manual from Taskbar option");
        }

        #endregion

        #region " Tray Icon Context Menu Events "


        /// <summary>
        /// Opens the log file with the associated reader, falling back to notepad.
        /// </summary>
        private void viewLogToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log"))
            {
                try
                {
                    System.Diagnostics.Process.Start(System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log");
                }
                catch (Exception)
                {
                    // If no program is associated with .log files, Notepad at its fixed path is
                    // tried next. If that fails too, the full path is shown so the user can open
                    // the file.
                    if (File.Exists(@"C:\Windows\notepad.exe"))
                    {
                        try
                        {
                            System.Diagnostics.ProcessStartInfo p = new System.Diagnostics.ProcessStartInfo(@"C:\Windows\notepad.exe", System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log");
                            System.Diagnostics.Process.Start(p);
                        }
                        catch
                        {
                            MessageBox.Show("No reader is defined for *.LOG files. Please manually open the LOG file at: " + Environment.NewLine + System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log", "CytaNix");
                        }
                    }
                    else
                    {
                        MessageBox.Show("No reader is defined for *.LOG files. Please manually open the LOG file at: " + Environment.NewLine + System.AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log", "CytaNix");
                    }
                }
            }
        }

        /// <summary>
        /// Closes the CytaNix application.
        /// </summary>
        private void closeCytaNixToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Exit is refused while an update is downloading, and a balloon tip is shown instead.
            if (!ApplicationUpdateInProgress) // not in update, allow form to close
            {
                Close();
            }
            else // in update, do not allow form to close and do not allow user the ability to remove the Update notify icon.
            {
                ShowMessage(1, "An Update is in Progress, Please Wait.");
            }
        }


        /// <summary>
        /// Keeps the form minimized so it cannot be restored.
        /// </summary>
        private void Main_SizeChanged(object sender, EventArgs e)
        {
            // Any restore or maximize is undone at once, so the form can never be shown.
            if (this.WindowState != FormWindowState.Minimized)
            {
                this.WindowState = FormWindowState.Minimized;
            }
        }

        #endregion

        #region " Nested Types "

        /// <summary>
        /// Caches downloaded application profiles for 24 hours.
        /// </summary>
        public class ApplicationCacheItem
        {
            private static Dictionary<string, ApplicationCacheItem> _applicationCache = new Dictionary<string, ApplicationCacheItem>();

            public VanResponse_v1.ApplicationProfileResposeType f_profile = null;
            public long f_timeLoaded = 0;

            public ApplicationCacheItem()
            {
            }

            public bool HasExpired()
            {
                // The age is measured from the tick count stored at load. For example, a profile
                // loaded 25 hours ago has TotalHours = 25 and is expired.
                TimeSpan age = new TimeSpan(DateTime.Now.Ticks - f_timeLoaded);
                if (age.TotalHours >= 24) return true; else return false;
            }

            public static ApplicationCacheItem GetItem(string applicationId)
            {
                ApplicationCacheItem item = null;

                // The dictionary is shared by concurrent request threads, so reads and writes lock
                // on it.
                lock (_applicationCache)
                {
                    if (_applicationCache.ContainsKey(applicationId)) item = _applicationCache[applicationId];
                }

                return item;
            }

            public static void AddItem(string applicationId, ApplicationCacheItem aci)
            {
                lock (_applicationCache)
                {
                    // The indexer replaces an expired entry under the same application ID instead
                    // of throwing on a duplicate key.
                    _applicationCache[applicationId] = aci;
                }
            }
        }

        /// <summary>
        /// Holds a client request while it is processed on a separate thread.
        /// </summary>
        private class ServerRequest
        {
            public InterprocessServer.Message msg;
            public int ret;
            /// <summary>
            /// Starts unset. The worker thread sets it once the result is written, and the server
            /// thread waits on it.
            /// </summary>
            public ManualResetEvent evt = new ManualResetEvent(false);

            public ServerRequest()
            {
            }
        }

        #endregion
    }
}
