using System.Windows.Forms;
using BrimeVia.BaseForms;
using NorvaRen.Client;
using NorvaRen.VAN;

namespace BrimeVia.Forms
{
    public class VoidTransactionPrompt : Form
    {
        public event d_XMLResponseEventHandler VoidProcessed;

        public VoidTransactionPrompt(VanResponse_v1 response, VanRequest_v1 request, Request_v1 clientRequest)
        {
        }

        public bool TransactionsMayNeedVoiding()
        {
            return false;
        }
    }
}
