using BrimeVia.BaseForms.TransactionForms;
using BrimeVia.BaseControls;
namespace BrimeVia.Forms
{
    partial class VaultOperation
    {
        private BrimeVia.BaseControls.Label lblPaymentInfo;
        private System.Windows.Forms.GroupBox gbCreditCard;
        protected BrimeVia.BaseControls.LinkButton lnkEditPayInfo;
        protected BrimeVia.BaseControls.Label lblCardNumber;
        protected BrimeVia.BaseControls.Textbox txtCardNumber;
        protected BrimeVia.BaseControls.ComboBoxWExpirationMonth ddlExpirationMonth;
        protected BrimeVia.BaseControls.Label lblExpirationDate;
        protected BrimeVia.BaseControls.ComboBoxWExpirationYear ddlExpirationYear;
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VaultOperation));
            this.lblPaymentInfo = new BrimeVia.BaseControls.Label();
            this.gbCreditCard = new System.Windows.Forms.GroupBox();
            this.lnkEditPayInfo = new BrimeVia.BaseControls.LinkButton();
            this.lblCardNumber = new BrimeVia.BaseControls.Label();
            this.txtCardNumber = new BrimeVia.BaseControls.Textbox();
            this.ddlExpirationMonth = new BrimeVia.BaseControls.ComboBoxWExpirationMonth();
            this.lblExpirationDate = new BrimeVia.BaseControls.Label();
            this.ddlExpirationYear = new BrimeVia.BaseControls.ComboBoxWExpirationYear();
            this.tcSteps.SuspendLayout();
            this.tabPage1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).BeginInit();
            this.gbCreditCard.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.gbCreditCard);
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
            // lblPaymentInfo
            // 
            resources.ApplyResources(this.lblPaymentInfo, "lblPaymentInfo");
            this.lblPaymentInfo.BackColor = System.Drawing.Color.White;
            this.lblPaymentInfo.Name = "lblPaymentInfo";
            // 
            // gbCreditCard
            // 
            this.gbCreditCard.BackColor = System.Drawing.Color.Transparent;
            this.gbCreditCard.Controls.Add(this.lnkEditPayInfo);
            this.gbCreditCard.Controls.Add(this.lblCardNumber);
            this.gbCreditCard.Controls.Add(this.txtCardNumber);
            this.gbCreditCard.Controls.Add(this.ddlExpirationMonth);
            this.gbCreditCard.Controls.Add(this.lblExpirationDate);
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
            this.ddlExpirationMonth.SelectedIndexChanged += new System.EventHandler(this.ddlExpirationMonth_SelectedIndexChanged);
            // 
            // lblExpirationDate
            // 
            resources.ApplyResources(this.lblExpirationDate, "lblExpirationDate");
            this.lblExpirationDate.BackColor = System.Drawing.Color.Transparent;
            this.lblExpirationDate.Name = "lblExpirationDate";
            // 
            // ddlExpirationYear
            // 
            this.ddlExpirationYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.ddlExpirationYear, "ddlExpirationYear");
            this.ddlExpirationYear.FormattingEnabled = true;
            this.ddlExpirationYear.Name = "ddlExpirationYear";
            this.ddlExpirationYear.SelectedIndexChanged += new System.EventHandler(this.ddlExpirationYear_SelectedIndexChanged);
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblPaymentInfo);
            this.Name = "VaultOperation";
            this.ShowStatusBarTimer = true;
            this.Load += new System.EventHandler(this.VaultOperation_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.VaultOperation_FormClosing);
            base.BeforeSubmit +=new System.EventHandler<BrimeVia.Classes.WizardCancelEventArgs>(VaultOperation_BeforeSubmit);
            this.Controls.SetChildIndex(this.panelBrowser, 0);
            this.Controls.SetChildIndex(this.pbProgress, 0);
            this.Controls.SetChildIndex(this.pbLogo, 0);
            this.Controls.SetChildIndex(this.btnNext, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnSubmit, 0);
            this.Controls.SetChildIndex(this.lblPaymentInfo, 0);
            this.tcSteps.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).EndInit();
            this.gbCreditCard.ResumeLayout(false);
            this.gbCreditCard.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
