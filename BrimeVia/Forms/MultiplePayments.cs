/*
 * Lists each payment of a client request as a grid row, lets the user tick rows and run a
 * transaction wizard over them, and gathers the card payments those wizards return into one VAN
 * request that Submit sends to a web service. The constructor builds the columns and
 * MultiplePayments_Load adds one row per payment, with the hidden TransactionID column as the key
 * that links a row to a payment in both requests. btnCaptureSelected_Click opens a wizard on a
 * copy of the request narrowed to the ticked payments. t_TransactionProcessed merges each wizard
 * response into VANRequest by TransactionID and shows a masked card in the Payment column. Submit
 * runs ProcessTransaction on a pool thread, then ProcessTransactionEnded returns to the UI thread
 * to close the form, with XMLResponse and LastXMLResponseResult holding the outcome.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using BrimeVia.BaseForms;
using BrimeVia.Forms;
using BrimeVia.BaseForms.TransactionForms;

using NorvaRen.Client;
using NorvaRen.VAN;
using DeviceCL;
using BrimeVia.Libraries;

namespace BrimeVia.Forms
{
    public partial class MultiplePayments : BrimeVia.BaseForms.BaseDisplayForm
    {
        /// <summary>
        /// The request whose payments fill the grid; btnCaptureSelected_Click only reads it and
        /// works on an XML copy, so its Payments array keeps every payment, including rows the user
        /// removed.
        /// </summary>
        Request_v1 f_request;
        /// <summary>
        /// Stays null until the first wizard response is adopted whole, unless a caller sets
        /// VANRequest first; after that it holds one card payment per TransactionID, which Submit
        /// sends.
        /// </summary>
        VanRequest_v1 f_vanRequest;
        /// <summary>
        /// This field and the next two are only read, to be handed unchanged to each wizard opened
        /// from btnCaptureSelected_Click.
        /// </summary>
        IDevice f_CurrentCaptureDevice;
        bool showCaptureDevicePromptOnLoad;
        string defaultCountryCode;

        public NorvaRen.Client.Request_v1 ClientRequest
        {
            get { return f_request; }
            set { f_request = value; }
        }

        public NorvaRen.VAN.VanRequest_v1 VANRequest
        {
            get { return f_vanRequest; }
            set { f_vanRequest = value; }
        }

        public IDevice CurrentCaptureDevice
        {
            get { return f_CurrentCaptureDevice; }
            set { f_CurrentCaptureDevice = value; }
        }

        public bool ShowCaptureDevicePromptOnLoad
        {
            get { return showCaptureDevicePromptOnLoad; }
            set { showCaptureDevicePromptOnLoad = value; }
        }

        public string DefaultCountryCode
        {
            get { return defaultCountryCode; }
            set { defaultCountryCode = value; }
        }
	
        /// <summary>
        /// InitializeComponent must run first because it creates GridView and the buttons used
        /// below; both buttons start disabled, since capture needs a ticked row and submit needs at
        /// least one card payment.
        /// </summary>
        public MultiplePayments(Request_v1 clientRequest)
        {
            InitializeComponent();
            f_request = clientRequest;

            btnCaptureSelected.Enabled = false;

            ShowStatusBarTimer = false;
            ShowStatusBarSecurityIcon = true;
            ShowStatusBarMultiplePaymentsIcon = true;

            btnSubmit.Enabled = false;

            // Columns are added in the order that Rows.Add in MultiplePayments_Load fills
            // positionally: Select, Reference, TransactionTypeID, TransactionType, Amount,
            // Payment, Remove, TransactionID. Inserting or moving a column shifts every value
            // after it.
            DataGridViewCheckBoxColumn check = new DataGridViewCheckBoxColumn(false);
            check.HeaderText = "Select";
            check.Name = "Select";
            // A two-state template keeps Value a plain bool, which GridView_CellContentClick casts
            // directly; Load supplies false for every new row.
            check.CellTemplate = new DataGridViewCheckBoxCell(false);
            check.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            // With Fill sizing, widths are proportional to weights over the visible columns only:
            // 50, 60, 60, 40, the default 100 for Payment and 75 for Remove sum to 385, so Select
            // gets 50/385, about 13% of the width.
            check.FillWeight = 50;
            check.DefaultCellStyle.BackColor = Color.White;

            GridView.Columns.Add(check);

            int refColumn = GridView.Columns.Add("Reference", "Reference");
            GridView.Columns[refColumn].FillWeight = 60;

            // Hidden, but btnCaptureSelected_Click reads this raw value to choose which wizard to
            // open.
            int ttypIdColumn = GridView.Columns.Add("TransactionTypeID", "TransactionTypeID");
            GridView.Columns[ttypIdColumn].Visible = false;

            int ttypeColumn = GridView.Columns.Add("TransactionType", "Type");
            GridView.Columns[ttypeColumn].FillWeight = 60;
            
            int amountColumn = GridView.Columns.Add("Amount", "Amount");
            GridView.Columns[amountColumn].FillWeight = 40;
            
            GridView.Columns.Add("Payment", "Payment");

            DataGridViewButtonColumn button = new DataGridViewButtonColumn();
            button.Name = "Remove";
            button.HeaderText = "Remove";
            button.Text = "Remove";
            button.CellTemplate = new DataGridViewButtonCell();
            button.FillWeight = 75;
            // Every button shows the column text "Remove", whatever value the cell holds.
            button.UseColumnTextForButtonValue = true;
            GridView.Columns.Add(button);

            // Hidden key matched against TransactionBase.TransactionID in the client request, the
            // wizard responses and VANRequest.
            int tranIdColumn = GridView.Columns.Add("TransactionID", "TransactionID");
            GridView.Columns[tranIdColumn].Visible = false;
        }

        /// <summary>
        /// A null or empty Payments array leaves the grid with no rows. The type is stored raw in
        /// the hidden column and as a description in the visible one, and Payment starts empty
        /// until a wizard returns a card for that TransactionID.
        /// </summary>
        private void MultiplePayments_Load(object sender, EventArgs e)
        {
            if (ClientRequest.Payments != null && ClientRequest.Payments.Length > 0)
            {
                foreach (Request_v1.PaymentType payment in ClientRequest.Payments)
                {
                    GridView.Rows.Add(
                        false,
                        payment.TransactionBase.Reference1,
                        payment.TransactionBase.TransactionType,
                        BrimeVia.Libraries.Transactions.GetTransactionDescription(Convert.ToInt32(payment.TransactionBase.TransactionType)),
                        payment.TransactionBase.Amount,
                        "",
                        "Remove",
                        payment.TransactionBase.TransactionID);

                }
            }
        }

        /// <summary>
        /// Header clicks arrive with RowIndex -1 and are skipped by both branches.
        /// </summary>
        private void GridView_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            //IF Select Is Checked or UnChecked
            if (GridView.Columns[e.ColumnIndex].Name == "Select" && e.RowIndex >= 0)
            {
                // The handler flips the stored value itself and keeps CustomSelectedRows matching
                // the ticked rows, highlighting each ticked row.
                DataGridViewCheckBoxCell chkBox = (DataGridViewCheckBoxCell)GridView[e.ColumnIndex, e.RowIndex];
                //Toggle Check
                chkBox.Value = !((bool)chkBox.Value);

                //IF Checked, Marked Selected
                if ((bool)chkBox.Value)
                {
                    GridView.CustomSelectedRows.Add(GridView.Rows[e.RowIndex]);
                    GridView.HighlightRow(GridView.Rows[e.RowIndex]);
                }
                //UnCheckedm Mark Unselected
                else
                {
                    GridView.CustomSelectedRows.Remove(GridView.Rows[e.RowIndex]);
                    GridView.UnHighlightRow(GridView.Rows[e.RowIndex]);
                }
                //Enable Button if Rows are Selected
                if (GridView.CustomSelectedRows.Count > 0)
                {
                    btnCaptureSelected.Enabled = true;
                }
                else
                {
                    btnCaptureSelected.Enabled = false;
                }
            }
            //IF Remove Button Clicked
            if (GridView.Columns[e.ColumnIndex].Name == "Remove" && e.RowIndex >= 0)
            {
                // Answering No leaves the grid and VANRequest as they are.
                if (MessageBox.Show("Are you sure you want to remove this payment?", 
                    "Contoso Gateway - Remove Payment", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    String tranID = GridView["TransactionID", e.RowIndex].Value.ToString();
                    int crdPmt = -1;

                    if (VANRequest != null)
                    {
                        // Linear search for the first card payment with this row's ID; if none
                        // matches, crdPmt stays -1, VANRequest is left alone and only the grid row
                        // goes.
                        for (int i = 0; i <= VANRequest.CreditCardPayments.Length - 1; i++)
                        {
                            if (VANRequest.CreditCardPayments[i].TransactionBase.TransactionID == tranID)
                            {
                                crdPmt = i;
                                break;
                            }
                        }

                        if (crdPmt >= 0)
                        {
                            // The payment array cannot shrink in place, so it is rebuilt through a
                            // list without that index.
                            List<VanRequest_v1.CreditCardPaymentType> listCreditcard = VANRequest.CreditCardPayments.ToList();
                            listCreditcard.RemoveAt(crdPmt);
                            VANRequest.CreditCardPayments = listCreditcard.ToArray();
                            // Submit is allowed only while at least one card payment is left.
                            btnSubmit.Enabled = VANRequest.CreditCardPayments.Length > 0;
                        }
                    }

                    // The row leaves the selection list before the grid, so later captures and the
                    // selection count no longer include it.
                    if (GridView.CustomSelectedRows.IndexOf(GridView.Rows[e.RowIndex]) >= 0)
                    {
                        GridView.CustomSelectedRows.Remove(GridView.Rows[e.RowIndex]);
                    }
                    GridView.Rows.Remove(GridView.Rows[e.RowIndex]);
                }
            }
        }

        /// <summary>
        /// Clearing first keeps rows that were already ticked from being added to the list twice.
        /// </summary>
        private void lnkSelectAll_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            GridView.CustomSelectedRows.Clear();

            foreach (DataGridViewRow row in GridView.Rows)
            {
                DataGridViewCheckBoxCell chkCell = (DataGridViewCheckBoxCell)row.Cells["Select"];
                chkCell.Value = true;
                GridView.HighlightRow(row);
                GridView.CustomSelectedRows.Add(row);
            }

            btnCaptureSelected.Enabled = true;
        }

        /// <summary>
        /// Unticks and unhighlights every row and empties the selection list, leaving no row to
        /// capture.
        /// </summary>
        private void lnkSelectNone_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            GridView.CustomSelectedRows.Clear();

            foreach (DataGridViewRow row in GridView.Rows)
            {
                DataGridViewCheckBoxCell chkCell = (DataGridViewCheckBoxCell)row.Cells["Select"];
                chkCell.Value = false;
                GridView.UnHighlightRow(row);
            }

            btnCaptureSelected.Enabled = false;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Cancelled is reported only if nothing has been recorded yet; a result from a wizard
            // or from Submit is kept as it is.
            if (String.IsNullOrEmpty(XMLResponse))
            {
                OnXMLProcessed(XMLResponseResult.Cancelled, "USER CANCELLED");
            }

            Close();
        }

        private void btnCaptureSelected_Click(object sender, EventArgs e)
        {
            if (GridView.CustomSelectedRows.Count > 0)
            {
                // The XML round trip yields a separate object, so narrowing its Payments below
                // leaves ClientRequest untouched.
                Request_v1 request = Request_v1.FromXml(ClientRequest.ToXml());

                List<Request_v1.PaymentType> payments = new List<NorvaRen.Client.Request_v1.PaymentType>();
                // Only the first row in the selection list picks the wizard; any other ticked rows
                // go into the same wizard even if their type differs.
                int tranType = Convert.ToInt32(GridView.CustomSelectedRows[0].Cells["TransactionTypeID"].Value);

                // Payments keep the order of the request, not the order of ticking; each is
                // matched against every selected row by TransactionID.
                foreach (Request_v1.PaymentType payment in request.Payments)
                {
                    String tranID = payment.TransactionBase.TransactionID;

                    foreach (DataGridViewRow row in GridView.CustomSelectedRows)
                    {
                        if (row.Cells["TransactionID"].Value.ToString() == tranID)
                        {
                            payments.Add(payment);
                            break;
                        }
                    }
                }

                request.Payments = payments.ToArray();

                // Each wizard gets the selected payments, is told they come from a multi-payment
                // request and has live processing turned off; its TransactionProcessed event feeds
                // t_TransactionProcessed while the dialog is open, and once it closes its response
                // and result are copied here. The Void case and any type not listed open nothing.
                switch (tranType)
                {
                    case (int)TransactionType.Sale + 10:
                        using (Sale sale = new Sale(request))
                        {
                            sale.CurrentCaptureDevice = CurrentCaptureDevice;
                            sale.ClientRequestHasMultiplePayments = true;
                            sale.AllowLiveTransactionProcessing = false;
                            sale.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            sale.DefaultCountryCode = DefaultCountryCode;
                            sale.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            // ShowDialog blocks until the wizard closes, so the using block
                            // disposes it only after its result has been read.
                            sale.ShowDialog();
                            XMLResponse = sale.XMLResponse;
                            LastXMLResponseResult = sale.LastXMLResponseResult;
                        }

                        break;

                    case (int)TransactionType.Auth + 10:
                        using (Auth auth = new Auth(request))
                        {
                            auth.CurrentCaptureDevice = CurrentCaptureDevice;
                            auth.ClientRequestHasMultiplePayments = true;
                            auth.AllowLiveTransactionProcessing = false;
                            auth.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            auth.DefaultCountryCode = DefaultCountryCode;
                            auth.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            auth.ShowDialog();

                            XMLResponse = auth.XMLResponse;
                            LastXMLResponseResult = auth.LastXMLResponseResult;
                        }

                        break;

                    case (int)TransactionType.CaptureByRef + 10:
                        using (CaptureByReference cBR = new CaptureByReference(request))
                        {
                            cBR.CurrentCaptureDevice = CurrentCaptureDevice;
                            cBR.ClientRequestHasMultiplePayments = true;
                            cBR.AllowLiveTransactionProcessing = false;
                            cBR.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            cBR.DefaultCountryCode = DefaultCountryCode;
                            cBR.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            cBR.ShowDialog();

                            XMLResponse = cBR.XMLResponse;
                            LastXMLResponseResult = cBR.LastXMLResponseResult;
                        }

                        break;

                    case (int)TransactionType.Void + 10:
                        break;

                    case (int)TransactionType.Force + 10:
                        using (Force force = new Force(request))
                        {
                            force.CurrentCaptureDevice = CurrentCaptureDevice;
                            force.ClientRequestHasMultiplePayments = true;
                            force.AllowLiveTransactionProcessing = false;
                            force.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            force.DefaultCountryCode = DefaultCountryCode;
                            force.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            force.ShowDialog();

                            XMLResponse = force.XMLResponse;
                            LastXMLResponseResult = force.LastXMLResponseResult;
                        }

                        break;

                    case (int)TransactionType.CreditByRef + 10:
                        using (CreditByReference cred = new CreditByReference(request))
                        {
                            cred.CurrentCaptureDevice = CurrentCaptureDevice;
                            cred.ClientRequestHasMultiplePayments = true;
                            cred.AllowLiveTransactionProcessing = false;
                            cred.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            cred.DefaultCountryCode = DefaultCountryCode;
                            cred.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            cred.ShowDialog();

                            XMLResponse = cred.XMLResponse;
                            LastXMLResponseResult = cred.LastXMLResponseResult;
                        }

                        break;

                    case (int)TransactionType.Credit + 10:
                        using (Credit forcedCred = new Credit(request))
                        {
                            forcedCred.CurrentCaptureDevice = CurrentCaptureDevice;
                            forcedCred.ClientRequestHasMultiplePayments = true;
                            forcedCred.AllowLiveTransactionProcessing = false;
                            forcedCred.ShowCaptureDevicePromptOnLoad = ShowCaptureDevicePromptOnLoad;
                            forcedCred.DefaultCountryCode = DefaultCountryCode;
                            forcedCred.TransactionProcessed += new d_XMLResponseEventHandler(t_TransactionProcessed);
                            forcedCred.ShowDialog();

                            XMLResponse = forcedCred.XMLResponse;
                            LastXMLResponseResult = forcedCred.LastXMLResponseResult;
                        }

                        break;
                }
            }
        }

        /// <summary>
        /// An empty response changes nothing. Each returned card payment replaces the entry with
        /// the same TransactionID in VANRequest or is appended when no entry has it; if VANRequest
        /// is still null, the response becomes it whole.
        /// </summary>
        private void t_TransactionProcessed(XMLResponseResult result, string response)
        {
            if (response.Length > 0)
            {
                VanRequest_v1 tranResponse = VanRequest_v1.FromXml(response);
                if (VANRequest != null)
                {
                    foreach (var change in tranResponse.CreditCardPayments)
                    {
                        bool foundPayment = false;

                        for (int i = 0; i <= VANRequest.CreditCardPayments.Length - 1; i++)
                        {
                            if (VANRequest.CreditCardPayments[i].TransactionBase.TransactionID == change.TransactionBase.TransactionID)
                            {
                                foundPayment = true;
                                VANRequest.CreditCardPayments[i] = change;
                                break;
                            }
                        }

                        if (!foundPayment)
                        {
                            List<VanRequest_v1.CreditCardPaymentType> listCreditcard = VANRequest.CreditCardPayments.ToList();
                            listCreditcard.Add(change);
                            VANRequest.CreditCardPayments = listCreditcard.ToArray();
                        }
                    }
                }
                else
                {
                    VANRequest = tranResponse;
                }

                // Every row is refreshed, not only the captured ones: a swiped card shows a fixed
                // text, a keyed card keeps its last four digits, so a number ending 1234 shows
                // XXXX-XXXX-XXXX-1234 followed by a space and CardExpirationDate, and rows with no
                // card payment are cleared.
                foreach (DataGridViewRow row in GridView.Rows)
                {
                    bool foundPayment = false;
                    foreach (VanRequest_v1.CreditCardPaymentType payment in VANRequest.CreditCardPayments)
                    {
                        if (row.Cells["TransactionID"].Value.ToString() == payment.TransactionBase.TransactionID)
                        {
                            foundPayment = true;

                            if (payment.ExternalDevice != null)
                            {
                                row.Cells["Payment"].Value = "XXXX-XXXX Card Swiped";
                            }
                            else
                            {
                                row.Cells["Payment"].Value = "XXXX-XXXX-XXXX-" + payment.CardNumber.Substring(payment.CardNumber.Length - 4) + " " + payment.CardExpirationDate;
                            }

                            break;
                        }
                    }

                    if (!foundPayment)
                    {
                        row.Cells["Payment"].Value = "";
                    }
                }

                // After each processed response all ticks and highlights are reset, so the next
                // capture starts from an empty selection.
                GridView.CustomSelectedRows.Clear();

                foreach (DataGridViewRow row in GridView.Rows)
                {
                    row.Cells["Select"].Value = false;
                    GridView.UnHighlightRow(row);
                }

                btnCaptureSelected.Enabled = false;

                // Submit follows the card payment count, so it stays off while no card payment has
                // been captured.
                if (VANRequest.CreditCardPayments.Length > 0)
                {
                    btnSubmit.Enabled = true;
                }
                else
                {
                    btnSubmit.Enabled = false;
                }
            }
        }

        private void btnSubmit_Click(object sender, EventArgs e)
        {
            // Disabling Submit blocks a second send while the first is in flight; the delegate's
            // BeginInvoke runs ProcessTransaction on a pool thread and calls
            // ProcessTransactionEnded on that thread when it returns.
            btnSubmit.Enabled = false;
            ProgressBar.Visible = true;
            ProgressBar.Refresh();

            MethodInvoker del = new MethodInvoker(ProcessTransaction);
            AsyncCallback cb = new AsyncCallback(ProcessTransactionEnded);
            del.BeginInvoke(cb, null);
        }

        protected void ProcessTransaction()
        {
            try
            {
                using (BrimeVia.Libraries.wsVan.wsVan wsVan = new BrimeVia.Libraries.wsVan.wsVan())
                {
                    // 30000 ms, so a gateway that does not answer within 30 seconds lands in the
                    // catch below.
                    wsVan.Timeout = 30000;
                    XMLResponse = wsVan.ProcessRequest(VANRequest.ToXml());
                    // The reply is URL-decoded before VanResponse_v1 parses it.
                    XMLResponse = System.Web.HttpUtility.UrlDecode(XMLResponse);
                }

                VanResponse_v1 response = VanResponse_v1.FromXml(XMLResponse);
                LastXMLResponseResult = BaseTransactionWizard.GetXMLResponseResult(response);
                // The prompt opens only when the response suggests some transactions may need
                // voiding; its outcome is passed on through voidPrompt_VoidProcessed.
                using (VoidTransactionPrompt voidPrompt = new VoidTransactionPrompt(response, VANRequest, ClientRequest))
                {
                    if (voidPrompt.TransactionsMayNeedVoiding())
                    {
                        voidPrompt.VoidProcessed += new d_XMLResponseEventHandler(voidPrompt_VoidProcessed);

                        voidPrompt.ShowDialog();
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, from the call, the timeout or parsing, is logged with its full text
                // and reported as a non-responsive gateway.
                BrimeVia.Libraries.Logging.Trace.Write("Request failed: " + ex.ToString());
                OnXMLProcessed(XMLResponseResult.XMLRequestNonResponsive, "NO RESPONSE FROM GATEWAY");
            }

            // The prompt gave this pool thread a Windows Forms context; it is cleared, or the
            // pool's later work would post to a thread whose message loop has ended.
            System.Threading.SynchronizationContext.SetSynchronizationContext(null);
        }

        /// <summary>
        /// Passes the void prompt's result and response on to OnXMLProcessed unchanged.
        /// </summary>
        void voidPrompt_VoidProcessed(XMLResponseResult result, string response)
        {
            OnXMLProcessed(result, response);
        }

        protected void ProcessTransactionEnded(IAsyncResult ar)
        {
            System.Runtime.Remoting.Messaging.AsyncResult result = (System.Runtime.Remoting.Messaging.AsyncResult)ar;

            MethodInvoker del = (MethodInvoker)result.AsyncDelegate;

            // EndInvoke completes the call started in btnSubmit_Click and would raise any
            // exception that escaped ProcessTransaction.
            del.EndInvoke(ar);

            MethodInvoker invoker = new MethodInvoker(UpdateUIAfterTransaction);

            // This callback runs on the pool thread, so the UI update is posted to the form's
            // thread with Control.BeginInvoke.
            this.BeginInvoke(invoker);
        }

        private void UpdateUIAfterTransaction()
        {
            ProgressBar.Visible = false;
            // ProcessTransaction has stored the gateway's outcome (or the void's, or the failure)
            // with its response; the form closes.
            Close();
        }
    }
}
