using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Text;

namespace IxriLia
{
    /// <summary>
    /// The InterprocessServer class defines a server that is initialized and invoked by .NET remote to allow for interprocess communication between running processes.
    /// </summary>
    [ComVisible(false)]
    public class InterprocessServer
    {
        /// <summary>
        /// Message class for use by the message handler callback function.
        /// </summary>
        [ComVisible(false)]
        public class Message
        {
            public string _request;
            public string _response;

            /// <summary>
            /// Constructor for the message class.
            /// </summary>
            /// <param name="request">The message request data.</param>
            public Message(string request)
            {
                this._request = request;
            }
        }

        /// <summary>
        /// Message handler delegate definition for use by the message handler callback function.
        /// </summary>
        public delegate int MessageHandler(ref Message msg);

        private IpcServerChannel _channel;
        internal static MessageHandler _handler;
        private Exception _ex;
        private IntPtr _hwnd = IntPtr.Zero;
        private IntPtr _taggedHwnd = IntPtr.Zero;

        public InterprocessServer()
        {
        }

        /// <summary>
        /// Returns any exception of the routine.
        /// </summary>
        public Exception EXCEPTION
        {
            get { return _ex; }
        }

        private void TagWindow(IntPtr hwnd, string tag)
        {
            if (Win32.SetProp(hwnd, tag, (int) hwnd) == 0)
            {
                throw new Exception("Could not setup application identifier.");
            }
            _taggedHwnd = hwnd;
        }

        /// <summary>
        /// Function starts the interprocess communication server.
        /// </summary>
        /// <param name="handler">MessageHandler</param>
        /// <returns>0 = success, otherwise error.</returns>
        public int Start(IntPtr hwnd, string portName, string objectUri, MessageHandler handler)
        {
            if (handler == null)
                return (1);

            _handler = handler;

            if (portName == null || portName.Length == 0)
            {
                _ex = new Exception("Invalid port name.");
                return (2);
            }

            if (objectUri == null || objectUri.Length == 0)
            {
                _ex = new Exception("Invalid object URI.");
                return (3);
            }

            _hwnd = IntPtr.Zero;
            GetRunningInstance();
            if (_hwnd != IntPtr.Zero)
            {
                return (5);
            }

            try
            {
                TagWindow(hwnd, "TORDALOR-Exchange-" + Environment.UserDomainName + Environment.UserName);
            }
            catch (Exception ex)
            {
                _ex = ex;
                return (3);
            }

            IDictionary properties = new Hashtable();
            properties["portName"] = portName + Environment.UserDomainName + Environment.UserName;
            properties["authorizedGroup"] = System.Security.Principal.WindowsIdentity.GetCurrent().Name;
            properties["exclusiveAddressUse"] = false;

            try
            {
                _channel = new IpcServerChannel(properties, null);
                ChannelServices.RegisterChannel(_channel, false);
            }
            catch (Exception ex)
            {
                _channel = null;
                _ex = ex;
                Stop();
                return(4);
            }

            try
            {
                // A start after Stop finds the service still registered; only the channel went.
                if (!Array.Exists(RemotingConfiguration.GetRegisteredWellKnownServiceTypes(), delegate(WellKnownServiceTypeEntry e) { return e.ObjectUri == objectUri; }))
                    RemotingConfiguration.RegisterWellKnownServiceType(typeof (InterprocessCommunication), objectUri, WellKnownObjectMode.SingleCall);
            }
            catch (Exception ex)
            {
                _ex = ex;
                Stop();
                return(5);
            }

            return (0);
        }

        /// <summary>
        /// Function shuts down the interprocess communication server and removes the window's tag.
        /// </summary>
        public void Stop()
        {
            if (_channel != null) {
                ChannelServices.UnregisterChannel(_channel);
            }

            _channel = null;
            Win32.RemoveProp(_taggedHwnd, "TORDALOR-Exchange-" + Environment.UserDomainName + Environment.UserName);
            _taggedHwnd = IntPtr.Zero;
        }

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

    /// <summary>
    /// The Win32 class provides access to win32 native functions that can be invoked via platform invoke.
    /// </summary>
    public class Win32
    {
        [DllImport("user32.dll")]
        public static extern long SendMessage(IntPtr hWnd, UInt32 Msg, UInt32 wParam, ref COPYDATASTRUCT lParam);

        [DllImport("user32")]
        public static extern IntPtr GetProp(IntPtr hwnd, string lpString);

        [DllImport("user32")]
        public static extern int SetProp(IntPtr hwnd, string lpString, int hData);

        [DllImport("user32")]
        public static extern IntPtr RemoveProp(IntPtr hwnd, string lpString);

        [DllImport("user32")]
        public static extern int GetWindowText(int hwnd, StringBuilder lpString, uint
            bufferSize);

        [DllImport("user32.dll")]
        public static extern int EnumWindows(EnumWindowsProc callback, int lParam);

        [DllImport("user32.dll")]
        public static extern bool SetWindowPos(IntPtr hWnd, IntPtr
           hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);

        public delegate int EnumWindowsProc(IntPtr hwnd, int lParam);

        public struct COPYDATASTRUCT
        {
            public IntPtr dwData;
            public int cbData;
            public IntPtr lpData;
        }
    }
}
