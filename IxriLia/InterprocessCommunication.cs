/*
 * Sends a request string to a server object in another process run by the same user, over a .NET
 * remoting IPC channel, with each call encrypted under a fresh key. The client registers an IPC
 * channel if needed, then looks for a top-level window that carries a per-user property tag. If no
 * such window is found, it launches the application and returns 4. Otherwise it gets a proxy,
 * checks the session with an "ACK" round trip, and then sends the real request. On the server
 * side, Process decrypts the key with the shared secret, decrypts the request with that key, hands
 * it to the static handler, and encrypts the reply with the same key.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;

namespace IxriLia
{
    /// <summary>
    /// The InterprocessCommunication interface defines all functions for the InterprocessCommunication class.
    /// </summary>
    [ComVisible(false)]
    public interface IInterprocessCommunication
    {
        int Process(string key, string request, out string response);
    }

    /// <summary>
    /// The InterprocessCommunication class is derived from MarshalByRefObject which allows remote .NET processes to connect with it and execute its functions.
    /// </summary>
    [ComVisible(false)]
    public class InterprocessCommunication : MarshalByRefObject, IInterprocessCommunication
    {
        /// <summary>
        /// Function handles all interprocess communications between 2 .NET processes.
        /// </summary>
        /// <param name="key">Key used to encrypt message data.</param>
        /// <param name="request">Task to be performed.</param>
        /// <param name="response">Response data.</param>
        /// <returns>Result code of the message handler.</returns>
        public int Process(string key, string request, out string response)
        {
            // The key arrives encrypted with the shared secret, so it must be decrypted first:
            // both the request and the response depend on it.
            key = Crypto.Decrypt(0, "SHARED-KEY-PLACEHOLDER", 1, key);
            request = Crypto.Decrypt(0, key, 1, request);

            InterprocessServer.Message msg = new InterprocessServer.Message(request);
            // _handler is static and is set by InterprocessServer.Start; the handler fills
            // msg._response, and its return value becomes the caller's result code unchanged.
            int result = InterprocessServer._handler(ref msg);

            response = Crypto.Encrypt(0, key, 1, msg._response);
            return (result);
        }
    }

    [ComVisible(false)]
    class InterprocessClient
    {
        /// <summary>
        /// Never reset, so on one instance only the first failed acknowledgement gets a retry.
        /// </summary>
        private int _attempts;
        /// <summary>
        /// Cached once found, so later calls on this instance skip the window search.
        /// </summary>
        private IntPtr _hwnd = IntPtr.Zero;

        /// <summary>
        /// Function to initialize an Interprocess client.
        /// </summary>
        public InterprocessClient()
        {
        }

        /// <summary>
        /// Result codes: 1 for an empty request, 2 for channel registration, 4 when the application
        /// is not running or detection fails, 3 for proxy creation, 5 for handshake or call
        /// failure; any other value is the server handler's result.
        /// </summary>
        public int Process(string request, out string response)
        {
            if (request == null || request.Length == 0)
            {
                response = "Invalid request data error";
                return (1);
            }

            IInterprocessCommunication proxy = null;
            int result = 0;

            try
            {
                // Registering a second channel with the same name throws, so the check looks for
                // an existing "ipc" channel first.
                if (!IsChannelRegistered()) {
                    System.Runtime.Remoting.Channels.Ipc.IpcChannel channel = new System.Runtime.Remoting.Channels.Ipc.IpcChannel();
                    ChannelServices.RegisterChannel(channel, false);
                }
            }
            catch (Exception ex)
            {
                response = "Communication channel error, " + ex.Message;
                return(2);
            }
                                
            // Serializes the window lookup and the launch on this instance, so two concurrent
            // calls do not both start the application.
            lock (this) {
                try {
                    if (_hwnd == IntPtr.Zero) {
                        GetRunningInstance();
                        if (_hwnd == IntPtr.Zero) {
                            string url = GetInstallURL();

                            if (System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Programs) + @"\Sage Payment Solutions")) {
                                System.IO.DirectoryInfo directoryInfo = new System.IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.Programs) + @"\Sage Payment Solutions");
                                System.IO.FileInfo[] files = directoryInfo.GetFiles("Sage Exchange.appref-ms");

                                if (files.Length == 0) {
                                    OpenURL(url);
                                    response = "Application not installed locally, attempting to start from web site";
                                    // A launch was attempted but the application cannot answer
                                    // yet, so the caller gets 4 and must call again later.
                                    return (4);
                                }
                                else {
                                    System.Diagnostics.Process.Start(files[0].FullName);
                                    response = "Application not running, starting application from shortcut";
                                    return (4);
                                }
                            }
                            else {
                                OpenURL(url);
                                response = "Application not installed locally, attempting to start from web site";
                                return (4);
                            }
                        }
                    }
                }
                catch (Exception ex) {
                    response = "Application detection error, " + ex.Message;
                    return (4);
                }
            }

            try
            {
                // This has to match the server. There, the port name is portName plus domain plus
                // user, so the server must be started with port name "TORDALOR" and object URI
                // "Module" for this address to resolve.
                string objectUri = "ipc://TORDALOR";
                objectUri += Environment.UserDomainName + Environment.UserName;
                objectUri += "/Module";

                // GetObject does not contact the server; connection failures first surface on the
                // Process call below.
                proxy = (IInterprocessCommunication) Activator.GetObject(typeof (IInterprocessCommunication), objectUri);
            }
            catch (Exception ex)
            {
                response = "Communication initialization error, " + ex.Message;
                return(3);
            }

            try
            {
                // A new GUID acts as the session key for this round trip only; the shared secret
                // protects the key itself.
                string key = Guid.NewGuid().ToString();
                string ackKey = Crypto.Encrypt(0, "SHARED-KEY-PLACEHOLDER", 1, key);
                string ackRequest = Crypto.Encrypt(0, key, 1, "ACK");

                result = proxy.Process(ackKey, ackRequest, out response);
                response = Crypto.Decrypt(0, key, 1, response);

                if (response != "ACK")
                {
                    throw new Exception("Invalid ACK response");
                }
            }
            catch (Exception ex)
            {
                proxy = null;

                response = "Communication session acknowledgement error, " + ex.Message;
                // The first failure retries the whole method once by recursion; the recursive call
                // overwrites the response set above. A second failure returns 5.
                if (_attempts == 0)
                {
                    _attempts++;
                    return (Process(request, out response));
                }
                else
                {
                    return(5);
                }
            }
                
            try
            {
                // The real request uses a fresh key, separate from the one used for the handshake.
                string key = Guid.NewGuid().ToString();
                string encryptedKey = Crypto.Encrypt(0, "SHARED-KEY-PLACEHOLDER", 1, key);
                string encryptedRequest = Crypto.Encrypt(0, key, 1, request);

                result = proxy.Process(encryptedKey, encryptedRequest, out response);
                response = Crypto.Decrypt(0, key, 1, response);

                proxy = null;
            }
            catch (Exception ex)
            {
                proxy = null;

                response = "Communication error, " + ex.Message;
                return(5);
            }

            return (result);
        }

        private bool IsChannelRegistered() {
            foreach (IChannel channel in ChannelServices.RegisteredChannels) {
                if (channel.ChannelName == "ipc") {
                    return(true);
                }
            }

            return(false);
        }

        /// <summary>
        /// Any failure falls back to the built-in URL. That includes a missing key, which
        /// RegistryReader throws on, and a missing value, where ToString on null throws.
        /// </summary>
        private string GetInstallURL()
        {
            string url = null;

            try {
                RegistryReader reg = new RegistryReader();
                url = reg.ReadValueName(RegistryReader.KEY_BASE.LOCAL_MACHINE, @"SOFTWARE\Sage Payment Solutions\Sage Exchange", "URL").ToString();
            }
            catch (Exception) {
                url = "https://install.vendor.example/install/PaymentExchange.application";
            }

            return(url);
        }

        /// <summary>
        /// If the shell cannot open the URL, the browser is started by name; a second failure is
        /// swallowed, and the caller still returns 4.
        /// </summary>
        private void OpenURL(string url)
        {
            try {
                System.Diagnostics.Process.Start(url);
            }
            catch (Exception) {
                try {
                    System.Diagnostics.Process.Start("iexplore.exe", url);
                }
                catch (Exception) {
                }
            }
        }

        /// <summary>
        /// EnumWindows callback. Returning 0 stops enumeration at the first tagged window. The
        /// stored value is the property data, which the server sets to its own window handle.
        /// </summary>
        int WindowEnumProc(IntPtr hWnd, int lParam)
        {
            string tag = "TORDALOR-Exchange-" + Environment.UserDomainName + Environment.UserName;

            IntPtr hwnd = Win32.GetProp(hWnd, tag);

            if (hwnd.ToInt32() != 0) {
                _hwnd = hwnd;
                return (0);
            }
            else {
                return (1);
            }
        }

        private void GetRunningInstance()
        {
            Win32.EnumWindowsProc callback = new Win32.EnumWindowsProc(WindowEnumProc);
            Win32.EnumWindows(callback, 0);
        }
    }
}
