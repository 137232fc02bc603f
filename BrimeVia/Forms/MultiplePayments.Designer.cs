namespace BrimeVia.Forms
{
    partial class MultiplePayments
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiplePayments));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.btnCaptureSelected = new BrimeVia.BaseControls.Button();
            this.btnSubmit = new BrimeVia.BaseControls.Button();
            this.btnCancel = new BrimeVia.BaseControls.Button();
            this.lnkSelectAll = new BrimeVia.BaseControls.LinkButton();
            this.label1 = new BrimeVia.BaseControls.Label();
            this.label2 = new BrimeVia.BaseControls.Label();
            this.lnkSelectNone = new BrimeVia.BaseControls.LinkButton();
            this.GridView = new BrimeVia.BaseControls.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView)).BeginInit();
            this.SuspendLayout();
            // 
            // btnCaptureSelected
            // 
            this.btnCaptureSelected.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCaptureSelected.BackgroundImage")));
            this.btnCaptureSelected.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnCaptureSelected.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCaptureSelected.FlatAppearance.BorderSize = 0;
            this.btnCaptureSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCaptureSelected.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold);
            this.btnCaptureSelected.ForeColor = System.Drawing.Color.White;
            this.btnCaptureSelected.IsPrimaryButton = true;
            this.btnCaptureSelected.Location = new System.Drawing.Point(12, 409);
            this.btnCaptureSelected.Name = "btnCaptureSelected";
            this.btnCaptureSelected.SelectedButtonLength = BrimeVia.BaseControls.Button.ButtonLength.Long;
            this.btnCaptureSelected.Size = new System.Drawing.Size(125, 26);
            this.btnCaptureSelected.TabIndex = 11;
            this.btnCaptureSelected.Text = "Capture Selected";
            this.btnCaptureSelected.UseVisualStyleBackColor = true;
            this.btnCaptureSelected.Click += new System.EventHandler(this.btnCaptureSelected_Click);
            // 
            // btnSubmit
            // 
            this.btnSubmit.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnSubmit.BackgroundImage")));
            this.btnSubmit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnSubmit.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnSubmit.FlatAppearance.BorderSize = 0;
            this.btnSubmit.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSubmit.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold);
            this.btnSubmit.ForeColor = System.Drawing.Color.White;
            this.btnSubmit.IsPrimaryButton = true;
            this.btnSubmit.Location = new System.Drawing.Point(514, 409);
            this.btnSubmit.Name = "btnSubmit";
            this.btnSubmit.SelectedButtonLength = BrimeVia.BaseControls.Button.ButtonLength.Standard;
            this.btnSubmit.Size = new System.Drawing.Size(77, 26);
            this.btnSubmit.TabIndex = 12;
            this.btnSubmit.Text = "Submit";
            this.btnSubmit.UseVisualStyleBackColor = true;
            this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel.BackgroundImage")));
            this.btnCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.FlatAppearance.BorderSize = 0;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold);
            this.btnCancel.ForeColor = System.Drawing.Color.Black;
            this.btnCancel.IsPrimaryButton = false;
            this.btnCancel.Location = new System.Drawing.Point(597, 409);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.SelectedButtonLength = BrimeVia.BaseControls.Button.ButtonLength.Standard;
            this.btnCancel.Size = new System.Drawing.Size(77, 26);
            this.btnCancel.TabIndex = 13;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lnkSelectAll
            // 
            this.lnkSelectAll.AutoSize = true;
            this.lnkSelectAll.BackColor = System.Drawing.Color.Transparent;
            this.lnkSelectAll.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lnkSelectAll.ForeColor = System.Drawing.Color.FromArgb(226, 112, 10);
            this.lnkSelectAll.LinkColor = System.Drawing.Color.FromArgb(226, 112, 10);
            this.lnkSelectAll.Location = new System.Drawing.Point(60, 107);
            this.lnkSelectAll.Name = "lnkSelectAll";
            this.lnkSelectAll.Size = new System.Drawing.Size(21, 13);
            this.lnkSelectAll.TabIndex = 14;
            this.lnkSelectAll.TabStop = true;
            this.lnkSelectAll.Text = "All";
            this.lnkSelectAll.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSelectAll_LinkClicked);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.label1.Location = new System.Drawing.Point(12, 107);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(51, 13);
            this.label1.TabIndex = 15;
            this.label1.Text = "Select: ";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.label2.Location = new System.Drawing.Point(80, 107);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(12, 13);
            this.label2.TabIndex = 16;
            this.label2.Text = "|";
            // 
            // lnkSelectNone
            // 
            this.lnkSelectNone.AutoSize = true;
            this.lnkSelectNone.BackColor = System.Drawing.Color.Transparent;
            this.lnkSelectNone.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lnkSelectNone.ForeColor = System.Drawing.Color.FromArgb(226, 112, 10);
            this.lnkSelectNone.LinkColor = System.Drawing.Color.FromArgb(226, 112, 10);
            this.lnkSelectNone.Location = new System.Drawing.Point(91, 107);
            this.lnkSelectNone.Name = "lnkSelectNone";
            this.lnkSelectNone.Size = new System.Drawing.Size(36, 13);
            this.lnkSelectNone.TabIndex = 17;
            this.lnkSelectNone.TabStop = true;
            this.lnkSelectNone.Text = "None";
            this.lnkSelectNone.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSelectNone_LinkClicked);
            // 
            // GridView
            // 
            this.GridView.AllowUserToAddRows = false;
            this.GridView.AllowUserToDeleteRows = false;
            this.GridView.AllowUserToResizeColumns = false;
            this.GridView.AllowUserToResizeRows = false;
            this.GridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.GridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.GridView.DefaultCellStyle = dataGridViewCellStyle1;
            this.GridView.Location = new System.Drawing.Point(12, 126);
            this.GridView.MultiSelect = false;
            this.GridView.Name = "GridView";
            this.GridView.RowHeadersVisible = false;
            this.GridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.GridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.GridView.Size = new System.Drawing.Size(662, 267);
            this.GridView.TabIndex = 18;
            this.GridView.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.GridView_CellContentClick);
            // 
            // MultiplePayments
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(686, 518);
            this.Controls.Add(this.GridView);
            this.Controls.Add(this.lnkSelectNone);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnSubmit);
            this.Controls.Add(this.btnCaptureSelected);
            this.Controls.Add(this.lnkSelectAll);
            this.Name = "MultiplePayments";
            this.Text = "MultiplePayments";
            this.Load += new System.EventHandler(this.MultiplePayments_Load);
            this.Controls.SetChildIndex(this.lnkSelectAll, 0);
            this.Controls.SetChildIndex(this.btnCaptureSelected, 0);
            this.Controls.SetChildIndex(this.btnSubmit, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.pbProgress, 0);
            this.Controls.SetChildIndex(this.pbLogo, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.lnkSelectNone, 0);
            this.Controls.SetChildIndex(this.GridView, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pbLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbProgress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private BrimeVia.BaseControls.Button btnCaptureSelected;
        private BrimeVia.BaseControls.Button btnSubmit;
        private BrimeVia.BaseControls.Button btnCancel;
        private BrimeVia.BaseControls.LinkButton lnkSelectAll;
        private BrimeVia.BaseControls.Label label1;
        private BrimeVia.BaseControls.Label label2;
        private BrimeVia.BaseControls.LinkButton lnkSelectNone;
        private BrimeVia.BaseControls.DataGridView GridView;
    }
}
