namespace BrimeVia.Forms
{
    /// <summary>
    /// The card screen of a Sale, for the Credit transaction type.
    /// </summary>
    public class Credit : Sale
    {
        public Credit(NorvaRen.Client.Request_v1 xmlRequest)
            : base(xmlRequest)
        {
        }

        protected override void SetupUI()
        {
            base.SetupUI();
            this.Text = "Nimbus Exchange - Credit";
        }
    }
}
