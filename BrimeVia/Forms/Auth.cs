namespace BrimeVia.Forms
{
    /// <summary>
    /// The card screen of a Sale, for the Auth transaction type.
    /// </summary>
    public class Auth : Sale
    {
        public Auth(NorvaRen.Client.Request_v1 xmlRequest)
            : base(xmlRequest)
        {
        }

        protected override void SetupUI()
        {
            base.SetupUI();
            this.Text = "Nimbus Exchange - Auth";
        }
    }
}
