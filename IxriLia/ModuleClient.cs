using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace IxriLia
{
    /// <summary>
    ///  The IModuleClient interface defines all functions for the ModuleClient class.
    /// </summary>
    [ComVisible(true)]
    [Guid("AE7B4978-B7A2-40de-89D0-2A90DE179324")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IModuleClient
    {
        [DispId(1)]
        string GetUniqueID();

        [DispId(2)]
        string[] GetUniqueIds(int numberOfIds);

        [DispId(3)]
        IModuleResponse GetResponse(string request);
    }

    /// <summary>
    /// The ModuleClient class is a helper class that performs tasks that need to performed by all modules.
    /// </summary>
    [ComVisible(true)]
    [Guid("89BB4535-5A89-43a0-89C5-19A4697E5C5C")]
    [ProgId("IxriLia.ModuleClient")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(IModuleClient))]
    public class ModuleClient : IModuleClient
    {
        /// <summary>
        /// Returns a single unique ID.
        /// </summary>
        /// <returns>System generated unique string.</returns>
        public string GetUniqueID()
        {
            return Guid.NewGuid().ToString();
        }

        /// <summary>
        /// Returns an array of unique IDs.
        /// </summary>
        /// <param name="numberOfIds">Number of IDs to generate.</param>
        /// <returns>Array of system generated unique strings.</returns>
        public string[] GetUniqueIds(int numberOfIds)
        {
            List<string> list = new List<string>();

            for (int i = 0; i < numberOfIds; i++) {
                list.Add(Guid.NewGuid().ToString());
            }

            return (list.ToArray());
        }

        /// <summary>
        /// Function gets the exchange engine to process the specified request.
        /// </summary>
        /// <param name="request">Request data being passed to the exchange engine.</param>
        /// <returns>ModuleResponse object.</returns>
        public IModuleResponse GetResponse(string request)
        {
            InterprocessClient client = new InterprocessClient();
            ModuleResponse response = new ModuleResponse();

            response._statusCode = client.Process(request, out response._responseText);
            if (response._statusCode != 0) {
                response._statusDescription = response._responseText;
                response._responseText = "";
            }

            return(response);
        }
    }
}
