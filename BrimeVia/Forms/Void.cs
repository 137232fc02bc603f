using NorvaRen.Client;

namespace BrimeVia.Forms
{
    /// <summary>
    /// Voids a stored transaction by its reference; it runs in the background only.
    /// </summary>
    public class Void : CaptureByReference
    {
        public Void(Request_v1 clientRequest) : base(clientRequest)
        {
        }
    }
}
