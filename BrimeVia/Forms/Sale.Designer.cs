using System;
using System.Collections.Generic;
using BrimeVia.Libraries;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Diagnostics;

namespace BrimeVia.Forms
{
    public partial class Sale : BrimeVia.BaseForms.TransactionForms.BaseBankcardWizard
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public Sale()
        {
            InitializeComponent();
        }

        public Sale(NorvaRen.Client.Request_v1 xmlRequest)
            : base(xmlRequest)
        {
            InitializeComponent();
        }

        #region " Base Method overrides "

        protected override void LoadInitialData()
        {
            base.LoadInitialData();
        }

        protected override void SetupUI()
        {
            String strBillingCountryCode;
            Int32 intPrevBillCountryIndex = ddlBillingCountry.SelectedIndex;
            string strCurrBillCountry = "";
            // NOTE: You could replace this code with logic to request the necessary data from your own source rather than using the sample code
            this.Text = "Nimbus Exchange - Sale";
            // Set the Billing Information from our ClientRequest.
            if (!ClientRequestHasMultiplePayments)
            {
                try
                {
                    if (ClientRequest.Payments[0].Customer != null)
                    {
                        strBillingCountryCode =nonNull(ClientRequest.Payments[0].Customer.Address.Country);
                        if (strBillingCountryCode.Trim().Length == 2)
                        {
                            strCurrBillCountry = ddlBillingCountry.SelectedValue.ToString();
                            ddlBillingCountry.SelectedValue = strBillingCountryCode;
                        }
                        else
                            if (strBillingCountryCode.Trim().Length > 2)
                            {
                                strCurrBillCountry = ddlBillingCountry.Text;
                                ddlBillingCountry.Text = strBillingCountryCode;
                            }
                        if (intPrevBillCountryIndex == ddlBillingCountry.SelectedIndex &&
                            strCurrBillCountry != strBillingCountryCode)
                        {
                            ddlBillingCountry.SelectedValue = base.DefaultCountryCode;
                        }
                        txtBillingFirstName.Text = nonNullSpace(ClientRequest.Payments[0].Customer.Name.FirstName, true) +
                            nonNullSpace(ClientRequest.Payments[0].Customer.Name.MI, true) + nonNullSpace(ClientRequest.Payments[0].Customer.Name.LastName, false);
                        txtBillingAddress.Text = nonNull(ClientRequest.Payments[0].Customer.Address.AddressLine1);
                        txtBillingCity.Text = nonNull(ClientRequest.Payments[0].Customer.Address.City);
                        txtBillingZip.Text = nonNull(ClientRequest.Payments[0].Customer.Address.ZipCode);
                        txtBillingEmail.Text = nonNull(ClientRequest.Payments[0].Customer.Address.EmailAddress);
                        txtBillingPhone.Text = nonNull(ClientRequest.Payments[0].Customer.Address.Telephone);
                        txtBillingFax.Text = nonNull(ClientRequest.Payments[0].Customer.Address.Fax);
                        ddlBillingStates.SelectedValue = nonNull(ClientRequest.Payments[0].Customer.Address.State);
                        if (ddlBillingStates.SelectedIndex == -1)
                        {
                            ddlBillingStates.Text = nonNull(ClientRequest.Payments[0].Customer.Address.State);
                        }
                    }


                }
                catch { }
                txtOrderID.Text = ClientRequest.Payments[0].TransactionBase.Reference1;
                if (ClientRequest.Payments[0].Level2 != null) txtCustomerNumber.Text = ClientRequest.Payments[0].Level2.CustomerNumber;
                if (ClientRequest.Payments[0].Level2 != null) 
                {
                    txtTax.Text = ClientRequest.Payments[0].Level2.TaxAmount.ToString("f2");
                }
                if (ClientRequest.Payments[0].Level3 != null && ClientRequest.Payments[0].Level3.Level2 != null)
                {
                    txtTax.Text = ClientRequest.Payments[0].Level3.Level2.TaxAmount.ToString("f2");
                }
                if (ClientRequest.Payments[0].Level3 != null)
                {
                    txtShipping.Text = ClientRequest.Payments[0].Level3.ShippingAmount.ToString("f2");
                }
                if (ClientRequest.Payments[0].Level2 == null && ClientRequest.Payments[0].Level3 == null)
                {
                    txtCustomerNumber.Visible = false;
                    lblCustomerNumber.Visible = false;
                }

                if (txtTax.Text.Length == 0)
                {
                    txtTax.Text = "0.00";
                }
                if (txtShipping.Text.Length == 0)
                {
                    txtShipping.Text = "0.00";
                }

                txtTotal.Text = ClientRequest.Payments[0].TransactionBase.Amount.ToString("f2");
                // Recalculate the Subtotal.
                CalculateSubTotal();
            }
            if (PaymentInformationFromVaultGuid != null && PaymentInformationFromVaultGuid.Length > 0)
            {
                string[] aryPaymentInformationFromVaultGuid = PaymentInformationFromVaultGuid.Split('|');

                this.txtCardNumber.Text = "XXXX-XXXX-XXXX-" + aryPaymentInformationFromVaultGuid[0].Substring(aryPaymentInformationFromVaultGuid[0].Length - 4);

                this.ddlExpirationMonth.SelectedItem = aryPaymentInformationFromVaultGuid[1].Substring(0, 2);
                if (!ddlExpirationYear.Items.Contains(aryPaymentInformationFromVaultGuid[1].Substring(2, 2)))
                {
                    ddlExpirationYear.AddYearAtTop(aryPaymentInformationFromVaultGuid[1].Substring(2, 2));
                }
                this.ddlExpirationYear.SelectedItem = aryPaymentInformationFromVaultGuid[1].Substring(2, 2);

                TogglePaymentInformation(false, true, true);
                this.lnkEditPayInfo.Visible = true;
            }
            else
            {
                string vaultGuid;
                if (ClientRequestHasVaultGuid(out vaultGuid))
                {
                    this.Close();
                }
                else this.lnkEditPayInfo.Visible = false;
            }
        }

        protected override void CreateVANRequestObject()
        {
            NorvaRen.VAN.VanRequest_v1 VANRequest = new NorvaRen.VAN.VanRequest_v1();
            NorvaRen.VAN.VanRequest_v1.ApplicationProfileType ApplicationProfile = new NorvaRen.VAN.VanRequest_v1.ApplicationProfileType();
            List<NorvaRen.VAN.VanRequest_v1.CreditCardPaymentType> arrList = new List<NorvaRen.VAN.VanRequest_v1.CreditCardPaymentType>();

            if (UIRequired)
            {
                //This is a sample only. Customers may choose to do this in a different manner, or pull a value from a different source.
                //Take the billing name and store the first name as the full billing name and a blank last name. 
                foreach (NorvaRen.Client.Request_v1.PaymentType payment in ClientRequest.Payments)
                {
                    if (payment.Customer == null)
                    {
                        payment.Customer = new NorvaRen.Client.Request_v1.PersonType();
                    }
                    payment.Customer.Name.FirstName = txtBillingFirstName.Text;
                    payment.Customer.Name.MI = "";
                    payment.Customer.Name.LastName = "";
                    payment.Customer.Address.AddressLine1 = txtBillingAddress.Text;
                    payment.Customer.Address.City = txtBillingCity.Text;
                    payment.Customer.Address.ZipCode = txtBillingZip.Text;
                    payment.Customer.Address.EmailAddress = txtBillingEmail.Text;
                    payment.Customer.Address.Telephone = txtBillingPhone.Text;
                    payment.Customer.Address.Fax = txtBillingFax.Text;
                    ddlBillingCountry.Invoke
                        (
                            new MethodInvoker
                            (
                                delegate
                                {
                                    payment.Customer.Address.Country = (string)ddlBillingCountry.SelectedValue;
                                }
                            )
                        );


                    ddlBillingStates.Invoke
                        (
                            new MethodInvoker
                            (
                                delegate
                                {
                                    payment.Customer.Address.State = (string)ddlBillingStates.SelectedValue;
                                }
                            )
                        );
                    if (!ClientRequestHasMultiplePayments)
                    {
                        payment.TransactionBase.Amount = Convert.ToDouble(txtTotal.Text);
                    }
                }
            }
            foreach (NorvaRen.Client.Request_v1.PaymentType payment in ClientRequest.Payments)
            {
                NorvaRen.VAN.VanRequest_v1.CreditCardPaymentType creditCardPayment = new NorvaRen.VAN.VanRequest_v1.CreditCardPaymentType(payment);


                //Take the UI Values and push them into the CreditCardPayment object.
                if (UIRequired)
                {
                    bool boolPaymentInformationChangedInSomeSignificantWay = false;
                    if (PaymentInformationFromVaultGuid.Length > 0)
                    {
                        if (creditCardPayment.VaultStorage.Service == NorvaRen.Client.Request_v1.VaultStorageType.VaultServiceType.CREATE) boolPaymentInformationChangedInSomeSignificantWay = true;
                        else boolPaymentInformationChangedInSomeSignificantWay = PaymentInformationFromVaultGuidModified;
                    }
                    else
                    {
                        boolPaymentInformationChangedInSomeSignificantWay = true;
                    }

                    if (boolPaymentInformationChangedInSomeSignificantWay)
                    {
                        //Note: this is a sample only. Customers may choose to do this in a different manner, or pull a value from a different source.
                        //This is saying "If the card has been swiped, take that data, otherwise take the Keyed values"								
                        if (CardSuccessfullySwiped)
                        {
                            creditCardPayment.ExternalDevice = new NorvaRen.VAN.VanRequest_v1.ExternalDeviceType();
                            creditCardPayment.ExternalDevice.DeviceID = CurrentCaptureDevice.DeviceID();
                            creditCardPayment.ExternalDevice.Data = CardSwipeData;
                        }
                        else
                        {
                            if (creditCardPayment.VaultStorage != null && creditCardPayment.VaultStorage.Service == NorvaRen.Client.Request_v1.VaultStorageType.VaultServiceType.CREATE && !PaymentInformationFromVaultGuidModified)
                            {
                                creditCardPayment.CardNumber = PaymentInformationFromVaultGuid.Split('|')[0];
                                PaymentInformationFromVaultGuidModified = true;
                            }
                            else creditCardPayment.CardNumber = StripInvalidCharsFromCardNumber(txtCardNumber.Text);
                            ddlExpirationMonth.Invoke
                                (
                                    new MethodInvoker
                                    (
                                        delegate
                                        {
                                            creditCardPayment.CardExpirationDate = (string)ddlExpirationMonth.SelectedItem;
                                        }
                                    )
                                );
                            ddlExpirationYear.Invoke
                                (
                                    new MethodInvoker
                                    (
                                        delegate
                                        {
                                            creditCardPayment.CardExpirationDate += (string)ddlExpirationYear.SelectedItem;
                                        }
                                    )
                                );
                            creditCardPayment.CVV = txtCVV.Text;
                        }
                        if (PaymentInformationFromVaultGuidModified)
                        {
                            if (!(payment.VaultStorage.Service == NorvaRen.Client.Request_v1.VaultStorageType.VaultServiceType.CREATE))
                            {
                                creditCardPayment.VaultStorage = null;
                            }
                        }
                    }
                }
                arrList.Add(creditCardPayment);
            }
            VANRequest.CreditCardPayments = arrList.ToArray();
            ApplicationProfile.Application = ClientRequest.Application;
            VANRequest.ApplicationProfile = ApplicationProfile;
            VANRequest.Batch = ClientRequest.Batch;
            VANRequest.TransactionStatusQueries = ClientRequest.TransactionStatusQueries;
            VANRequest.RecurringStatusQueries = ClientRequest.RecurringStatusQueries;

            //Persist the item that will be voided - some of these values could have changed by the time we need that data later.		
            CreditCardNumberToVoid = StripInvalidCharsFromCardNumber(txtCardNumber.Text);
            //Pass out the newly formed request for future processing.
            this.VANRequest = VANRequest;
        }

        #endregion

        private void ddlBillingCountry_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (ddlBillingCountry.SelectedIndex >= 0)
            {
                if (!ddlBillingStates.LoadStatesForGivenCountryCode(ddlBillingCountry.SelectedValue.ToString()))
                {
                    ddlBillingStates.LoadStatesForGivenCountryCode(((DataRowView)ddlBillingCountry.SelectedItem).Row.ItemArray[1].ToString());
                }
            }
        }

        private void Sale_Load(object sender, EventArgs e)
        {
            this.TopMost = true;
            BrimeVia.Libraries.Logging.Trace.Write(this.Name +  ".Topmost = " + this.TopMost.ToString());
        }

        private string nonNullSpace(object x, bool appendSpace)
        {
            string strOut = "";
            strOut = nonNull(x);
            if (appendSpace)
            {
                if (strOut.Trim().Length > 0)
                {
                    strOut = strOut + " ";
                }
            }
            return strOut;
        }
        private string nonNull(object x)
        {
            string strOut = "";
            try
            {
                if (x != null)
                {
                    strOut = x.ToString();
                }
            }
            catch { }
            return strOut;
        }

        #region " Windows Form Designer generated code "
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1.SuspendLayout();
            this.tcSteps.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // ddlBillingCountry
            // 
            this.ddlBillingCountry.SelectedIndexChanged += new System.EventHandler(this.ddlBillingCountry_SelectedIndexChanged);
            // 
            // btnNext
            // 
            this.btnNext.FlatAppearance.BorderSize = 0;
            // 
            // btnSubmit
            // 
            this.btnSubmit.FlatAppearance.BorderSize = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.FlatAppearance.BorderSize = 0;
            // 
            // Sale
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(686, 518);
            this.Name = "Sale";
            this.ShowStatusBarTimer = true;
            this.Load += new System.EventHandler(this.Sale_Load);
            this.Controls.SetChildIndex(this.panelBrowser, 0);
            this.Controls.SetChildIndex(this.pbProgress, 0);
            this.Controls.SetChildIndex(this.pbLogo, 0);
            this.Controls.SetChildIndex(this.btnNext, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnSubmit, 0);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.tcSteps.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabPage2.ResumeLayout(false);
            this.tabPage2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
