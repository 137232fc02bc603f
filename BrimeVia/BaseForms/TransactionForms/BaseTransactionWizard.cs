using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using BrimeVia.Classes;
using BrimeVia.Forms;
using BrimeVia.Libraries;
using NorvaRen.Client;
using NorvaRen.VAN;

namespace BrimeVia.BaseForms.TransactionForms
{
    /// <summary>
    /// A screen in steps (the pages of tcSteps) with Back, Next, Submit and Cancel. The screens
    /// fill in LoadInitialData, SetupUI and CreateVANRequestObject; SubmitTransactionRequest sends
    /// the request to the gateway and keeps its reply.
    /// </summary>
    public class BaseTransactionWizard : BaseDisplayForm
    {
        protected BrimeVia.BaseControls.TabControl tcSteps;
        protected TabPage tabPage1;
        protected TabPage tabPage2;
        protected TabPage tabPage3;
        protected BrimeVia.BaseControls.Button btnBack;
        protected BrimeVia.BaseControls.Button btnNext;
        protected BrimeVia.BaseControls.Button btnSubmit;
        protected BrimeVia.BaseControls.Button btnCancel;
        protected Panel panelBrowser;
        protected WebBrowser wbBrowser;

        private Request_v1 f_ClientRequest;
        private string f_PaymentInformationFromVaultGuid = "";

        /// <summary>
        /// Raised instead of sending when live processing is off: the collected request's XML.
        /// </summary>
        public event d_XMLResponseEventHandler TransactionProcessed;

        public event EventHandler<WizardCancelEventArgs> BeforeStepChanged;
        public event EventHandler<WizardCancelEventArgs> BeforeSubmit;

        public BaseTransactionWizard()
        {
            InitializeComponent();
        }

        public BaseTransactionWizard(Request_v1 xmlRequest)
        {
            f_ClientRequest = xmlRequest;
            InitializeComponent();
        }

        #region Properties

        public Request_v1 ClientRequest
        {
            get { return f_ClientRequest; }
        }

        public VanRequest_v1 VANRequest { get; protected set; }

        public bool AllowTransactionVoids { get; set; } = true;

        public bool AllowLiveTransactionProcessing { get; set; } = true;

        public bool RequiresTransactionDataDownload { get; set; }

        public bool RemoteDataLoadFailed { get; private set; }

        /// <summary>
        /// True once the screen has loaded, so the request is built from what it shows.
        /// </summary>
        public bool UIRequired { get; private set; }

        public DataSet TransactionDataFromStorage { get; private set; }

        public string CreditCardNumberToVoid { get; set; }

        /// <summary>
        /// The vault's stored card, "cardnumber|MMYY"; empty when none was read.
        /// </summary>
        public string PaymentInformationFromVaultGuid
        {
            get { return f_PaymentInformationFromVaultGuid; }
        }

        public List<Control> WizardStepDescriptions { get; } = new List<Control>();

        public int MaxTabsUsed { get; set; } = 1;

        #endregion

        #region Overridables

        /// <summary>
        /// Reads the vault's card for a request that names a vault GUID, and the referenced
        /// transaction when the screen needs it.
        /// </summary>
        protected virtual void LoadInitialData()
        {
            string guid;
            Request_v1.MerchantType merchant = (ClientRequest.VaultOperation != null) ? ClientRequest.VaultOperation.Merchant : ClientRequest.Payments[0].Merchant;

            bool hasGuid = ClientRequestHasVaultGuid(out guid);

            Exception error = RunInBackground(delegate()
            {
                if (hasGuid)
                {
                    f_PaymentInformationFromVaultGuid = Transactions.GetVaultData(merchant.MerchantID, merchant.MerchantKey, guid) ?? "";
                }

                if (RequiresTransactionDataDownload)
                {
                    TransactionDataFromStorage = Transactions.GetTransactionDataByReference(merchant.MerchantID, merchant.MerchantKey, ClientRequest.Payments[0].TransactionBase.VANReference);
                }
            }, UIRequired);

            if (error != null)
            {
                RemoteDataLoadFailed = true;
                BrimeVia.Libraries.Logging.Trace.Write("Remote data load failed: " + error.Message);
            }
        }

        /// <summary>
        /// Runs the work on a worker thread and returns what it threw, if anything. With
        /// pumpMessages the calling screen keeps handling its messages meanwhile, so a gateway call
        /// never waits on the screen's own thread.
        /// </summary>
        internal static Exception RunInBackground(ThreadStart work, bool pumpMessages)
        {
            Exception error = null;
            Thread worker = new Thread(delegate()
            {
                try
                {
                    work();
                }
                catch (Exception ex)
                {
                    error = ex;
                }
            });
            worker.Start();
            while (!worker.Join(50))
            {
                if (pumpMessages) Application.DoEvents();
            }
            return error;
        }

        /// <summary>
        /// Sends a request to the gateway and returns its reply, URL-decoded.
        /// </summary>
        internal static string SendToGateway(VanRequest_v1 request)
        {
            using (BrimeVia.Libraries.wsVan.wsVan ws = new BrimeVia.Libraries.wsVan.wsVan())
            {
                return HttpUtility.UrlDecode(ws.ProcessRequest(request.ToXml()));
            }
        }

        protected virtual void SetupUI()
        {
        }

        protected virtual void CreateVANRequestObject()
        {
        }

        #endregion

        #region Helpers

        public bool ClientRequestHasVaultGuid(out string vaultGuid)
        {
            Request_v1.VaultStorageType storage = (ClientRequest.VaultOperation != null) ? ClientRequest.VaultOperation.VaultStorage
                : (ClientRequest.Payments != null && ClientRequest.Payments.Length > 0) ? ClientRequest.Payments[0].VaultStorage : null;

            vaultGuid = (storage == null) ? "" : (storage.GUID ?? "").Trim();
            return vaultGuid.Length > 0;
        }

        /// <summary>
        /// Keeps the digits only: "4111-1111 1111 1111" gives "4111111111111111".
        /// </summary>
        public string StripInvalidCharsFromCardNumber(string cardNumber)
        {
            System.Text.StringBuilder digits = new System.Text.StringBuilder();
            foreach (char c in cardNumber ?? "")
            {
                if (Char.IsDigit(c)) digits.Append(c);
            }
            return digits.ToString();
        }

        /// <summary>
        /// The Luhn check: from the right, every second digit is doubled (less 9 when over 9) and
        /// the sum must end in 0. An empty or non-digit number fails.
        /// </summary>
        public bool Mod10(string cardNumber)
        {
            if (String.IsNullOrEmpty(cardNumber)) return false;

            int sum = 0;
            for (int i = 0; i < cardNumber.Length; i++)
            {
                char c = cardNumber[cardNumber.Length - 1 - i];
                if (!Char.IsDigit(c)) return false;
                int d = c - '0';
                if (i % 2 == 1)
                {
                    d *= 2;
                    if (d > 9) d -= 9;
                }
                sum += d;
            }
            return sum % 10 == 0;
        }

        /// <summary>
        /// Maps a gateway reply to a result by its first response's indicator: A approved,
        /// E declined, N nothing to settle, anything else not performed.
        /// </summary>
        public static XMLResponseResult GetXMLResponseResult(VanResponse_v1 reply)
        {
            Response_v1 r = reply.Response;
            Response_v1.ResponseType first = null;

            if (r.PaymentResponses != null && r.PaymentResponses.Length > 0) first = r.PaymentResponses[0].Response;
            else if (r.BatchResponse != null) first = r.BatchResponse.Response;
            else if (r.TransactionStatusQueryResponses != null && r.TransactionStatusQueryResponses.Length > 0) first = r.TransactionStatusQueryResponses[0].Response;
            else if (r.RecurringStatusQueryResponses != null && r.RecurringStatusQueryResponses.Length > 0 && r.RecurringStatusQueryResponses[0].Responses != null) first = r.RecurringStatusQueryResponses[0].Responses[0];
            else if (r.VaultResponse != null) first = r.VaultResponse.Response;
            else if (r.VaultAccountResponse != null) first = r.VaultAccountResponse.Response;
            else if (r.AccountQueryResponse != null) first = r.AccountQueryResponse.Response;

            switch ((first == null) ? null : first.ResponseIndicator)
            {
                case "A":
                    return XMLResponseResult.Approved;
                case "E":
                    return XMLResponseResult.Declined;
                case "N":
                    return XMLResponseResult.BatchNotFound;
                default:
                    return XMLResponseResult.XMLRequestNotPerformed;
            }
        }

        #endregion

        #region Submit

        /// <summary>
        /// Builds the request on a worker thread (the screens read their controls through Invoke),
        /// sends it to the gateway and keeps the reply; a screen then closes.
        /// </summary>
        public void SubmitTransactionRequest()
        {
            string reply = null;

            SetBusy(true);
            Exception error = RunInBackground(delegate()
            {
                CreateVANRequestObject();
                if (AllowLiveTransactionProcessing && VANRequest != null)
                {
                    reply = SendToGateway(VANRequest);
                }
            }, UIRequired);
            SetBusy(false);

            if (error != null)
            {
                BrimeVia.Libraries.Logging.Trace.Write("Request failed: " + error.ToString());
                OnXMLProcessed(XMLResponseResult.XMLRequestNonResponsive, "NO RESPONSE FROM GATEWAY");
            }
            else if (!AllowLiveTransactionProcessing)
            {
                if (TransactionProcessed != null && VANRequest != null) TransactionProcessed(XMLResponseResult.XMLRequestNotPerformed, VANRequest.ToXml());
            }
            else
            {
                VanResponse_v1 response = VanResponse_v1.FromXml(reply);
                OnXMLProcessed(GetXMLResponseResult(response), reply);

                if (AllowTransactionVoids && UIRequired && LastXMLResponseResult == XMLResponseResult.Approved)
                {
                    using (VoidTransactionPrompt voidPrompt = new VoidTransactionPrompt(response, VANRequest, ClientRequest))
                    {
                        if (voidPrompt.TransactionsMayNeedVoiding())
                        {
                            voidPrompt.VoidProcessed += new d_XMLResponseEventHandler(OnXMLProcessed);
                            voidPrompt.ShowDialog(this);
                        }
                    }
                }
            }

            if (UIRequired)
            {
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private void SetBusy(bool busy)
        {
            if (!UIRequired) return;
            pbProgress.Visible = busy;
            btnBack.Enabled = btnNext.Enabled = btnSubmit.Enabled = btnCancel.Enabled = !busy;
            pbProgress.Refresh();
        }

        #endregion

        #region Steps

        protected override void OnLoad(EventArgs e)
        {
            UIRequired = !DesignMode;
            base.OnLoad(e);

            if (!DesignMode)
            {
                LoadInitialData();
                if (!IsDisposed) SetupUI();
                ShowStep();
            }
        }

        /// <summary>
        /// Shows Back and Next as the step allows, and marks the current step's description.
        /// </summary>
        private void ShowStep()
        {
            int step = tcSteps.SelectedIndex;
            btnBack.Visible = step > 0;
            btnNext.Visible = step < Math.Min(MaxTabsUsed, tcSteps.TabCount) - 1;

            for (int i = 0; i < WizardStepDescriptions.Count; i++)
            {
                WizardStepDescriptions[i].ForeColor = (i == step) ? Color.Black : Color.Gray;
            }
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            WizardCancelEventArgs args = new WizardCancelEventArgs();
            args.SelectedIndexBeforeStepChange = tcSteps.SelectedIndex;
            args.SelectedIndexAfterStepChange = tcSteps.SelectedIndex + 1;
            if (BeforeStepChanged != null) BeforeStepChanged(this, args);

            if (!args.Cancel && args.SelectedIndexAfterStepChange < tcSteps.TabCount)
            {
                tcSteps.SelectedIndex = args.SelectedIndexAfterStepChange;
                ShowStep();
            }
        }

        private void btnBack_Click(object sender, EventArgs e)
        {
            if (tcSteps.SelectedIndex > 0)
            {
                tcSteps.SelectedIndex--;
                ShowStep();
            }
        }

        private void btnSubmit_Click(object sender, EventArgs e)
        {
            WizardCancelEventArgs args = new WizardCancelEventArgs();
            args.SelectedIndexBeforeStepChange = tcSteps.SelectedIndex;
            args.SelectedIndexAfterStepChange = tcSteps.SelectedIndex;
            if (BeforeSubmit != null) BeforeSubmit(this, args);

            if (!args.Cancel)
            {
                SubmitTransactionRequest();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        #endregion

        private void InitializeComponent()
        {
            tcSteps = new BrimeVia.BaseControls.TabControl();
            tabPage1 = new TabPage();
            tabPage2 = new TabPage();
            tabPage3 = new TabPage();
            btnBack = new BrimeVia.BaseControls.Button();
            btnNext = new BrimeVia.BaseControls.Button();
            btnSubmit = new BrimeVia.BaseControls.Button();
            btnCancel = new BrimeVia.BaseControls.Button();
            panelBrowser = new Panel();
            wbBrowser = new WebBrowser();

            tcSteps.Name = "tcSteps";
            tcSteps.HideTabs = true;
            tcSteps.Location = new Point(12, 100);
            tcSteps.Size = new Size(662, 340);
            tabPage1.Name = "tabPage1";
            tabPage2.Name = "tabPage2";
            tabPage3.Name = "tabPage3";
            tabPage1.BackColor = tabPage2.BackColor = tabPage3.BackColor = Color.White;
            tcSteps.TabPages.Add(tabPage1);
            tcSteps.TabPages.Add(tabPage2);

            btnBack.Name = "btnBack";
            btnBack.Text = "Back";
            btnBack.Location = new Point(12, 455);
            btnBack.Click += new EventHandler(btnBack_Click);
            btnNext.Name = "btnNext";
            btnNext.Text = "Next";
            btnNext.IsPrimaryButton = true;
            btnNext.Location = new Point(425, 455);
            btnNext.Click += new EventHandler(btnNext_Click);
            btnSubmit.Name = "btnSubmit";
            btnSubmit.Text = "Submit";
            btnSubmit.IsPrimaryButton = true;
            btnSubmit.Location = new Point(510, 455);
            btnSubmit.Click += new EventHandler(btnSubmit_Click);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "Cancel";
            btnCancel.Location = new Point(595, 455);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // The button images are blank placeholders, so a colour behind them keeps the text readable.
            btnNext.BackColor = btnSubmit.BackColor = Color.SteelBlue;
            btnBack.BackColor = btnCancel.BackColor = Color.Gainsboro;

            panelBrowser.Name = "panelBrowser";
            panelBrowser.Location = new Point(230, 8);
            panelBrowser.Size = new Size(444, 60);
            wbBrowser.Dock = DockStyle.Fill;
            wbBrowser.ScrollBarsEnabled = false;
            panelBrowser.Controls.Add(wbBrowser);

            ClientSize = new Size(686, 518);
            Controls.Add(tcSteps);
            Controls.Add(btnBack);
            Controls.Add(btnNext);
            Controls.Add(btnSubmit);
            Controls.Add(btnCancel);
            Controls.Add(panelBrowser);
        }
    }
}
