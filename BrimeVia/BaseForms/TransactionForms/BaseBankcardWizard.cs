/*
 * Runs a card-payment wizard with a payment step (amounts, card number, expiry, CVV) and a bill-to
 * step (cardholder name and address). UserGUI decides which amount and customer fields are shown
 * and editable, using flags in the request. The wizard's BeforeStepChanged and BeforeSubmit events
 * go through ValidPaymentInformation and ValidBillTo, and either can cancel the move. A card can
 * be typed, taken from pipe-separated vault data, or swiped on CurrentCaptureDevice. A successful
 * swipe sets CardSuccessfullySwiped, locks the fields and submits at once, and that flag then
 * makes the checks skip the card number and bill-to fields.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using BrimeVia.Classes;
using NorvaRen.Client;
using System.Globalization;
using DeviceCL;
using System.IO;
using System.Net;


namespace BrimeVia.BaseForms.TransactionForms
{
    /// <summary>
    /// Derives from BaseTransactionWizard, which supplies ClientRequest, the tab control tcSteps
    /// and its pages, the Next and Submit buttons, the browser and the step events this class
    /// subscribes to.
    /// </summary>
    public class BaseBankcardWizard : BaseTransactionWizard
    {
        /// <summary>
        /// Heading placed above the list of failing fields in both payment-information message
        /// boxes.
        /// </summary>
        const string c_fieldValidationMessage = "The following Payment Information fields have problems:";

        /// <summary>
        /// Transaction amount, calculated from the subtotal, tax and shipping fields.
        /// </summary>
        double _totalAmount = 0;
		/// <summary>
		/// When true, the Shown handler never starts a swipe automatically and only moves focus.
		/// </summary>
		public bool IgnoreAutoSwipe = false;

        /// <summary>
        /// Designer component container; Dispose releases it when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Controls created in InitializeComponent; the protected ones can be read and changed by
        /// derived wizards.
        /// </summary>
        protected System.Windows.Forms.WebBrowser webBrowser;
        private System.Windows.Forms.GroupBox gbCreditCard;
        private BrimeVia.BaseControls.Label lblShipping;
        private BrimeVia.BaseControls.Label lblTax;
        protected BrimeVia.BaseControls.Label lblCardNumber;
        protected BrimeVia.BaseControls.Label lblExpirationDate;
        protected BrimeVia.BaseControls.Label lblCVV;
        protected BrimeVia.BaseControls.Label lblCustomerNumber;
        protected System.Windows.Forms.Panel panel1;
        protected BrimeVia.BaseControls.Textbox txtCardNumber;
        protected BrimeVia.BaseControls.ComboBoxWExpirationMonth ddlExpirationMonth;
        protected BrimeVia.BaseControls.Textbox txtCVV;
        protected BrimeVia.BaseControls.ComboBoxWExpirationYear ddlExpirationYear;
        protected BrimeVia.BaseControls.Textbox txtCustomerNumber;
        protected BrimeVia.BaseControls.Textbox txtShipping;
        protected BrimeVia.BaseControls.Textbox txtTax;
        protected BrimeVia.BaseControls.Textbox txtSubtotal;
        protected BrimeVia.BaseControls.Label lblBillingCountry;
        protected BrimeVia.BaseControls.Label lblBillingEmail;
        protected BrimeVia.BaseControls.Label lblBillingFax;
        protected BrimeVia.BaseControls.Label lblBillingPhone;
        protected BrimeVia.BaseControls.Label lblBillingState;
        protected BrimeVia.BaseControls.Label lblBillingZip;
        protected BrimeVia.BaseControls.Label lblBillingCity;
        protected BrimeVia.BaseControls.Label lblBillingAddress;
        protected BrimeVia.BaseControls.Label lblBillingName;
        protected System.Windows.Forms.MaskedTextBox txtBillingPhone;
        protected System.Windows.Forms.MaskedTextBox txtBillingFax;
        protected BrimeVia.BaseControls.ComboBoxWCountries ddlBillingCountry;
        protected BrimeVia.BaseControls.Textbox txtBillingEmail;
        protected BrimeVia.BaseControls.ComboBoxWStates ddlBillingStates;
        protected BrimeVia.BaseControls.Textbox txtBillingZip;
        protected BrimeVia.BaseControls.Textbox txtBillingCity;
        protected BrimeVia.BaseControls.Textbox txtBillingAddress;
        protected BrimeVia.BaseControls.Textbox txtBillingFirstName;
        protected BrimeVia.BaseControls.Label lblOrderID;
        protected BrimeVia.BaseControls.Textbox txtOrderID;
        protected BrimeVia.BaseControls.Label lblSubTotal;
        private BrimeVia.BaseControls.Label lblPaymentInfo;
        private BrimeVia.BaseControls.Label lblBillTo;
        protected BrimeVia.BaseControls.Textbox txtTotal;
        private BrimeVia.BaseControls.Label lblTotal;
        protected BrimeVia.BaseControls.LinkButton lnkEditPayInfo;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        /// <summary>
        /// Enabled only when a capture device is set, both at load and whenever
        /// TogglePaymentInformation enables the card number; the Shown handler may click it
        /// automatically.
        /// </summary>
        public System.Windows.Forms.Button btnSwipeCard;

        /// <summary>
        /// Card capture device to use for swipes.  If null, swipes are disabled.
        /// </summary>
        private DeviceCL.IDevice f_CurrentCaptureDevice;
        /// <summary>
        /// Must be set before the Load event for the swipe button to start enabled; each swipe
        /// reads it again, so it must stay non-null while the button is enabled.
        /// </summary>
        public DeviceCL.IDevice CurrentCaptureDevice
        {
            get { return f_CurrentCaptureDevice; }
            set { f_CurrentCaptureDevice = value; }
        }

        /// <summary>
        /// Indicates if the provided transaction request contains multiple payments.
        /// </summary>
        public bool ClientRequestHasMultiplePayments
        {
            // Reads the request, not anything the setter stored: more than one entry in Payments
            // makes it true, and a null or single-entry array makes it false.
            get
            {
                if (ClientRequest.Payments != null)
                    return ClientRequest.Payments.Length > 1;
                else
                    return false;
            }
            // Setting false does nothing; setting true switches the form to the multiple-payment
            // layout once.
            set
            {
                if (value)
                {
                    // Each placeholder assignment fires the amount TextChanged handlers, so
                    // CalculateTotal runs; "XX.XX" does not parse, giving 0 and a total of 0.00,
                    // which is why ValidPaymentInformation skips its total check in this mode.
                    txtSubtotal.Text = "XX.XX";
                    txtTax.Text = "XX.XX";
                    txtShipping.Text = "XX.XX";
                    txtOrderID.Text = "XXXX";
                    txtCustomerNumber.Text = "XXXX";

                    AllowTransactionVoids = false;
                    ShowStatusBarMultiplePaymentsIcon = true;
                    // Rebuilds the steps as tabPage3 then tabPage2 and drops tabPage1, so the card
                    // group box has to be moved off tabPage1 onto tabPage3 and placed there.
                    tcSteps.TabPages.Clear();
                    tcSteps.TabPages.Add(tabPage3);
                    tcSteps.TabPages.Add(tabPage2);
                    tabPage1.Controls.Remove(gbCreditCard);
                    tabPage3.Controls.Add(gbCreditCard);
                    gbCreditCard.Location = new System.Drawing.Point(86, 32);
                }
            }
        }

        /// <summary>
        /// True if the Payment Information from Vault Guid has been modified.
        /// </summary>
        private bool f_PaymentInformationFromVaultGuidModified;
        /// <summary>
        /// Set true when the user edits vault-supplied card details through the Edit link, and back
        /// to false when they cancel the edit.
        /// </summary>
        public bool PaymentInformationFromVaultGuidModified
        {
            get { return f_PaymentInformationFromVaultGuidModified; }
            set { f_PaymentInformationFromVaultGuidModified = value; }
        }

        /// <summary>
        /// Checked by the Shown handler; when true and the swipe button is enabled, a swipe starts
        /// as soon as the form appears.
        /// </summary>
        public bool ShowCaptureDevicePromptOnLoad { get; set; }

        /// <summary>
        /// Passed to LoadCountries when the form loads.
        /// </summary>
        public string DefaultCountryCode { get; set; }

        /// <summary>
        /// Default constructor.  This should only be called by the designer.
        /// </summary>
        public BaseBankcardWizard()
        {
            // Only builds the controls; the step-checking handlers and the information page are
            // wired solely by the request constructor.
            InitializeComponent();
        }

        /// <summary>
        /// XML request constructor.  This method is called by the library that inherits from the TransactionForms library.
        /// </summary>
        /// <param name="xmlRequest">The Request_v1 object containing the request that should be processed.</param>
        public BaseBankcardWizard(Request_v1 xmlRequest)
            : base(xmlRequest)
        {


            // Controls must exist before the handlers below and the status bar settings touch
            // them.
            InitializeComponent();
            // These two subscriptions connect wizard navigation to ValidPaymentInformation and
            // ValidBillTo; without them steps change and submit with no checks.
            BeforeStepChanged += new EventHandler<WizardCancelEventArgs>(BaseBankcardWizard_BeforeStepChanged);
            BeforeSubmit += new EventHandler<WizardCancelEventArgs>(BaseBankcardWizard_BeforeSubmit);



            ShowStatusBarTimer = true;
            ShowStatusBarMultiplePaymentsIcon = false;
            ShowStatusBarSecurityIcon = true;

            // Hidden until a successful swipe shows it as the Edit link.
            lnkEditPayInfo.Visible = false;

			// Subscribed before the page is loaded below, so the handler runs once the downloaded
			// HTML finishes loading.
			wbBrowser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(wbBrowser_DocumentCompleted);

			// Builds the information page address from the application ID, the language ID and the
			// first payment's merchant ID, so the request must carry at least one payment.
			Uri URL = new Uri(string.Format(
				"https://www.paydesk.example/virtualpaymentterminal/frmInformation.aspx?applicationid={0}&languageid={1}&merchantid={2}",
				xmlRequest.Application.ApplicationID,
				xmlRequest.Application.LanguageID,
				xmlRequest.Payments[0].Merchant.MerchantID
				));

			try
			{
				// The request is synchronous on the constructing thread, so construction waits up
				// to 5000 ms for the page before continuing.
				WebRequest webReq = WebRequest.Create(URL);
				webReq.Timeout = 5000;
				
				HttpWebResponse webResp = (HttpWebResponse)webReq.GetResponse();
				
				// Error statuses normally surface as WebException from GetResponse; this branch
				// covers any other non-OK status by showing a blank page.
				if(!webResp.StatusCode.Equals(HttpStatusCode.OK))
				{
					wbBrowser.Url = new System.Uri("about:Blank");
				}
				else
				{
					StreamReader sr = new StreamReader(webResp.GetResponseStream());

					// Assigning DocumentText loads the downloaded HTML string straight into the
					// browser without a second request.
					wbBrowser.DocumentText = sr.ReadToEnd();

					sr.Close();
				}

				webResp.Close();
			}
			catch (WebException)
			{
				// Timeouts and connection failures land here and also leave a blank page; other
				// exception types are not caught.
				wbBrowser.Url = new System.Uri("about:Blank");
			}
        }
		
		private void wbBrowser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
		{
			// Brings this form back to the front once the page has finished loading.
			this.Activate();
		}

        /// <summary>
        /// Load event for this control.
        /// </summary>
        private void BaseBankcardWizard_Load(object sender, EventArgs e)
        {
            // Skipped at design time because it reads the request and the capture device.
            if (!this.DesignMode)
            {
                // Registers the two step captions in order, payment info then bill-to, matching
                // MaxTabsUsed of 2.
                WizardStepDescriptions.Add(lblPaymentInfo);
                WizardStepDescriptions.Add(lblBillTo);

                MaxTabsUsed = 2;

                // Only a non-null CurrentCaptureDevice leaves the button enabled;
                // TogglePaymentInformation applies the same rule later.
                btnSwipeCard.Enabled = false;

                if (CurrentCaptureDevice != null)
                {
                    btnSwipeCard.Enabled = true;
                }
                else
                {
                    btnSwipeCard.Enabled = false;
                }

                UserGUI();

                // Selecting a country here can fire SelectedIndexChanged, which loads the matching
                // states list.
                ddlBillingCountry.LoadCountries(DefaultCountryCode);
            }

            // Runs even at design time; it reapplies localized properties to these labels, the
            // Edit link and the swipe button from the resources of BaseTransactionWizard rather
            // than this class, after InitializeComponent applied this class's own.
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseTransactionWizard));
            resources.ApplyResources(lblTotal, "lblTotal");
            resources.ApplyResources(lblSubTotal, "lblSubTotal");
            resources.ApplyResources(lblShipping, "lblShipping");
            resources.ApplyResources(lblTax, "lblTax");
            resources.ApplyResources(lnkEditPayInfo, "lnkEditPayInfo");
            resources.ApplyResources(btnSwipeCard, "btnSwipeCard");
            resources.ApplyResources(lblCardNumber, "lblCardNumber");
            resources.ApplyResources(lblExpirationDate, "lblExpirationDate");
            resources.ApplyResources(lblCVV, "lblCVV");
            resources.ApplyResources(lblCustomerNumber, "lblCustomerNumber");
            resources.ApplyResources(lblOrderID, "lblOrderID");
            resources.ApplyResources(lblPaymentInfo, "lblPaymentInfo");
            resources.ApplyResources(lblBillTo, "lblBillTo");
            resources.ApplyResources(lblBillingCountry, "lblBillingCountry");
            resources.ApplyResources(lblBillingEmail, "lblBillingEmail");
            resources.ApplyResources(lblBillingFax, "lblBillingFax");
            resources.ApplyResources(lblBillingPhone, "lblBillingPhone");
            resources.ApplyResources(lblBillingState, "lblBillingState");
            resources.ApplyResources(lblBillingZip, "lblBillingZip");
            resources.ApplyResources(lblBillingCity, "lblBillingCity");
            resources.ApplyResources(lblBillingAddress, "lblBillingAddress");
            resources.ApplyResources(lblBillingName, "lblBillingName");
        }

        private void UserGUI()
        {
            // Each field copies Visible and Enabled from ClientRequest.UI.SinglePayment, and its
            // label follows Visible only; card number, expiry, CVV and customer number are not
            // touched. toggleCustomerInformation calls this again, so these flags win over a
            // blanket enable.
            txtSubtotal.Visible = ClientRequest.UI.SinglePayment.TransactionBase.Amount.Visible;
            lblSubTotal.Visible = ClientRequest.UI.SinglePayment.TransactionBase.Amount.Visible;
            txtSubtotal.Enabled = ClientRequest.UI.SinglePayment.TransactionBase.Amount.Enabled;

            
            txtOrderID.Visible = ClientRequest.UI.SinglePayment.TransactionBase.Reference1.Visible;
            lblOrderID.Visible = ClientRequest.UI.SinglePayment.TransactionBase.Reference1.Visible;
            txtOrderID.Enabled = ClientRequest.UI.SinglePayment.TransactionBase.Reference1.Enabled;
            
            

            txtShipping.Visible = ClientRequest.UI.SinglePayment.TransactionBase.ShippingAmount.Visible;
            lblShipping.Visible = ClientRequest.UI.SinglePayment.TransactionBase.ShippingAmount.Visible;
            txtShipping.Enabled = ClientRequest.UI.SinglePayment.TransactionBase.ShippingAmount.Enabled;

            
            txtTax.Visible = ClientRequest.UI.SinglePayment.TransactionBase.TaxAmount.Visible;
            lblTax.Visible = ClientRequest.UI.SinglePayment.TransactionBase.TaxAmount.Visible;
            txtTax.Enabled = ClientRequest.UI.SinglePayment.TransactionBase.TaxAmount.Enabled;


            txtBillingAddress.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.AddressLine1.Enabled;
            txtBillingCity.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.City.Enabled;
            ddlBillingCountry.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.Country.Enabled;
            txtBillingEmail.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.EmailAddress.Enabled;
            txtBillingFax.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.Fax.Enabled;
            ddlBillingStates.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.State.Enabled;
            txtBillingPhone.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.Telephone.Enabled;
            txtBillingZip.Enabled = ClientRequest.UI.SinglePayment.Customer.Address.ZipCode.Enabled;
            txtBillingFirstName.Enabled = ClientRequest.UI.SinglePayment.Customer.Name.FirstName.Enabled;

            txtBillingAddress.Visible = ClientRequest.UI.SinglePayment.Customer.Address.AddressLine1.Visible;
            lblBillingAddress.Visible = ClientRequest.UI.SinglePayment.Customer.Address.AddressLine1.Visible;
            
            txtBillingCity.Visible = ClientRequest.UI.SinglePayment.Customer.Address.City.Visible;
            lblBillingCity.Visible = ClientRequest.UI.SinglePayment.Customer.Address.City.Visible;
            
            ddlBillingCountry.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Country.Visible;
            lblBillingCountry.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Country.Visible;
            
            txtBillingEmail.Visible = ClientRequest.UI.SinglePayment.Customer.Address.EmailAddress.Visible;
            lblBillingEmail.Visible = ClientRequest.UI.SinglePayment.Customer.Address.EmailAddress.Visible;
            
            txtBillingFax.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Fax.Visible;
            lblBillingFax.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Fax.Visible;
            
            ddlBillingStates.Visible = ClientRequest.UI.SinglePayment.Customer.Address.State.Visible;
            lblBillingState.Visible = ClientRequest.UI.SinglePayment.Customer.Address.State.Visible;
            
            txtBillingPhone.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Telephone.Visible;
            lblBillingPhone.Visible = ClientRequest.UI.SinglePayment.Customer.Address.Telephone.Visible;
            
            txtBillingZip.Visible = ClientRequest.UI.SinglePayment.Customer.Address.ZipCode.Visible;
            lblBillingZip.Visible = ClientRequest.UI.SinglePayment.Customer.Address.ZipCode.Visible;
            
            // The single name box and its label follow the request's FirstName flags.
            txtBillingFirstName.Visible = ClientRequest.UI.SinglePayment.Customer.Name.FirstName.Visible;
            lblBillingName.Visible = ClientRequest.UI.SinglePayment.Customer.Name.FirstName.Visible;

        }

        /// <summary>
        /// Determines if the values entered into the Payment Information step are valid.
        /// </summary>
        /// <returns>true if there are no validation errors, false otherwise.</returns>
        private bool ValidPaymentInformation()
        {
            // If the form has been initialized and we don't have to gather the payment information, then the form is valid.
            if (RequiresTransactionDataDownload && !txtCardNumber.Enabled)
            {
                return true;
            }

            // Each failing check appends one line, and all field checks run before any message, so
            // the user sees every problem at once; only the expiry-date check waits until the rest
            // pass.
            string errorMessage = "";

            // Validate the credit card number.
            string p_cardNumber = StripInvalidCharsFromCardNumber(txtCardNumber.Text);
			// Holds the pipe-separated vault fields when vault data is present.
			string[] p_cardNumberPieces;
 
            // A swiped card skips all card-number checks, since the box then holds
            // MaskedCardNumber from the device rather than a typed number.
            if (!CardSuccessfullySwiped)
            {
                // Length is checked on the form value even when vault data will replace it below;
                // fewer than 13 characters fails without running Mod10.
                if (p_cardNumber.Length < 13)
                {
                    errorMessage += "Card number" + Environment.NewLine;
                }
                else 
                {
                    // Usually, we'll be taking the card number from the form, only looking at the Vault Guid if it exists.
                    if (PaymentInformationFromVaultGuid.Trim().Length > 0)
                    {
						// Field 0 is the card number; an empty field 0 leaves the typed number in
						// place.
						p_cardNumberPieces = PaymentInformationFromVaultGuid.Split('|');

                        // Pull the card number from the Payment Information from Vault Guid information.  This data is given
                        // precedence over the information in the mask textbox.
						if (p_cardNumberPieces[0].Trim().Length > 0)
                        {
							p_cardNumber = p_cardNumberPieces[0].Trim();
                        }
                    }

                    // Mod10 runs on whichever number won, vault or typed.
                    if (!Mod10(p_cardNumber))
                    {
                        errorMessage += "Card number is not valid" + Environment.NewLine;
                    }
                }
            }

            // Validate the expiration date information.
            if (ddlExpirationMonth.SelectedIndex == -1)
            {
                errorMessage += "Expiration Month" + Environment.NewLine;
            }
            else
            {
				// Make sure the selected month is a number.
				int dummy;
                // A non-numeric item fails and re-enables the dropdown, so it can be corrected
                // even if a swipe or the Edit link had disabled it.
                if (!Int32.TryParse(ddlExpirationMonth.SelectedItem.ToString(), out dummy))
                {
					errorMessage += "Expiration Month is not Valid" + Environment.NewLine;
					ddlExpirationMonth.Enabled = true;
                }
            }

            if (ddlExpirationYear.SelectedIndex == -1)
            {
                errorMessage += "Expiration Year" + Environment.NewLine;
            }
            else
            {
				// Make sure the selected year is a number.
				int dummy;
                if (!Int32.TryParse(ddlExpirationYear.SelectedItem.ToString(), out dummy))
                {
					errorMessage += "Expiration Year is not Valid" + Environment.NewLine;
					ddlExpirationYear.Enabled = true;
                }
            }

            // `|` binds tighter than `&&`, so this reads non-empty and (shorter than 3 or longer
            // than 4): an empty CVV passes, "12" and "12345" fail, "123" and "1234" pass.
            if ((txtCVV.Text.Trim().Length > 0) && (txtCVV.Text.Trim().Length < 3) | txtCVV.Text.Trim().Length > 4)
            {
                errorMessage += "CVV" + Environment.NewLine;
            }

            // Reference 1 is screened only when the request both shows it and lets it be edited.
            if (ClientRequest.UI.SinglePayment.TransactionBase.Reference1.Enabled && ClientRequest.UI.SinglePayment.TransactionBase.Reference1.Visible)
            {
                if (HasKnownAttackPattern(txtOrderID.Text))
                    errorMessage += "Reference 1" + Environment.NewLine;
            }

            // validate transaction amount
            if (_totalAmount <= 0 && !ClientRequestHasMultiplePayments)
            {
                errorMessage += "Total Must be Greater than 0" + Environment.NewLine;
            }

            // If there are any errors, show the user a message box and return false.
            if (errorMessage.Length > 0)
            {
                MessageBox.Show(c_fieldValidationMessage + Environment.NewLine + Environment.NewLine + errorMessage, "Paydesk Terminal - Required Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            // Declare variables for expiration date comparison.
            int p_FourDigitYear = 2000 + Convert.ToInt32(ddlExpirationYear.SelectedItem);
            int p_TwoDigitMonth = Convert.ToInt32(ddlExpirationMonth.SelectedItem);
            DateTime p_TotalCardDate = new DateTime(p_FourDigitYear, p_TwoDigitMonth, DateTime.DaysInMonth(p_FourDigitYear, p_TwoDigitMonth));

            // Make sure that the card hasn't expired.  If it has, show the user a message box and return false.
            if (p_TotalCardDate.Date < DateTime.Now.Date)
            {
                // Reported in its own message, only after all the field checks have passed.
                errorMessage += "Expiration date" + Environment.NewLine;
                MessageBox.Show(c_fieldValidationMessage + Environment.NewLine + Environment.NewLine + errorMessage, "Paydesk Terminal - Required Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // If there are no validation errors, the form is valid.
            else
            {
                return true;
            }
        }


        /// <summary>
        /// Determines if the values entered into the Bill To step are valid.
        /// </summary>
        /// <returns>true if there are no validation errors, false otherwise.</returns>
        private bool ValidBillTo()
        {
            // If the form has been initialized and we don't have to gather the Bill To information, then the form is valid.
            if (RequiresTransactionDataDownload && !txtCardNumber.Enabled)
            {
                return true;
            }

            // A text field fails when the request enables and shows it yet it is blank, or,
            // whatever its flags, when HasKnownAttackPattern flags its text, so hidden or disabled
            // fields are still screened.
            string errorMessage = "";

            // Cardholder's name
            if ((ClientRequest.UI.SinglePayment.Customer.Name.FirstName.Enabled && ClientRequest.UI.SinglePayment.Customer.Name.FirstName.Visible && txtBillingFirstName.Text.Trim().Length == 0) || HasKnownAttackPattern(txtBillingFirstName.Text))
            {
                errorMessage += "Name" + Environment.NewLine;
            }


            // Cardholder's billing address
            if ((ClientRequest.UI.SinglePayment.Customer.Address.AddressLine1.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.AddressLine1.Visible && txtBillingAddress.Text.Trim().Length == 0) || HasKnownAttackPattern(txtBillingAddress.Text))
            {
                errorMessage += "Address" + Environment.NewLine;
            }



            // Cardholder's city
            if ((ClientRequest.UI.SinglePayment.Customer.Address.City.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.City.Visible && txtBillingCity.Text.Trim().Length == 0) || HasKnownAttackPattern(txtBillingCity.Text))
            {
                errorMessage += "City" + Environment.NewLine;
            }

            // Cardholder's state
            if (ClientRequest.UI.SinglePayment.Customer.Address.State.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.State.Visible)
            {
                // Dropdowns only need a selection; their text is not screened.
                if (ddlBillingStates.SelectedIndex == -1)
                {
                    errorMessage += "State" + Environment.NewLine;
                }
            }

            // Cardholder's zipcode (billing address)
            if ((ClientRequest.UI.SinglePayment.Customer.Address.ZipCode.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.ZipCode.Visible && txtBillingZip.Text.Trim().Length == 0) || HasKnownAttackPattern(txtBillingZip.Text))
            {
                errorMessage += "Zip Code" + Environment.NewLine;
            }

            // Cardholder's country
            if (ClientRequest.UI.SinglePayment.Customer.Address.Country.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.Country.Visible)
            {
                if (ddlBillingCountry.SelectedIndex == -1)
                {
                    errorMessage += "Country" + Environment.NewLine;
                }
            }

            // Cardholder's telephone
            if ((ClientRequest.UI.SinglePayment.Customer.Address.Telephone.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.Telephone.Visible && txtBillingPhone.Text.Trim().Length == 0) || HasKnownAttackPattern(txtBillingPhone.Text))
            {
                errorMessage += "Telephone" + Environment.NewLine;
            }

            // Cardholder's email
            if (ClientRequest.UI.SinglePayment.Customer.Address.EmailAddress.Enabled && ClientRequest.UI.SinglePayment.Customer.Address.EmailAddress.Visible)
            {
                // Email is never required, only screened, and only when it is shown and enabled.
                if (HasKnownAttackPattern(txtBillingEmail.Text))
                {
                    errorMessage += "Email" + Environment.NewLine;
                }
            }

            // If there were any errors, show the user a message box and return false
            if (errorMessage.Length > 0)
            {
                MessageBox.Show("The following Bill To fields have problems:" + Environment.NewLine + Environment.NewLine + errorMessage, "Paydesk Terminal - Required Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // Otherwise, return true
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Flags any string containing two consecutive hyphens: "A--B" is flagged, "A-B" is not.
        /// </summary>
        public bool HasKnownAttackPattern(String s)
        {
            if (s.Contains("--")) return true;

            return false;
        }

        /// <summary>
        /// Subtracts tax and shipping from total amount and updates the subtotal textbox with the
        /// result.
        /// </summary>
        protected void CalculateSubTotal()
        {
            // Works backward from the total, and any box that fails to parse counts as 0: a total
            // of 110.00 with 5.00 shipping and 5.00 tax gives "100.00".
            double total = 0;
            double shippingValue = 0;
            double taxValue = 0;

            // The machine locale, in which the amounts are written to the boxes, gives the decimal
            // point; NumberStyles.Any also accepts currency symbols and thousands separators.
            double.TryParse(txtTotal.Text, System.Globalization.NumberStyles.Any, NumberFormatInfo.CurrentInfo, out total);
            double.TryParse(txtShipping.Text, NumberStyles.Any, NumberFormatInfo.CurrentInfo, out shippingValue);
            double.TryParse(txtTax.Text, NumberStyles.Any, NumberFormatInfo.CurrentInfo, out taxValue);

            // Writing txtSubtotal fires its TextChanged handler, so CalculateTotal runs straight
            // after and refreshes _totalAmount and txtTotal from the new subtotal.
            txtSubtotal.Text = string.Format("{0:f2}", (total - shippingValue - taxValue));
        }

        /// <summary>
        /// Adds the three amount textbox fields (subtotal, tax, shipping) and updates the
        /// total textbox with the result.
        /// </summary>
        protected void CalculateTotal()
        {
            // Unparseable boxes count as 0, so a subtotal of 10.00, shipping of 1.50 and tax of
            // "abc" give 11.50.
            double subTotalValue = 0;
            double shippingValue = 0;
            double taxValue = 0;

            double.TryParse(txtSubtotal.Text, NumberStyles.Any, NumberFormatInfo.CurrentInfo, out subTotalValue);
            double.TryParse(txtShipping.Text, NumberStyles.Any, NumberFormatInfo.CurrentInfo, out shippingValue);
            double.TryParse(txtTax.Text, System.Globalization.NumberStyles.Any, NumberFormatInfo.CurrentInfo, out taxValue);

            // txtTotal is read-only to the user and has no TextChanged handler here, so writing it
            // does not start another recalculation.
            _totalAmount = subTotalValue + shippingValue + taxValue;
            txtTotal.Text = string.Format("{0:f2}", _totalAmount);
        }

        /// <summary>
        /// Toggles the panels enabling/disabling the edit boxes. This enables new data.
        /// </summary>
        /// <param name="enableCC"></param>
        /// <param name="enableDate"></param>
        /// <param name="enableCVV"></param>
        protected void TogglePaymentInformation(bool enableCC, bool enableDate, bool enableCVV)
        {

                // Each flag drives an input and its label together; the swipe button first follows
                // enableCC and is then corrected below.
                txtCardNumber.Enabled = enableCC;
                lblCardNumber.Enabled = enableCC;
                

                lblExpirationDate.Enabled = enableDate;
                ddlExpirationMonth.Enabled = enableDate;
                ddlExpirationYear.Enabled = enableDate;
                

                lblCVV.Enabled = enableCVV;
                txtCVV.Enabled = enableCVV;

                btnSwipeCard.Enabled = enableCC;

                //Clear text is user can enter new info as well as options to enable/disable the CC- Button for 
                //the swipe card.
                if (enableCC)
                {
                    txtCardNumber.Clear();

                    // A true enableCC still leaves the button disabled when there is no device,
                    // overriding the assignment above.
                    if (CurrentCaptureDevice == null)
                    {
                        btnSwipeCard.Enabled = false;
                    }
                    else
                    {
                        btnSwipeCard.Enabled = true;
                    }
                }
        }

        #region Form Events

        private void BaseBankcardWizard_Shown(object sender, EventArgs e)
        {
            // An automatic swipe starts only when IgnoreAutoSwipe is false, the remote data load
            // did not fail, the swipe button is enabled and ShowCaptureDevicePromptOnLoad is true;
            // the return then skips the focus logic.
            if (!IgnoreAutoSwipe)
            {
                if (RemoteDataLoadFailed == false)
                {
                    if (btnSwipeCard.Enabled)
                    {
                        if (ShowCaptureDevicePromptOnLoad == true)
                        {
                            btnSwipeCard.PerformClick();

                            return;
                        }
                    }
                }
            }
                            // Otherwise focus goes to the first enabled control of card number,
                            // order ID and the Next button.
                            if (txtCardNumber.Enabled)
                            {
                                txtCardNumber.Focus();
                            }
                            else if(txtOrderID.Enabled)
                            {
                                txtOrderID.Focus();
                            }
                            else
                            {
                                btnNext.Focus();
                            }
        }

        #region Wizard functions
        

        private void BaseBankcardWizard_BeforeStepChanged(object sender, WizardCancelEventArgs e)
        {
            // Only leaving step 0 is checked; moves from any other step go through unchecked.
            switch (e.SelectedIndexBeforeStepChange)
            {
                case 0: 
                    if (!ValidPaymentInformation())
                        e.Cancel = true;
                    break;
                default:
                    break;
            }
        }

        private void BaseBankcardWizard_BeforeSubmit(object sender, WizardCancelEventArgs e)
        {
            // From step 1 with a typed card, only the bill-to fields are checked, relying on the
            // payment step having been checked on the way there. Otherwise payment is checked
            // first and, for a typed card, bill-to after it, while a swiped card skips bill-to
            // entirely.
            if (e.SelectedIndexBeforeStepChange == 1 && !CardSuccessfullySwiped)
            {
                if (!ValidBillTo())
                    e.Cancel = true;
            }
            else
            {
                if (ValidPaymentInformation())
                {
                    if (CardSuccessfullySwiped == false)
                    {
                        if (!ValidBillTo())
                            e.Cancel = true;
                    }
                }
                else
                {
                    e.Cancel = true;
                }
            }

            // A cancelled submit unlocks the customer fields and reapplies the request's flags,
            // which also undoes the lock left by a swipe.
            if (e.Cancel)
            {
                toggleCustomerInformation(true);
            }
        }

        /// <summary>
        /// Set by a successful swipe and cleared by a failed one or by the Edit link; while true,
        /// the checks skip the card number and bill-to fields, and toggleCustomerInformation(false)
        /// keeps fields locked.
        /// </summary>
        public bool CardSuccessfullySwiped { get; set; }

        /// <summary>
        /// Raw data from the device's Data() on the last successful swipe; emptied whenever the
        /// swipe flag is cleared.
        /// </summary>
        public string CardSwipeData { get; set; }

        #endregion

        private void btnSwipeCard_Click(object sender, EventArgs e)
        {
            // Kept so the link text can be put back if the swipe throws.
            string originalText = lnkEditPayInfo.Text;

            try
            {
                if (CurrentCaptureDevice.CaptureData() == 0) //0 is an immediate return from the unit
                {
                    // The flag is set before the fields are locked and before the submit below, so
                    // toggleCustomerInformation keeps its false and the checks run by PerformClick
                    // skip the card fields.
                    CardSuccessfullySwiped = true;
                    CardSwipeData = CurrentCaptureDevice.Data();
                    TogglePaymentInformation(false, false, false);
                    toggleCustomerInformation(false);
                    txtCardNumber.Text = CurrentCaptureDevice.MaskedCardNumber();
                    lnkEditPayInfo.Visible = true;
                    lnkEditPayInfo.Text = "Edit";
                    // ExpirationDate() is read as four characters, the first two as the year and
                    // the last two as the month: "2502" selects month "02" and year "25".
                    ddlExpirationMonth.SelectedItem = CurrentCaptureDevice.ExpirationDate().Substring(2, 2);

                    // A year not already in the list is appended so the selection below can find
                    // it.
                    if (!ddlExpirationYear.Items.Contains(CurrentCaptureDevice.ExpirationDate().Substring(0, 2)))
                    {
                        ddlExpirationYear.Items.Add(CurrentCaptureDevice.ExpirationDate().Substring(0, 2));
                    }

                    ddlExpirationYear.SelectedItem = CurrentCaptureDevice.ExpirationDate().Substring(0, 2);

                    // The name is taken only when the raw data has at least three characters
                    // between its first and last caret.
                    if (CurrentCaptureDevice.Data().LastIndexOf("^") > CurrentCaptureDevice.Data().IndexOf("^") + 3 )
                    {
                        string p_FullName = txtBillingFirstName.Text.Trim();
                        string p_NameFromCard = "";

                        // Traced with "A^BCDE^F": the first caret is at 1 and the last at 6, so
                        // Substring(2, 4) yields "BCDE", the text between them. A blank result
                        // keeps the name already typed.
                        p_NameFromCard= CurrentCaptureDevice.Data().Substring(CurrentCaptureDevice.Data().IndexOf("^") + 1
                       , (CurrentCaptureDevice.Data().LastIndexOf("^")-1) -  CurrentCaptureDevice.Data().IndexOf("^"));

                        //Only update the full name in the account holder name textbox if the card name is non-empty
                        if ( p_NameFromCard.Trim().Length > 0 )
                        {
                           p_FullName = p_NameFromCard.Trim();
                        }

                        txtBillingFirstName.Text = p_FullName;
                    }

                    // Submits at once; BeforeSubmit sees the swipe flag and checks only the
                    // payment fields that still apply.
                    btnSubmit.PerformClick();
                }
                else
                {
                    // A non-zero result counts as no swipe: state is cleared but the fields are
                    // left as they were.
                    CardSuccessfullySwiped = false;
                    CardSwipeData = string.Empty;
                    lnkEditPayInfo.Visible = false;
                }
            }
            catch (Exception)
            {
                // Any exception from the device undoes the swipe: flags cleared, link text
                // restored and hidden, and customer and payment fields unlocked.
                CardSuccessfullySwiped = false;
                CardSwipeData = string.Empty;
                lnkEditPayInfo.Text = originalText;
                lnkEditPayInfo.Visible = false;
                toggleCustomerInformation(true);
                TogglePaymentInformation(true, true, true);

                if (MessageBox.Show("Card Swipe Unsuccessful.  Would you like to retry?", "Invalid Swipe", MessageBoxButtons.RetryCancel) == DialogResult.Retry)
                {
                    // Retry calls this handler again from inside the catch, so each retry adds one
                    // level of nesting.
                    btnSwipeCard_Click(sender, e);
                }
                else
                {
                    // Cancel re-enables the payment fields a second time, leaving manual entry
                    // open.
                    TogglePaymentInformation(true, true, true);
                }
            }
        }

        private void txtSubtotal_TextChanged(object sender, EventArgs e)
        {
            // Any change to subtotal, tax or shipping, typed or set by code, refreshes the total
            // and _totalAmount.
            CalculateTotal();

        }

        private void txtTax_TextChanged(object sender, EventArgs e)
        {
            CalculateTotal();
        }

        private void txtShipping_TextChanged(object sender, EventArgs e)
        {
            CalculateTotal();
        }

        private void lnkEditPayInfo_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            string vaultGuid;
            // The link text doubles as its state: "Edit" unlocks the fields and becomes "Cancel",
            // "Cancel" restores vault details and becomes "Edit", and any other text does nothing.
            switch (lnkEditPayInfo.Text)
            {
                case "Edit":
                    TogglePaymentInformation(true, true, true);
                    toggleCustomerInformation(true);
                    lnkEditPayInfo.Text = "Cancel";

                    if (ClientRequestHasVaultGuid(out vaultGuid))
                    {
                        PaymentInformationFromVaultGuidModified = true;
                    }

                    // Reset the card successfully swiped flag if the card hasn't yet been sent to the server to process 
                    // and therefore isn't sensitive information.
                    if (CardSuccessfullySwiped)
                    {
                        CardSuccessfullySwiped = false;
                        CardSwipeData = string.Empty;
                        // Once hidden, the link comes back only after another successful swipe.
                        lnkEditPayInfo.Visible = false;
                    }
                    break;
                case "Cancel":
                    lnkEditPayInfo.Text = "Edit";

                    if (ClientRequestHasVaultGuid(out vaultGuid))
                    {
                        // Only the last four characters of vault field 0 are shown. Field 1 is
                        // read month first, then year, the reverse of the device's order: "0225"
                        // gives month "02" and year "25".
                        string[] vaultGuidParts = PaymentInformationFromVaultGuid.Split('|');
                        txtCardNumber.Text = "XXXX-XXXX-XXXX-" + vaultGuidParts[0].Substring(vaultGuidParts[0].Length - 4);

                        if (!ddlExpirationYear.Items.Contains(vaultGuidParts[1].Substring(2, 2)))
                        {
                            // A missing year is added at the top of the list so the selection
                            // below can succeed.
                            ddlExpirationYear.AddYearAtTop(vaultGuidParts[1].Substring(2, 2));
                        }

                        ddlExpirationMonth.SelectedItem = vaultGuidParts[1].Substring(0, 2);
                        ddlExpirationYear.SelectedItem = vaultGuidParts[1].Substring(2, 2);
                        PaymentInformationFromVaultGuidModified = false;
                        toggleCustomerInformation(false);
                    }
                    
                    // The card number is locked again while expiry and CVV stay editable, whether
                    // or not vault data was restored.
                    TogglePaymentInformation(false, true, true);
                    break;
                default:
                    break;
            }
        }

        private void txtCardNumber_KeyPress(object sender, KeyPressEventArgs e)
        {
            char[] CCKeys ={ (char)49, (char)50, (char)51, (char)52, 
					  (char)53,(char)54,(char)55,(char)56,(char)57,(char)48,(char)32,(char)45,(char)8};
            // Only characters in the array pass; any other key press is marked handled and never
            // reaches the box. Pasted text does not go through this event.
            if (Array.IndexOf(CCKeys, e.KeyChar) != -1)
            {
                return;
            }
            else
            {
                e.Handled = true;
                return;
            }

        }

        private void BaseBankcardWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Fills in a response only when none was set, so an existing response is kept.
            if (XMLResponse == null)
            {
                // If we're dealing with multiple payments, automatically close with no response.
                if (ClientRequestHasMultiplePayments == false)
                {
                    // TimeoutExpired decides between the timeout and user-cancel results.
                    if (TimeoutExpired)
                    {
                        XMLResponse = "TIMEOUT EXPIRED";
                        LastXMLResponseResult = XMLResponseResult.TimeoutExpired;
                    }
                    else
                    {
                        XMLResponse = "USER CANCELED";
                        LastXMLResponseResult = XMLResponseResult.TransactionCanceled;
                    }
                }
                else
                {
                    XMLResponse = "";
                    LastXMLResponseResult = XMLResponseResult.NoXMLResponse;
                }
            }
        }

        private void txtCVV_KeyPress(object sender, KeyPressEventArgs e)
        {
            char[] CVVKeys ={ (char)49, (char)50, (char)51, (char)52, (char)53,
											 (char)54,(char)55,(char)56,(char)57,(char)48,(char)8};
            // Same filter as the card number, but without the entries 32 and 45 that the
            // card-number array also allows.
            if (Array.IndexOf(CVVKeys, e.KeyChar) != -1)
            {
                return;
            }
            else
            {
                e.Handled = true;
                return;
            }
        }

        private void ddlBillingCountry_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A negative index means no selection, so the states list is left unchanged.
            if (ddlBillingCountry.SelectedIndex >= 0)
            {
                //first try with the abbreviation, since it is unique...
                if (!ddlBillingStates.LoadStatesForGivenCountryCode(ddlBillingCountry.SelectedValue.ToString()))
                {
                    //if there are no states in our list with the given abbreviation,
                    //try running it by the country code.
                    ddlBillingStates.LoadStatesForGivenCountryCode(((System.Data.DataRowView)(ddlBillingCountry.SelectedItem)).Row.ItemArray[1].ToString());
                }
            }
        }

        /// <summary>
        /// Overrides every customer field at once, then reapplies UserGUI so fields the request
        /// disables or hides stay that way even when Enabled is true. After a successful swipe a
        /// false is kept, so the swiped card's customer fields stay locked.
        /// </summary>
        private void toggleCustomerInformation(bool Enabled)
        {
           // The three amount boxes are toggled together with the billing fields.
           txtSubtotal.Enabled = Enabled;
           txtShipping.Enabled = Enabled;
           txtTax.Enabled = Enabled;
            txtBillingAddress.Enabled = Enabled;
            txtBillingCity.Enabled = Enabled;
           ddlBillingCountry.Enabled = Enabled;
            txtBillingEmail.Enabled = Enabled;
            txtBillingFax.Enabled = Enabled;
           ddlBillingStates.Enabled = Enabled;
            txtBillingPhone.Enabled = Enabled;
            txtBillingZip.Enabled = Enabled;
            txtBillingFirstName.Enabled = Enabled;
            if (Enabled || !CardSuccessfullySwiped)
                UserGUI();
        }

        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer components before the base wizard disposes its own.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer layout builds every control. It puts the card fields in gbCreditCard on
        /// tabPage1, the amounts in panel1 and the billing fields on tabPage2. It also wires the
        /// Load, Shown, FormClosing, KeyPress, TextChanged, LinkClicked and Click handlers this
        /// class depends on, suspending layout while children are added and resuming it at the end.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseBankcardWizard));
            this.txtBillingPhone = new System.Windows.Forms.MaskedTextBox();
            this.txtBillingFax = new System.Windows.Forms.MaskedTextBox();
            this.lblBillingCountry = new BrimeVia.BaseControls.Label();
            this.ddlBillingCountry = new BrimeVia.BaseControls.ComboBoxWCountries();
            this.txtBillingEmail = new BrimeVia.BaseControls.Textbox();
            this.lblBillingEmail = new BrimeVia.BaseControls.Label();
            this.lblBillingFax = new BrimeVia.BaseControls.Label();
            this.lblBillingPhone = new BrimeVia.BaseControls.Label();
            this.lblBillingState = new BrimeVia.BaseControls.Label();
            this.ddlBillingStates = new BrimeVia.BaseControls.ComboBoxWStates();
            this.txtBillingZip = new BrimeVia.BaseControls.Textbox();
            this.lblBillingZip = new BrimeVia.BaseControls.Label();
            this.txtBillingCity = new BrimeVia.BaseControls.Textbox();
            this.lblBillingCity = new BrimeVia.BaseControls.Label();
            this.txtBillingAddress = new BrimeVia.BaseControls.Textbox();
            this.lblBillingAddress = new BrimeVia.BaseControls.Label();
            this.txtBillingFirstName = new BrimeVia.BaseControls.Textbox();
            this.lblBillingName = new BrimeVia.BaseControls.Label();
            this.gbCreditCard = new System.Windows.Forms.GroupBox();
            this.lnkEditPayInfo = new BrimeVia.BaseControls.LinkButton();
            this.btnSwipeCard = new System.Windows.Forms.Button();
            this.lblCardNumber = new BrimeVia.BaseControls.Label();
            this.txtCardNumber = new BrimeVia.BaseControls.Textbox();
            this.ddlExpirationMonth = new BrimeVia.BaseControls.ComboBoxWExpirationMonth();
            this.txtCVV = new BrimeVia.BaseControls.Textbox();
            this.lblExpirationDate = new BrimeVia.BaseControls.Label();
            this.lblCVV = new BrimeVia.BaseControls.Label();
            this.ddlExpirationYear = new BrimeVia.BaseControls.ComboBoxWExpirationYear();
            this.txtCustomerNumber = new BrimeVia.BaseControls.Textbox();
            this.lblCustomerNumber = new BrimeVia.BaseControls.Label();
            this.txtOrderID = new BrimeVia.BaseControls.Textbox();
            this.lblOrderID = new BrimeVia.BaseControls.Label();
            this.lblSubTotal = new BrimeVia.BaseControls.Label();
            this.txtSubtotal = new BrimeVia.BaseControls.Textbox();
            this.txtTax = new BrimeVia.BaseControls.Textbox();
            this.lblTax = new BrimeVia.BaseControls.Label();
            this.txtShipping = new BrimeVia.BaseControls.Textbox();
            this.lblShipping = new BrimeVia.BaseControls.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.txtTotal = new BrimeVia.BaseControls.Textbox();
            this.lblTotal = new BrimeVia.BaseControls.Label();
            this.lblPaymentInfo = new BrimeVia.BaseControls.Label();
            this.lblBillTo = new BrimeVia.BaseControls.Label();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.tcSteps.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).BeginInit();
            this.gbCreditCard.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tcSteps
            // 
            resources.ApplyResources(this.tcSteps, "tcSteps");
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.panel1);
            this.tabPage1.Controls.Add(this.gbCreditCard);
            this.tabPage1.Controls.Add(this.txtCustomerNumber);
            this.tabPage1.Controls.Add(this.lblCustomerNumber);
            this.tabPage1.Controls.Add(this.txtOrderID);
            this.tabPage1.Controls.Add(this.lblOrderID);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.ddlBillingStates);
            this.tabPage2.Controls.Add(this.txtBillingCity);
            this.tabPage2.Controls.Add(this.txtBillingPhone);
            this.tabPage2.Controls.Add(this.txtBillingFax);
            this.tabPage2.Controls.Add(this.lblBillingCountry);
            this.tabPage2.Controls.Add(this.ddlBillingCountry);
            this.tabPage2.Controls.Add(this.txtBillingEmail);
            this.tabPage2.Controls.Add(this.lblBillingEmail);
            this.tabPage2.Controls.Add(this.lblBillingFax);
            this.tabPage2.Controls.Add(this.lblBillingPhone);
            this.tabPage2.Controls.Add(this.lblBillingState);
            this.tabPage2.Controls.Add(this.txtBillingZip);
            this.tabPage2.Controls.Add(this.lblBillingZip);
            this.tabPage2.Controls.Add(this.lblBillingCity);
            this.tabPage2.Controls.Add(this.txtBillingAddress);
            this.tabPage2.Controls.Add(this.lblBillingAddress);
            this.tabPage2.Controls.Add(this.txtBillingFirstName);
            this.tabPage2.Controls.Add(this.lblBillingName);
            // 
            // btnNext
            // 
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.FlatAppearance.BorderSize = 0;
            // 
            // btnSubmit
            // 
            resources.ApplyResources(this.btnSubmit, "btnSubmit");
            this.btnSubmit.FlatAppearance.BorderSize = 0;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.FlatAppearance.BorderSize = 0;
            // 
            // txtBillingPhone
            // 
            resources.ApplyResources(this.txtBillingPhone, "txtBillingPhone");
            this.txtBillingPhone.Name = "txtBillingPhone";
            // 
            // txtBillingFax
            // 
            resources.ApplyResources(this.txtBillingFax, "txtBillingFax");
            this.txtBillingFax.Name = "txtBillingFax";
            // 
            // lblBillingCountry
            // 
            resources.ApplyResources(this.lblBillingCountry, "lblBillingCountry");
            this.lblBillingCountry.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingCountry.Name = "lblBillingCountry";
            // 
            // ddlBillingCountry
            // 
            this.ddlBillingCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.ddlBillingCountry, "ddlBillingCountry");
            this.ddlBillingCountry.FormattingEnabled = true;
            this.ddlBillingCountry.Name = "ddlBillingCountry";
            this.ddlBillingCountry.SelectedIndexChanged += new System.EventHandler(this.ddlBillingCountry_SelectedIndexChanged);
            // 
            // txtBillingEmail
            // 
            resources.ApplyResources(this.txtBillingEmail, "txtBillingEmail");
            this.txtBillingEmail.Name = "txtBillingEmail";
            // 
            // lblBillingEmail
            // 
            resources.ApplyResources(this.lblBillingEmail, "lblBillingEmail");
            this.lblBillingEmail.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingEmail.Name = "lblBillingEmail";
            // 
            // lblBillingFax
            // 
            resources.ApplyResources(this.lblBillingFax, "lblBillingFax");
            this.lblBillingFax.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingFax.Name = "lblBillingFax";
            // 
            // lblBillingPhone
            // 
            resources.ApplyResources(this.lblBillingPhone, "lblBillingPhone");
            this.lblBillingPhone.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingPhone.Name = "lblBillingPhone";
            // 
            // lblBillingState
            // 
            resources.ApplyResources(this.lblBillingState, "lblBillingState");
            this.lblBillingState.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingState.Name = "lblBillingState";
            // 
            // ddlBillingStates
            // 
            this.ddlBillingStates.DisplayMember = "Value";
            this.ddlBillingStates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.ddlBillingStates, "ddlBillingStates");
            this.ddlBillingStates.FormattingEnabled = true;
            this.ddlBillingStates.Name = "ddlBillingStates";
            this.ddlBillingStates.ValueMember = "Key";
            // 
            // txtBillingZip
            // 
            resources.ApplyResources(this.txtBillingZip, "txtBillingZip");
            this.txtBillingZip.Name = "txtBillingZip";
            // 
            // lblBillingZip
            // 
            resources.ApplyResources(this.lblBillingZip, "lblBillingZip");
            this.lblBillingZip.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingZip.Name = "lblBillingZip";
            // 
            // txtBillingCity
            // 
            resources.ApplyResources(this.txtBillingCity, "txtBillingCity");
            this.txtBillingCity.Name = "txtBillingCity";
            // 
            // lblBillingCity
            // 
            resources.ApplyResources(this.lblBillingCity, "lblBillingCity");
            this.lblBillingCity.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingCity.Name = "lblBillingCity";
            // 
            // txtBillingAddress
            // 
            resources.ApplyResources(this.txtBillingAddress, "txtBillingAddress");
            this.txtBillingAddress.Name = "txtBillingAddress";
            // 
            // lblBillingAddress
            // 
            resources.ApplyResources(this.lblBillingAddress, "lblBillingAddress");
            this.lblBillingAddress.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingAddress.Name = "lblBillingAddress";
            // 
            // txtBillingFirstName
            // 
            resources.ApplyResources(this.txtBillingFirstName, "txtBillingFirstName");
            this.txtBillingFirstName.Name = "txtBillingFirstName";
            // 
            // lblBillingName
            // 
            resources.ApplyResources(this.lblBillingName, "lblBillingName");
            this.lblBillingName.BackColor = System.Drawing.Color.Transparent;
            this.lblBillingName.Name = "lblBillingName";
            // 
            // gbCreditCard
            // 
            this.gbCreditCard.BackColor = System.Drawing.Color.Transparent;
            this.gbCreditCard.Controls.Add(this.lnkEditPayInfo);
            this.gbCreditCard.Controls.Add(this.btnSwipeCard);
            this.gbCreditCard.Controls.Add(this.lblCardNumber);
            this.gbCreditCard.Controls.Add(this.txtCardNumber);
            this.gbCreditCard.Controls.Add(this.ddlExpirationMonth);
            this.gbCreditCard.Controls.Add(this.txtCVV);
            this.gbCreditCard.Controls.Add(this.lblExpirationDate);
            this.gbCreditCard.Controls.Add(this.lblCVV);
            this.gbCreditCard.Controls.Add(this.ddlExpirationYear);
            resources.ApplyResources(this.gbCreditCard, "gbCreditCard");
            this.gbCreditCard.Name = "gbCreditCard";
            this.gbCreditCard.TabStop = false;
            // 
            // lnkEditPayInfo
            // 
            resources.ApplyResources(this.lnkEditPayInfo, "lnkEditPayInfo");
            this.lnkEditPayInfo.BackColor = System.Drawing.Color.Transparent;
            this.lnkEditPayInfo.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(226)))), ((int)(((byte)(112)))), ((int)(((byte)(10)))));
            this.lnkEditPayInfo.LinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(226)))), ((int)(((byte)(112)))), ((int)(((byte)(10)))));
            this.lnkEditPayInfo.Name = "lnkEditPayInfo";
            this.lnkEditPayInfo.TabStop = true;
            this.lnkEditPayInfo.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkEditPayInfo_LinkClicked);
            // 
            // btnSwipeCard
            // 
            resources.ApplyResources(this.btnSwipeCard, "btnSwipeCard");
            this.btnSwipeCard.Name = "btnSwipeCard";
            this.btnSwipeCard.UseVisualStyleBackColor = true;
            this.btnSwipeCard.Click += new System.EventHandler(this.btnSwipeCard_Click);
            // 
            // lblCardNumber
            // 
            resources.ApplyResources(this.lblCardNumber, "lblCardNumber");
            this.lblCardNumber.BackColor = System.Drawing.Color.Transparent;
            this.lblCardNumber.Name = "lblCardNumber";
            // 
            // txtCardNumber
            // 
            resources.ApplyResources(this.txtCardNumber, "txtCardNumber");
            this.txtCardNumber.Name = "txtCardNumber";
            this.txtCardNumber.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtCardNumber_KeyPress);
            // 
            // ddlExpirationMonth
            // 
            this.ddlExpirationMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.ddlExpirationMonth, "ddlExpirationMonth");
            this.ddlExpirationMonth.FormattingEnabled = true;
            this.ddlExpirationMonth.Name = "ddlExpirationMonth";
            // 
            // txtCVV
            // 
            resources.ApplyResources(this.txtCVV, "txtCVV");
            this.txtCVV.Name = "txtCVV";
            this.txtCVV.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtCVV_KeyPress);
            // 
            // lblExpirationDate
            // 
            resources.ApplyResources(this.lblExpirationDate, "lblExpirationDate");
            this.lblExpirationDate.BackColor = System.Drawing.Color.Transparent;
            this.lblExpirationDate.Name = "lblExpirationDate";
            // 
            // lblCVV
            // 
            resources.ApplyResources(this.lblCVV, "lblCVV");
            this.lblCVV.BackColor = System.Drawing.Color.Transparent;
            this.lblCVV.Name = "lblCVV";
            // 
            // ddlExpirationYear
            // 
            this.ddlExpirationYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.ddlExpirationYear, "ddlExpirationYear");
            this.ddlExpirationYear.FormattingEnabled = true;
            this.ddlExpirationYear.Name = "ddlExpirationYear";
            // 
            // txtCustomerNumber
            // 
            resources.ApplyResources(this.txtCustomerNumber, "txtCustomerNumber");
            this.txtCustomerNumber.Name = "txtCustomerNumber";
            // 
            // lblCustomerNumber
            // 
            resources.ApplyResources(this.lblCustomerNumber, "lblCustomerNumber");
            this.lblCustomerNumber.BackColor = System.Drawing.Color.Transparent;
            this.lblCustomerNumber.Name = "lblCustomerNumber";
            // 
            // txtOrderID
            // 
            resources.ApplyResources(this.txtOrderID, "txtOrderID");
            this.txtOrderID.Name = "txtOrderID";
            // 
            // lblOrderID
            // 
            resources.ApplyResources(this.lblOrderID, "lblOrderID");
            this.lblOrderID.BackColor = System.Drawing.Color.Transparent;
            this.lblOrderID.Name = "lblOrderID";
            // 
            // lblSubTotal
            // 
            resources.ApplyResources(this.lblSubTotal, "lblSubTotal");
            this.lblSubTotal.BackColor = System.Drawing.Color.Transparent;
            this.lblSubTotal.Name = "lblSubTotal";
            // 
            // txtSubtotal
            // 
            resources.ApplyResources(this.txtSubtotal, "txtSubtotal");
            this.txtSubtotal.Name = "txtSubtotal";
            this.txtSubtotal.TextChanged += new System.EventHandler(this.txtSubtotal_TextChanged);
            // 
            // txtTax
            // 
            resources.ApplyResources(this.txtTax, "txtTax");
            this.txtTax.Name = "txtTax";
            this.txtTax.TextChanged += new System.EventHandler(this.txtTax_TextChanged);
            // 
            // lblTax
            // 
            resources.ApplyResources(this.lblTax, "lblTax");
            this.lblTax.BackColor = System.Drawing.Color.Transparent;
            this.lblTax.Name = "lblTax";
            // 
            // txtShipping
            // 
            resources.ApplyResources(this.txtShipping, "txtShipping");
            this.txtShipping.Name = "txtShipping";
            this.txtShipping.TextChanged += new System.EventHandler(this.txtShipping_TextChanged);
            // 
            // lblShipping
            // 
            resources.ApplyResources(this.lblShipping, "lblShipping");
            this.lblShipping.BackColor = System.Drawing.Color.Transparent;
            this.lblShipping.Name = "lblShipping";
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.Honeydew;
            this.panel1.Controls.Add(this.txtTotal);
            this.panel1.Controls.Add(this.lblTotal);
            this.panel1.Controls.Add(this.txtTax);
            this.panel1.Controls.Add(this.txtShipping);
            this.panel1.Controls.Add(this.lblSubTotal);
            this.panel1.Controls.Add(this.lblShipping);
            this.panel1.Controls.Add(this.txtSubtotal);
            this.panel1.Controls.Add(this.lblTax);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // txtTotal
            // 
            resources.ApplyResources(this.txtTotal, "txtTotal");
            this.txtTotal.Name = "txtTotal";
            this.txtTotal.ReadOnly = true;
            // 
            // lblTotal
            // 
            resources.ApplyResources(this.lblTotal, "lblTotal");
            this.lblTotal.BackColor = System.Drawing.Color.Transparent;
            this.lblTotal.Name = "lblTotal";
            // 
            // lblPaymentInfo
            // 
            resources.ApplyResources(this.lblPaymentInfo, "lblPaymentInfo");
            this.lblPaymentInfo.BackColor = System.Drawing.Color.White;
            this.lblPaymentInfo.Name = "lblPaymentInfo";
            // 
            // lblBillTo
            // 
            resources.ApplyResources(this.lblBillTo, "lblBillTo");
            this.lblBillTo.BackColor = System.Drawing.Color.White;
            this.lblBillTo.Name = "lblBillTo";
            // 
            // BaseBankcardWizard
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.lblBillTo);
            this.Controls.Add(this.lblPaymentInfo);
            this.Name = "BaseBankcardWizard";
            this.ShowStatusBarTimer = true;
            this.Load += new System.EventHandler(this.BaseBankcardWizard_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BaseBankcardWizard_FormClosing);
            this.Shown += new System.EventHandler(this.BaseBankcardWizard_Shown);
            this.Controls.SetChildIndex(this.panelBrowser, 0);
            this.Controls.SetChildIndex(this.pbProgress, 0);
            this.Controls.SetChildIndex(this.pbLogo, 0);
            this.Controls.SetChildIndex(this.btnNext, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnSubmit, 0);
            this.Controls.SetChildIndex(this.lblPaymentInfo, 0);
            this.Controls.SetChildIndex(this.lblBillTo, 0);
            this.tcSteps.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabPage2.ResumeLayout(false);
            this.tabPage2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).EndInit();
            this.gbCreditCard.ResumeLayout(false);
            this.gbCreditCard.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion


    }
}
