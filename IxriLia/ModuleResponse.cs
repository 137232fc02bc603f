using System;
using System.Runtime.InteropServices;

namespace IxriLia
{
    /// <summary>
    ///  The IModuleResponse interface defines all functions for the ModuleResponse class.
    /// </summary>
    [ComVisible(true)]
    [Guid("00DF57E4-0965-487f-8708-EDBDBE2FDFC0")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IModuleResponse
    {
        [DispId(1)]
        int GetStatusCode();

        [DispId(2)]
        string GetStatusDescription();

        [DispId(3)]
        string GetResponseText();

        [DispId(4)]
        int GetResponseLength();
    }

    /// <summary>
    /// The ModuleResponse class encapsulates the response received from the exchange engine when a client application performs a request.
    /// </summary>
    [ComVisible(true)]
    [Guid("41A449A9-EFA9-45e5-A6BD-9896A8194CD0")]
    [ProgId("IxriLia.ModuleResponse")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(IModuleResponse))]
    public class ModuleResponse : IModuleResponse
    {
        public int _statusCode;
        public string _statusDescription;
        public string _responseText;

        /// <summary>
        /// ModuleResponse constructor.
        /// </summary>
        public ModuleResponse()
        {
            _statusDescription = "OK";
        }

        /// <summary>
        /// Function returns the status code of the response operation. A status code of zero indicates a successful operation.
        /// </summary>
        /// <returns>Status code.</returns>
        public int GetStatusCode()
        {
            return (_statusCode);
        }

        /// <summary>
        /// Function returns the status description of the response operation.
        /// </summary>
        /// <returns>Status description.</returns>
        public string GetStatusDescription()
        {
            return (_statusDescription);
        }

        /// <summary>
        /// Function returns the response.
        /// </summary>
        /// <returns>Response text.</returns>
        public string GetResponseText()
        {
            return (_responseText);
        }

        /// <summary>
        /// Function returns the length of the response text.
        /// </summary>
        /// <returns>Response text length.</returns>
        public int GetResponseLength()
        {
            return (_responseText == null ? 0 : _responseText.Length);
        }
    }
}
