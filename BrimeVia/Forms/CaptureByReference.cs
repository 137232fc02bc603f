/*
 * Implements a bankcard wizard form that captures a payment by reference. SetupUI fills the card,
 * billing and order fields from one stored transaction row, then disables most controls. When
 * there is no stored row, it closes the form instead. CreateVANRequestObject builds the network
 * request from the client request, reading txtTotal and txtCardNumber, so it depends on the values
 * SetupUI placed in those fields. The base wizard supplies the controls, the stored data, the
 * client request and the properties that receive the built request.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using BrimeVia.Libraries;

using NorvaRen.Client;
using Request = NorvaRen.Client.Request_v1;
using PaymentType = NorvaRen.Client.Request_v1.PaymentType;

using NorvaRen.VAN;
using VanRequest = NorvaRen.VAN.VanRequest_v1;
using VanCCPayType = NorvaRen.VAN.VanRequest_v1.CreditCardPaymentType;
using VanAppProfileType = NorvaRen.VAN.VanRequest_v1.ApplicationProfileType;

using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;

namespace BrimeVia.Forms
{
    /// <summary>
    /// All controls and state used here (txtCardNumber, tcSteps, TransactionDataFromStorage,
    /// ClientRequest, VANRequest) are inherited from BaseBankcardWizard. This class only adjusts
    /// the layout, fills the fields and builds the request.
    /// </summary>
    public class CaptureByReference : BaseBankcardWizard
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public CaptureByReference(Request clientRequest) : base(clientRequest)
        {
            // The base constructor runs first with the client request, so the inherited controls
            // already exist when InitializeComponent adjusts them.
            InitializeComponent();
        }

        /// <summary>
        /// Dispose of the resources (other than memory) used by resources of this form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components stays null unless designer code assigns it, so the null check prevents a
            // NullReferenceException during disposal.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The base Dispose always runs, so the inherited form's resources are released whether
            // or not disposing is true.
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code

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
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).BeginInit();
            this.SuspendLayout();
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
            // CaptureByReference
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(686, 518);
            this.Name = "CaptureByReference";
            this.ShowStatusBarTimer = true;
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
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// This is the designer container for non-visual components. InitializeComponent never
        /// assigns it, so it remains null here.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Form Event Methods

        /// <summary>
        /// Adds no loading of its own. The stored data used by SetupUI comes from the base
        /// implementation.
        /// </summary>
        protected override void LoadInitialData()
        {
            base.LoadInitialData();
        }

        #endregion

        protected override void SetupUI()
        {
            this.Text = "Fernhill Exchange - Capture By Reference";

            // Only a single-payment request with stored data fills the form. With multiple
            // payments nothing is filled and the form stays open. A single payment without stored
            // data closes the form.
            if (!ClientRequestHasMultiplePayments && TransactionDataFromStorage != null)
            {
                // Zero rows means the storage lookup returned nothing for this reference, which
                // leads to the error branch below.
                if (TransactionDataFromStorage.Tables[0].Rows.Count > 0)
                {
                    // Only the first stored row is used, even if more are returned.
                    this.txtCardNumber.Text = TransactionDataFromStorage.Tables[0].Rows[0]["cardnumber"].ToString();

                    // card_exp_date is read as MMYY, e.g. "0726" gives month "07" and year "26". A
                    // value shorter than four characters throws here. A value not in a list makes
                    // IndexOf return -1, which clears that selection.
                    this.ddlExpirationMonth.SelectedIndex = ddlExpirationMonth.Items.IndexOf(TransactionDataFromStorage.Tables[0].Rows[0]["card_exp_date"].ToString().Substring(0, 2));
                    this.ddlExpirationYear.SelectedIndex = ddlExpirationYear.Items.IndexOf(TransactionDataFromStorage.Tables[0].Rows[0]["card_exp_date"].ToString().Substring(2, 2));

                    // A blank name leaves the field's current text unchanged.
                    if (TransactionDataFromStorage.Tables[0].Rows[0]["name"].ToString().Trim().Length > 0)
                        this.txtBillingFirstName.Text = TransactionDataFromStorage.Tables[0].Rows[0]["name"].ToString();

                    // The country is matched against the list items by its string value. State is
                    // set through SelectedValue instead, so it relies on the list's value member.
                    this.ddlBillingCountry.SelectedItem = TransactionDataFromStorage.Tables[0].Rows[0]["country"].ToString();
                    this.txtBillingAddress.Text = TransactionDataFromStorage.Tables[0].Rows[0]["address"].ToString();
                    this.txtBillingCity.Text = TransactionDataFromStorage.Tables[0].Rows[0]["city"].ToString();
                    this.txtBillingZip.Text = TransactionDataFromStorage.Tables[0].Rows[0]["zip"].ToString();
                    this.txtBillingEmail.Text = TransactionDataFromStorage.Tables[0].Rows[0]["email_addr"].ToString();
                    this.txtBillingPhone.Text = TransactionDataFromStorage.Tables[0].Rows[0]["telephone"].ToString();
                    this.txtBillingFax.Text = TransactionDataFromStorage.Tables[0].Rows[0]["fax"].ToString();

                    this.ddlBillingStates.SelectedValue = TransactionDataFromStorage.Tables[0].Rows[0]["state"].ToString();
                    this.txtOrderID.Text = TransactionDataFromStorage.Tables[0].Rows[0]["order_number"].ToString();
                    this.txtCustomerNumber.Text = TransactionDataFromStorage.Tables[0].Rows[0]["customer_number"].ToString();

                    if (TransactionDataFromStorage.Tables[0].Rows[0]["tax_amount"].ToString().Trim().Length == 0)
                        this.txtTax.Text = "0.00";
                    else
                        this.txtTax.Text = Convert.ToDouble(TransactionDataFromStorage.Tables[0].Rows[0]["tax_amount"]).ToString("f2");

                    if (TransactionDataFromStorage.Tables[0].Rows[0]["shipping_amount"].ToString().Trim().Length == 0)
                        this.txtShipping.Text = "0.00";
                    else
                        this.txtShipping.Text = Convert.ToDouble(TransactionDataFromStorage.Tables[0].Rows[0]["shipping_amount"]).ToString("f2");

                    if (TransactionDataFromStorage.Tables[0].Rows[0]["total_amount"].ToString().Trim().Length == 0)
                        this.txtTotal.Text = "0.00";
                    else
                        this.txtTotal.Text = Convert.ToDouble(TransactionDataFromStorage.Tables[0].Rows[0]["total_amount"]).ToString("f2");

                    // Only direct children are disabled, and controls inside them follow their
                    // parent's Enabled state. panel1 on the first tab is the only thing left
                    // enabled.
                    foreach (TabPage tabPage in tcSteps.TabPages)
                    {
                        if (tabPage.Name != this.tabPage1.Name)
                        {
                            foreach (Control control in tabPage.Controls)
                            {
                                control.Enabled = false;
                            }
                        }
                    }
                    foreach (Control control in this.tabPage1.Controls)
                    {
                        if (control.Name != this.panel1.Name)
                        {
                            control.Enabled = false;
                        }
                    }

                    // The total comes from storage and cannot be edited. CalculateSubTotal runs
                    // after tax, shipping and total are filled, so it sees the stored amounts.
                    this.txtTotal.ReadOnly = true;
                    this.CalculateSubTotal();
                }
                else
                {
                    // The response and result are set before Close so the failure reason is
                    // already recorded when the form shuts.
                    this.XMLResponse = "UNABLE TO RETRIEVE REMOTE DATA";
                    this.LastXMLResponseResult = XMLResponseResult.ParsingError;
                    this.Close();
                }
            }
            else if (!ClientRequestHasMultiplePayments)
            {
                // A single payment without storage data closes without setting XMLResponse or
                // LastXMLResponseResult, unlike the zero-row branch above.
                this.Close();
            }
        }

        protected override void CreateVANRequestObject()
        {
            VanRequest requestToVan = new VanRequest();
            VanCCPayType ccPayment;
            VanAppProfileType appProfile = new VanAppProfileType();
            List<VanCCPayType> ccPayments = new List<VanCCPayType>();
            
            if (UIRequired)
            {
                if (!ClientRequestHasMultiplePayments)
                {
                    // With the UI shown and a single payment, the first payment's amount is
                    // overwritten by the parsed total, so "12.50" becomes 12.5. Non-numeric text
                    // throws FormatException. With multiple payments, each amount stays as the
                    // client sent it.
                    ClientRequest.Payments[0].TransactionBase.Amount = Convert.ToDouble(txtTotal.Text);
                }
            }

            // Each client payment becomes one network payment, in the same order. An empty list
            // gives an empty array.
            foreach (PaymentType payment in ClientRequest.Payments)
            {
                // The network payment type is built from each client payment through its
                // constructor, which copies the payment data into the network format.
                ccPayment = new VanCCPayType(payment);
                ccPayments.Add(ccPayment);
            }

            requestToVan.CreditCardPayments = ccPayments.ToArray();

            // The client application is wrapped in a new profile object rather than assigned
            // directly to the request.
            appProfile.Application = ClientRequest.Application;
            requestToVan.ApplicationProfile = appProfile;

            // Batch and both status-query collections are assigned straight from the client
            // request without conversion.
            requestToVan.Batch = ClientRequest.Batch;
            requestToVan.TransactionStatusQueries = ClientRequest.TransactionStatusQueries;
            requestToVan.RecurringStatusQueries = ClientRequest.RecurringStatusQueries;

            // The card number is taken from the text box after StripInvalidCharsFromCardNumber.
            // VANRequest is assigned last, only once every part of the request has been set.
            this.CreditCardNumberToVoid = this.StripInvalidCharsFromCardNumber(this.txtCardNumber.Text);
            this.VANRequest = requestToVan;
        }
    }
}
