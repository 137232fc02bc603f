/*
 * Drives a one-step wizard that creates, retrieves or updates a stored payment card, based on the
 * vault service named in the client request. The constructor picks the service and loads an
 * information page into the browser panel. SetupUI splits the stored "number|MMYY" string into the
 * card box and expiry combos and sets the mode. The Edit/Cancel link and the combo handlers
 * maintain the modified flag. BeforeSubmit records whether the card box is enabled and runs
 * validation. CreateVANRequestObject then reads that flag and the snapshot to build the outgoing
 * request.
 */
using System;
using System.Windows.Forms;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;
using System.Net;
using System.Threading;
using System.IO;
using BrimeVia.BaseControls;

namespace BrimeVia.Forms {
    public partial class VaultOperation : BaseTransactionWizard {
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Holds the first '|' field of the stored vault string, so the real number can be sent or
        /// validated while the box shows a masked value.
        /// </summary>
        private string _originalUnMasked = "";
        /// <summary>
        /// Copied from txtCardNumber.Enabled in BeforeSubmit; validation and request building read
        /// this copy, not the live control.
        /// </summary>
        private bool _CardNumberEnabled = true;
        /// <summary>
        /// The service name from the request, compared upper-cased against RETRIEVE, UPDATE and
        /// CREATE in SetupUI.
        /// </summary>
        private string _VaultService = "";
        /// <summary>
        /// Set only in UPDATE mode; it shows the full number and stops TogglePaymentInformation
        /// from clearing the box.
        /// </summary>
        private bool _isUpdate = false;
        private const string c_fieldValidationMessage = "The following fields have problems:";

        #region Public, constructor

        public VaultOperation() {
            InitializeComponent();
        }

        /// <summary>
        /// Besides storing the request in the base class, fetches an information page for the
        /// application, language and merchant and shows its HTML in the browser panel. Any non-OK
        /// status or WebException leaves the panel blank instead of failing construction.
        /// </summary>
        public VaultOperation(NorvaRen.Client.Request_v1 xmlRequest)
            : base(xmlRequest) {
            InitializeComponent();
            this.lnkEditPayInfo.Visible = false;
            this._VaultService = xmlRequest.VaultOperation.VaultStorage.Service.ToString();

            Uri myUri = new Uri(String.Format("https://www.northwindpay.example/virtualpaymentterminal/frmInformation.aspx?applicationid={0}&languageid={1}&merchantid={2}"
                                              , xmlRequest.Application.ApplicationID
                                              , xmlRequest.Application.LanguageID
                                              , xmlRequest.VaultOperation.Merchant.MerchantID));

            WebRequest myWebRequest = WebRequest.Create(myUri);
            // Five seconds, in milliseconds; a timeout surfaces as a WebException and is caught
            // below.
            myWebRequest.Timeout = 5000;

            try {
                HttpWebResponse myHttpWebResponse = (HttpWebResponse)myWebRequest.GetResponse();

                if (!myHttpWebResponse.StatusCode.Equals(HttpStatusCode.OK))
                    this.wbBrowser.Url = new Uri("about:Blank");
                else {
                    StreamReader readStream = new StreamReader(myHttpWebResponse.GetResponseStream());
                    // The whole body is assigned as DocumentText, so the browser renders the
                    // fetched HTML rather than navigating to the address.
                    this.wbBrowser.DocumentText = readStream.ReadToEnd();
                    readStream.Close();
                }
                myHttpWebResponse.Close();
            } catch (WebException) {
                this.wbBrowser.Url = new Uri("about:Blank");
            }
        }
        #endregion

        #region Private events

        /// <summary>
        /// Registers the single step's description label and limits the wizard to one tab. It
        /// focuses the card box when editable, otherwise the Next button.
        /// </summary>
        private void VaultOperation_Load(object sender, EventArgs e) {
            if (!this.DesignMode) {
                WizardStepDescriptions.Add(this.lblPaymentInfo);
                MaxTabsUsed = 1;
            }

            if (this.txtCardNumber.Enabled) {
                this.txtCardNumber.Focus();
            }
            else {
                this.btnNext.Focus();
            }

            // Re-applies resource text and layout to these controls on load. The link handler acts
            // only when the link text is exactly "Edit" or "Cancel".
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VaultOperation));
            resources.ApplyResources(this.lblPaymentInfo, "lblPaymentInfo");
            resources.ApplyResources(this.lnkEditPayInfo, "lnkEditPayInfo");
            resources.ApplyResources(this.lblCardNumber, "lblCardNumber");
            resources.ApplyResources(this.lblExpirationDate, "lblExpirationDate");
        }
        #endregion

        #region Overrides

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void LoadInitialData() {
            base.LoadInitialData();
        }

        /// <summary>
        /// Splits the stored string on '|' into card number and MMYY. For example,
        /// "4111111111111111|0527" in a mode other than RETRIEVE or UPDATE shows
        /// "XXXX-XXXX-XXXX-1111", month "05" and year "27". RETRIEVE shows the full number and
        /// hides Submit. UPDATE shows the full number in an editable box. Other modes mask it and
        /// offer the Edit link.
        /// </summary>
        protected override void SetupUI() {
            this.Text = "Northwind Pay - Credit Card Information";

            if (this.PaymentInformationFromVaultGuid != null && this.PaymentInformationFromVaultGuid.Length > 0) {
                String[] PaymentInformationFromVaultGuidArray = this.PaymentInformationFromVaultGuid.Split(new char[] { '|' });
                this._originalUnMasked = PaymentInformationFromVaultGuidArray[0];

                bool isRetrieve = false;

                if (_VaultService.ToUpper() == "RETRIEVE") {
                    isRetrieve = true;
                    this.txtCardNumber.Text = PaymentInformationFromVaultGuidArray[0];
                } else if (_VaultService.ToUpper() == "UPDATE") {
                    this.txtCardNumber.Text = PaymentInformationFromVaultGuidArray[0];
                    this._isUpdate = true;
                } else {
                    // A number of four characters or fewer leaves the box unchanged.
                    if (PaymentInformationFromVaultGuidArray[0].Length > 4)
                        txtCardNumber.Text = "XXXX-XXXX-XXXX-" + PaymentInformationFromVaultGuidArray[0].Substring(PaymentInformationFromVaultGuidArray[0].Length - 4);
                }

                this.btnSubmit.Enabled = !isRetrieve;
                this.btnSubmit.Visible = !isRetrieve;
                this.lnkEditPayInfo.Visible = !isRetrieve && !_isUpdate;

                // The expiry is applied only when the second field is exactly four characters,
                // read as two-digit month then two-digit year.
                if (PaymentInformationFromVaultGuidArray[1].Length == 4) {
                    ddlExpirationMonth.SelectedItem = PaymentInformationFromVaultGuidArray[1].Substring(0, 2);

                    // A stored year missing from the list, such as one already past, is inserted
                    // at the top so the selection can match it.
                    if (!ddlExpirationYear.Items.Contains(PaymentInformationFromVaultGuidArray[1].Substring(2, 2))) {
                        ddlExpirationYear.AddYearAtTop(PaymentInformationFromVaultGuidArray[1].Substring(2, 2));
                    }
                    ddlExpirationYear.SelectedItem = PaymentInformationFromVaultGuidArray[1].Substring(2, 2);
                }
                // The card box is enabled only in UPDATE mode, and the date combos always are;
                // RETRIEVE leaves the controls as they are.
                if (!isRetrieve) TogglePaymentInformation(_isUpdate, true, false);
            } else {
                // With no stored data, only CREATE can continue; any other service closes the form
                // and skips the button setup below.
                if (_VaultService.ToUpper() != "CREATE") {
                    this.Close();
                    return;
                }
            }
            this.btnNext.Visible = false;
            this.btnBack.Visible = false;
            this.txtCardNumber.Focus();
        }

        /// <summary>
        /// Builds the outgoing request. Card data is included only when UI is required and the card
        /// is new or edited, formatted as number, '|', month, year. For example, "4111 1111 1111
        /// 1111" with 05 and 27 goes through StripInvalidCharsFromCardNumber before "|", "05" and
        /// "27" are appended.
        /// </summary>
        protected override void CreateVANRequestObject() {
            NorvaRen.VAN.VanRequest_v1 request = new NorvaRen.VAN.VanRequest_v1();
            NorvaRen.VAN.VanRequest_v1.ApplicationProfileType applicationProfile = new NorvaRen.VAN.VanRequest_v1.ApplicationProfileType();

            request.VaultProcess = new NorvaRen.VAN.VanRequest_v1.VaultProcessType();

            if (UIRequired) {
                bool isCardInfoModified = false;

                // An empty stored string means a new card, which always counts as modified.
                if (PaymentInformationFromVaultGuid.Length > 0)
                    isCardInfoModified = PaymentInformationFromVaultGuidModified;
                else
                    isCardInfoModified = true;

                if (isCardInfoModified) {
                    // When the box is disabled it holds the mask text, so the stored number from
                    // _originalUnMasked is sent instead.
                    if (_CardNumberEnabled)
                        request.VaultProcess.Data = StripInvalidCharsFromCardNumber(txtCardNumber.Text) + "|";
                    else
                        request.VaultProcess.Data = StripInvalidCharsFromCardNumber(this._originalUnMasked) + "|";

                    // Control.Invoke runs the delegate on the combo's owning thread and waits, so
                    // the selection is appended before the year.
                    this.ddlExpirationMonth.Invoke((MethodInvoker)delegate() {
                        request.VaultProcess.Data += (String)ddlExpirationMonth.SelectedItem;
                    });

                    this.ddlExpirationYear.Invoke((MethodInvoker)delegate() {
                        request.VaultProcess.Data += (String)ddlExpirationYear.SelectedItem;
                    });
                }
            }

            request.VaultProcess.VaultOperation = ClientRequest.VaultOperation;
            applicationProfile.Application = ClientRequest.Application;
            request.ApplicationProfile = applicationProfile;
            request.Batch = ClientRequest.Batch;
            request.TransactionStatusQueries = ClientRequest.TransactionStatusQueries;
            request.RecurringStatusQueries = ClientRequest.RecurringStatusQueries;
            // Voids are turned off for every vault request.
            this.AllowTransactionVoids = false;

            VANRequest = request;
        }

        /// <summary>
        /// Ensures the caller always gets a response. If none was recorded, it stores a timeout or
        /// user-cancel marker with the matching result code.
        /// </summary>
        private void VaultOperation_FormClosing(object sender, FormClosingEventArgs e) {
            if (XMLResponse == null) {
                if (TimeoutExpired) {
                    XMLResponse = "TIMEOUT EXPIRED";
                    LastXMLResponseResult = XMLResponseResult.timeOut;
                } else {
                    XMLResponse = "USER CANCELED";
                    LastXMLResponseResult = XMLResponseResult.userAbortedRequest;
                }
            }
        }
        #endregion

        #region Protected Events & Methods

        /// <summary>
        /// Enables or disables the card and date controls. Enabling the card box clears it, except
        /// in UPDATE mode where the full number is meant to be edited in place.
        /// </summary>
        protected void TogglePaymentInformation(bool enableCC, bool enableDate, bool enableCVV) {
            txtCardNumber.Enabled = enableCC;
            lblCardNumber.Enabled = enableCC;
            lblExpirationDate.Enabled = enableDate;
            ddlExpirationMonth.Enabled = enableDate;
            ddlExpirationYear.Enabled = enableDate;

            if (enableCC) {
                if (!this._isUpdate) txtCardNumber.Clear();
            }
        }

        /// <summary>
        /// Set by the Edit link and by any expiry selection change; only the Cancel branch of the
        /// link resets it.
        /// </summary>
        protected bool PaymentInformationFromVaultGuidModified { get; set; }

        #endregion Protected Events & Methods

        #region Private Events & Methods

        /// <summary>
        /// Toggles on the link's current text. Edit unlocks the fields and marks the data modified
        /// when the request carries a vault GUID. Cancel restores the stored number, masked unless
        /// updating, and the stored expiry, then relocks the card box.
        /// </summary>
        private void lnkEditPayInfo_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            string vaultGuid;

            switch (lnkEditPayInfo.Text) {
                case "Edit":
                    TogglePaymentInformation(true, true, true);
                    lnkEditPayInfo.Text = "Cancel";
                    if (ClientRequestHasVaultGuid(out vaultGuid)) {
                        PaymentInformationFromVaultGuidModified = true;
                    }
                    break;

                case "Cancel":
                    lnkEditPayInfo.Text = "Edit";

                    if (ClientRequestHasVaultGuid(out vaultGuid)) {
                        String[] PaymentInformationFromVaultGuidArray = this.PaymentInformationFromVaultGuid.Split(new char[] { '|' });

                        if (_isUpdate) {
                            this.txtCardNumber.Text = PaymentInformationFromVaultGuidArray[0];
                        } else
                            txtCardNumber.Text = "XXXX-XXXX-XXXX-" + PaymentInformationFromVaultGuidArray[0].Substring(PaymentInformationFromVaultGuidArray[0].Length - 4);

                        ddlExpirationMonth.SelectedItem = PaymentInformationFromVaultGuidArray[1].Substring(0, 2);

                        if (!ddlExpirationYear.Items.Contains(PaymentInformationFromVaultGuidArray[1].Substring(2, 2))) {
                            ddlExpirationYear.AddYearAtTop(PaymentInformationFromVaultGuidArray[1].Substring(2, 2));
                        }
                        ddlExpirationYear.SelectedItem = PaymentInformationFromVaultGuidArray[1].Substring(2, 2);
                        // Reset after the selections above, since those selections can fire the
                        // change handlers that set the flag to true.
                        PaymentInformationFromVaultGuidModified = false;
                    }
                    TogglePaymentInformation(false, true, false);
                    break;
            }
        }

        /// <summary>
        /// Collects every problem into one message, while status keeps the first failing field (1
        /// card, 2 month, 3 year) for focus. A bad card plus a missing month lists both but focuses
        /// the card box.
        /// </summary>
        protected bool ValidCardInformation() {
            int status = 0;
            String invalidFields = "";

            //1st check Card number Mod10 Luhn check, on the number that will be sent (a masked box sends the stored one)
            string cardNumberStripped = StripInvalidCharsFromCardNumber(_CardNumberEnabled ? txtCardNumber.Text : _originalUnMasked);
            int temp;
            if (Mod10(cardNumberStripped) == false) {
                invalidFields += "Card number is not valid" + Environment.NewLine;

                if (status == 0) {
                    status = 1;
                }

            }

            //2nd check Expiration Month 
            if (ddlExpirationMonth.SelectedIndex == -1) {
                invalidFields += "Expiration Month" + Environment.NewLine;
                ddlExpirationMonth.Enabled = true;

                if (status == 0) {
                    status = 2;
                }
            } else {
                if (Int32.TryParse(ddlExpirationMonth.SelectedItem.ToString(), out temp) == false) {
                    invalidFields += "Expiration Month is not Valid" + Environment.NewLine;
                    ddlExpirationMonth.Enabled = true;

                    if (status == 0) {
                        status = 2;
                    }
                }
            }
            //check Expiration Year 
            if (ddlExpirationYear.SelectedIndex == -1) {
                invalidFields += "Expiration Year" + Environment.NewLine;
                ddlExpirationYear.Enabled = true;

                if (status == 0) {
                    status = 3;
                }
            } else {
                if (Int32.TryParse(ddlExpirationYear.SelectedItem.ToString(), out temp) == false) {
                    invalidFields += "Expiration Year is not Valid" + Environment.NewLine;
                    ddlExpirationYear.Enabled = true;

                    if (status == 0) {
                        status = 3;
                    }
                }
            }


            if (invalidFields.Length > 0) {
                MessageBox.Show(c_fieldValidationMessage
                                + Environment.NewLine + Environment.NewLine
                                + invalidFields, "Northwind Pay - Required Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                switch (status) {
                    case 1:
                        this.txtCardNumber.Focus();
                        break;

                    case 2:
                        this.ddlExpirationMonth.Focus();
                        break;

                    case 3:
                        this.ddlExpirationYear.Focus();
                        break;

                }
                return false;
            }

            // The expiry counts as valid through the last day of its month. Year "27" and month
            // "05" give 31 May 2027, so the card passes until that date has passed.
            int Year = 2000 + Convert.ToInt32(this.ddlExpirationYear.SelectedItem);
            int Month = Convert.ToInt32(this.ddlExpirationMonth.SelectedItem);
            DateTime expirationDate = new DateTime(Year, Month, DateTime.DaysInMonth(Year, Month));

            // This check runs only after the fields parse, and it reports the date alone.
            if (expirationDate.Date < DateTime.Now.Date) {
                invalidFields += "Expiration date" + Environment.NewLine;
                MessageBox.Show(c_fieldValidationMessage
                                + Environment.NewLine + Environment.NewLine
                                + invalidFields, "Northwind Pay - Required Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            return true;
        }

        /// <summary>
        /// The enabled state is captured before validation so the request builder later sends the
        /// same number that was validated; a failed check cancels the submit.
        /// </summary>
        private void VaultOperation_BeforeSubmit(object sender, BrimeVia.Classes.WizardCancelEventArgs e) {
            _CardNumberEnabled = this.txtCardNumber.Enabled;

            if (!ValidCardInformation()) {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Keys outside digits, space, hyphen and backspace are marked handled, so they never reach
        /// the text box.
        /// </summary>
        private void txtCardNumber_KeyPress(object sender, KeyPressEventArgs e) {
            char[] allowedChars = { '1', '2', '3', '4',
												'5', '6', '7', '8', '9', '0',
												' ', '-', (char) 8 } ; // 8 is Backspace key

            if (Array.IndexOf(allowedChars, e.KeyChar) != -1) {
                //OKs
            } else {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Any change of month or year marks the stored card data modified, which makes
        /// CreateVANRequestObject include card data.
        /// </summary>
        private void ddlExpirationMonth_SelectedIndexChanged(object sender, EventArgs e) {
            this.PaymentInformationFromVaultGuidModified = true;
        }

        private void ddlExpirationYear_SelectedIndexChanged(object sender, EventArgs e) {
            this.PaymentInformationFromVaultGuidModified = true;
        }

        #endregion
    }
}
