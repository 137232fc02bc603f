/*
 * Turns a client request into a VAN request by copying its application, batch, transaction and
 * recurring status queries, vault account and account query across unchanged, with no wizard UI
 * setup of its own and transaction voids turned off.
 */
using System.Windows.Forms;
using BrimeVia;
using NorvaRen.Client;
using NorvaRen.VAN;
using BrimeVia.BaseForms.TransactionForms;

namespace BrimeVia.Forms
{
	public partial class PassThrough : BaseTransactionWizard
	{
		public PassThrough()
		{
			InitializeComponent();
		}

        public PassThrough(Request_v1 xmlRequest)
            : base(xmlRequest)
		{
			InitializeComponent();
		}
		
		#region BaseForm Overrides
        protected override void LoadInitialData()
        {
            base.LoadInitialData();
        }

        protected override void SetupUI()
        {
        }
		
		
		protected override void CreateVANRequestObject()
		{
            VanRequest_v1 VanRequest = new VanRequest_v1();
            VanRequest_v1.ApplicationProfileType APType = new VanRequest_v1.ApplicationProfileType();

            // The VAN request keeps the application inside a profile object, so it is wrapped here
            // rather than assigned directly.
            APType.Application = base.ClientRequest.Application;

            VanRequest.ApplicationProfile = APType;
            VanRequest.Batch = base.ClientRequest.Batch;
            VanRequest.TransactionStatusQueries = base.ClientRequest.TransactionStatusQueries;
            VanRequest.RecurringStatusQueries = base.ClientRequest.RecurringStatusQueries;
            VanRequest.VaultAccount = base.ClientRequest.VaultAccount;
            VanRequest.AccountQuery = base.ClientRequest.AccountQuery;

            // Voids are switched off for this transaction type.
            base.AllowTransactionVoids = false;


            // The request is handed to the base only after every field is filled in.
            base.VANRequest = VanRequest;

		}
		#endregion
	}
}
