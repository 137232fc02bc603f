using NorvaRen.Client;

namespace BrimeVia.Forms
{
    /// <summary>
    /// Credits a stored transaction by its reference, with the Capture By Reference screen.
    /// </summary>
    public class CreditByReference : CaptureByReference
    {
        public CreditByReference(Request_v1 clientRequest) : base(clientRequest)
        {
        }

        protected override void SetupUI()
        {
            base.SetupUI();
            this.Text = "Fernhill Exchange - Credit By Reference";
        }
    }
}
