namespace BrimeVia.Forms
{
    /// <summary>
    /// The card screen of a Sale, for the Force transaction type.
    /// </summary>
    public class Force : Sale
    {
        public Force(NorvaRen.Client.Request_v1 xmlRequest)
            : base(xmlRequest)
        {
        }

        protected override void SetupUI()
        {
            base.SetupUI();
            this.Text = "Nimbus Exchange - Force";
        }
    }
}
