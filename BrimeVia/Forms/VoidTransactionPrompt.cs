/*
 * Builds a dialog in code from a gateway reply. It keeps the payments whose ResponseIndicator is
 * "A" and lists each one with the AVS and CVV descriptions of its reply. It also sets a flag that
 * callers can read through TransactionsMayNeedVoiding. Void Approved sends one request that voids
 * every listed payment, waits for it in the background, raises VoidProcessed with the gateway's
 * reply and closes. Keep only carries the Cancel result and sends nothing. The request that was
 * sent is kept so that each void can reuse its application profile and the merchant of the
 * matching payment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;
using BrimeVia.Libraries;
using NorvaRen.Client;
using NorvaRen.VAN;

namespace BrimeVia.Forms
{
    /// <summary>
    /// Lists the approved payments of a gateway reply when others were not approved or an approval's
    /// AVS or CVV check did not match, and voids the approved ones if the operator asks.
    /// </summary>
    public class VoidTransactionPrompt : Form
    {
        public event d_XMLResponseEventHandler VoidProcessed;

        VanRequest_v1 f_request;
        /// <summary>
        /// Holds only approved payments. The rows, the flag and the voids are all built from this
        /// list, so they always agree.
        /// </summary>
        List<Response_v1.PaymentResponseType> f_approved;
        bool f_mayNeedVoiding;

        public VoidTransactionPrompt(VanResponse_v1 response, VanRequest_v1 request, Request_v1 clientRequest)
        {
            f_request = request;
            // A reply without payment responses gives an empty array, so the list shows no rows
            // and the flag stays false.
            Response_v1.PaymentResponseType[] all = response.Response.PaymentResponses ?? new Response_v1.PaymentResponseType[0];
            // Payments that carry no Response object are dropped here rather than failing the
            // comparison.
            f_approved = all.Where(p => p.Response != null && p.Response.ResponseIndicator == "A").ToList();

            ListView list = new ListView { View = View.Details, FullRowSelect = true, Dock = DockStyle.Fill };
            foreach (string c in new[] { "Reference", "Amount", "Card", "Reason" }) list.Columns.Add(c, c == "Reason" ? 330 : 80);
            foreach (Response_v1.PaymentResponseType p in f_approved)
            {
                Response_v1.TransactionResponseType t = p.TransactionResponse;
                // The reason joins both descriptions and, when fewer payments were approved than
                // returned, a note. For example, with 3 replies and 2 approvals, both rows get the
                // note. Trim removes the joining spaces, so the reason is empty only when both
                // descriptions are empty and every payment was approved.
                string reason = (Transactions.GetAVSCodeDescription(t.AVSResult) + " " + Transactions.GetCVVCodeDescription(t.CVVResult)
                    + (f_approved.Count < all.Length ? " Other payments were not approved." : "")).Trim();
                // Once any row has a reason, the flag is true and no later row can clear it.
                f_mayNeedVoiding |= reason.Length > 0;
                list.Items.Add(new ListViewItem(new[] { t.Reference1, t.Amount.ToString("f2"), t.Last4, reason }));
            }

            Button btnVoid = new Button { Text = "Void Approved", Width = 110 };
            Button btnKeep = new Button { Text = "Keep", DialogResult = DialogResult.Cancel };
            btnVoid.Click += new EventHandler(btnVoid_Click);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            // Right-to-left flow puts the first control added, Keep, at the right edge and Void
            // Approved to its left.
            buttons.Controls.AddRange(new Control[] { btnKeep, btnVoid });

            Text = "Void Approved Payments?";
            ClientSize = new System.Drawing.Size(600, 220);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            TopMost = true;
            CancelButton = btnKeep;
            // Docking is laid out from the last-added control back to the first. The label and the
            // buttons therefore take their edges before the list, which was added first, fills
            // what remains. Reordering these adds lets the list cover them.
            Controls.Add(list);
            Controls.Add(buttons);
            Controls.Add(new Label { Dock = DockStyle.Top, Height = 36, Text = "These payments were approved, but other payments were not approved or the address or card code did not match. Void them?" });
        }

        public bool TransactionsMayNeedVoiding()
        {
            return f_mayNeedVoiding;
        }

        /// <summary>
        /// Sends one void (type 4) per approved payment by its VANReference, in one request.
        /// </summary>
        private void btnVoid_Click(object sender, EventArgs e)
        {
            VanRequest_v1 voids = new VanRequest_v1();
            voids.ApplicationProfile = f_request.ApplicationProfile;
            // Each void takes the merchant from the sent payment with the same TransactionID.
            // First throws if no payment matches, and with duplicate IDs it takes the earliest.
            // Type "4" is the Void value of TransactionType.
            voids.CreditCardPayments = f_approved.Select(p => new VanRequest_v1.CreditCardPaymentType
            {
                Merchant = f_request.CreditCardPayments.First(c => c.TransactionBase.TransactionID == p.TransactionResponse.TransactionID).Merchant,
                TransactionBase = new Request_v1.TransactionBaseType { TransactionID = p.TransactionResponse.TransactionID, TransactionType = "4", Reference1 = p.TransactionResponse.Reference1, Amount = p.TransactionResponse.Amount, VANReference = p.TransactionResponse.VANReference }
            }).ToArray();

            // The call runs off this dialog's thread, which keeps handling its messages meanwhile.
            string reply = null;
            Exception error = BaseTransactionWizard.RunInBackground(delegate() { reply = BaseTransactionWizard.SendToGateway(voids); }, true);
            // A failed send is rethrown on this thread, so VoidProcessed is not raised and the
            // dialog stays open.
            if (error != null) throw error;
            // The event carries the raw reply whether or not the gateway approved each void.
            if (VoidProcessed != null) VoidProcessed(XMLResponseResult.XMLRequestVoided, reply);
            Close();
        }
    }
}
