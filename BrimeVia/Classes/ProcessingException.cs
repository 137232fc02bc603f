using System;
using BrimeVia.BaseForms;

namespace BrimeVia.Classes
{
    /// <summary>
    /// Stops a request with the result and text that go back to the client.
    /// </summary>
    public class ProcessingException : Exception
    {
        public ProcessingException(XMLResponseResult result, string message) : base(message)
        {
            XmlResponseResult = result;
        }

        public XMLResponseResult XmlResponseResult { get; private set; }
    }
}
