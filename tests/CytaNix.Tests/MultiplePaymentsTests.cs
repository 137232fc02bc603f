/*
 * Drives the several-payments screen in this process. A request with two sales and an auth fills
 * the grid, and rows are selected through private handlers. Capture fills the bankcard wizard
 * opened for the checked rows. Submit sends the captured rows to the gateway URL held in the
 * library settings. Timers act as the user inside modal loops: Capture's timer fills the wizard,
 * another presses the void prompt's button, and Ui.Answer answers message boxes. Each test opens
 * its own screen and reads XMLResponse and LastXMLResponseResult.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;
using BrimeVia.Forms;
using NorvaRen.Client;
using NorvaRen.VAN;
using Xunit;
using Grid = BrimeVia.BaseControls.DataGridView;

// The several-payments screen, driven in this process against the gateway stand-in.
[Collection("Program")]
public class MultiplePaymentsTests
{
    /// <summary>
    /// {0} numbers both the transaction ID and the reference, {1} is the type (the grid shows 11 as
    /// Sale and 12 as Auth), and {2} is the amount.
    /// </summary>
    const string Pay = "<PaymentType><Merchant><MerchantID>123456</MerchantID><MerchantKey>KEY123</MerchantKey></Merchant><TransactionBase><TransactionID>T{0}</TransactionID><TransactionType>{1}</TransactionType><Reference1>R{0}</Reference1><Amount>{2}</Amount></TransactionBase></PaymentType>";
    /// <summary>
    /// MMYY with month 12 and a year two ahead, for example "1227" during 2025, so the wizard
    /// always accepts it as a future date.
    /// </summary>
    static readonly string Exp = "12" + (DateTime.Now.Year % 100 + 2).ToString("00");

    public MultiplePaymentsTests(ProgramFixture f) { Ui.Settle(); }

    // Two sales and an auth; the third sale's zero amount makes the gateway decline it.
    static MultiplePayments Open()
    {
        var mp = new MultiplePayments(Request_v1.FromXml("<Request_v1><Application><ApplicationID>DEMO</ApplicationID></Application><Payments>"
            + string.Format(Pay, 1, 11, "10.00") + string.Format(Pay, 2, 12, "20.00") + string.Format(Pay, 3, 11, "0.00") + "</Payments></Request_v1>")) { DefaultCountryCode = "US" };
        mp.Show();
        // Pumps messages so the grid is filled before the test reads it.
        Application.DoEvents();
        return mp;
    }

    static void Call(MultiplePayments mp, string name, params object[] args) =>
        typeof(MultiplePayments).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(mp, args);

    /// <summary>
    /// The handler gets a null sender and args built from the named column's index.
    /// </summary>
    static void Click(MultiplePayments mp, string column, int row) =>
        Call(mp, "GridView_CellContentClick", null, new DataGridViewCellEventArgs(Ui.Get<Grid>(mp, "GridView").Columns[column].Index, row));

    static Button Btn(Form f, string name) => Ui.Get<Button>(f, name);

    // Captures the checked rows: a timer types a keyed card and a billing address into the wizard
    // that opens, and submits it. Returns the wizard's type.
    static Type Capture(MultiplePayments mp)
    {
        Type opened = null;
        var t = new Timer { Interval = 300 };
        t.Tick += delegate
        {
            var w = Application.OpenForms.OfType<BaseBankcardWizard>().FirstOrDefault(f => f.Visible);
            if (w == null) return;
            // The timer is stopped first so the wizard is filled only once.
            t.Stop();
            opened = w.GetType();
            Ui.Get<TextBox>(w, "txtCardNumber").Text = "4111111111111111";
            Ui.Get<ComboBox>(w, "ddlExpirationMonth").SelectedItem = Exp.Substring(0, 2);
            Ui.Get<ComboBox>(w, "ddlExpirationYear").SelectedItem = Exp.Substring(2);
            // All five fields get the same digits; the name, address and city accept them as well.
            foreach (var n in new[] { "txtBillingFirstName", "txtBillingAddress", "txtBillingCity", "txtBillingZip", "txtBillingPhone" }) Ui.Get<Control>(w, n).Text = "5555555555";
            Ui.Get<ComboBox>(w, "ddlBillingStates").SelectedIndex = 0;
            Btn(w, "btnSubmit").PerformClick();
        };
        t.Start();
        // The click returns only after the wizard closes, so opened is set by then.
        Btn(mp, "btnCaptureSelected").PerformClick();
        t.Dispose();
        return opened;
    }

    static void Submit(MultiplePayments mp)
    {
        Btn(mp, "btnSubmit").PerformClick();
        // Pumps messages for at most 300 × 50 ms, about 15 s, until the screen disposes itself
        // after the gateway's reply.
        for (int i = 0; i < 300 && !mp.IsDisposed; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
    }

    [Fact]
    public void ListsSelectsAndCapturesThePayments()
    {
        using (var mp = Open())
        {
            var g = Ui.Get<Grid>(mp, "GridView");
            // The Amount column shows 10, not 10.00, and type 12 is shown as Auth.
            Assert.Equal(new[] { "R1 Sale 10", "R2 Auth 20", "R3 Sale 0" }, g.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["Reference"].Value + " " + r.Cells["TransactionType"].Value + " " + r.Cells["Amount"].Value));

            Call(mp, "lnkSelectAll_LinkClicked", null, null);
            Assert.Equal(3, g.CustomSelectedRows.Count);
            Call(mp, "lnkSelectNone_LinkClicked", null, null);
            Assert.Empty(g.CustomSelectedRows);
            Click(mp, "Select", 1);
            Click(mp, "Select", 0);
            // Selected rows are tinted Lavender; unselected ones stay White.
            Assert.Equal(Color.Lavender, g.Rows[1].Cells[1].Style.BackColor);
            Assert.Equal(Color.White, g.Rows[2].Cells[1].Style.BackColor);

            Assert.Equal(typeof(Auth), Capture(mp));
            // Captured rows show the masked number and the expiry, and the unselected row stays
            // empty. Capture also clears the selection.
            Assert.Equal(new[] { "XXXX-XXXX-XXXX-1111 " + Exp, "XXXX-XXXX-XXXX-1111 " + Exp, "" }, g.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["Payment"].Value));
            Assert.Empty(g.CustomSelectedRows);
            Assert.Equal(Color.White, g.Rows[1].Cells[1].Style.BackColor);
            Assert.True(Btn(mp, "btnSubmit").Enabled);
            // With every collected payment removed there is nothing to submit.
            Ui.Answer(DialogResult.Yes, () => { Click(mp, "Remove", 1); Click(mp, "Remove", 0); });
            Assert.False(Btn(mp, "btnSubmit").Enabled);

            Btn(mp, "btnCancel").PerformClick();
            Assert.Equal("USER CANCELLED", mp.XMLResponse);
        }
    }

    [Fact]
    public void RemoveDropsThePaymentAndSubmitSendsTheRest()
    {
        var mp = Open();
        Call(mp, "lnkSelectAll_LinkClicked", null, null);
        Assert.Equal(typeof(Sale), Capture(mp));
        // All three rows were captured. Removing row 2, the zero-amount sale, leaves T1 and T2 in
        // the request.
        Assert.Equal(new[] { "Are you sure you want to remove this payment?" }, Ui.Answer(DialogResult.Yes, () => Click(mp, "Remove", 2)));
        Assert.Equal(2, Ui.Get<Grid>(mp, "GridView").Rows.Count);
        Assert.Equal(new[] { "T1", "T2" }, mp.VANRequest.CreditCardPayments.Select(p => p.TransactionBase.TransactionID));

        Submit(mp);
        Assert.Equal(XMLResponseResult.Approved, mp.LastXMLResponseResult);
        // With the declined payment gone, both remaining payments come back approved.
        Assert.Equal(new[] { "A", "A" }, VanResponse_v1.FromXml(mp.XMLResponse).Response.PaymentResponses.Select(p => p.Response.ResponseIndicator));
    }

    [Fact]
    public void AMixedReplyOffersToVoidTheApprovedPayments()
    {
        var mp = Open();
        Call(mp, "lnkSelectAll_LinkClicked", null, null);
        // All three payments are captured. The zero-amount sale is declined, so the reply mixes
        // approvals with a decline.
        Capture(mp);
        var t = new Timer { Interval = 300 };
        t.Tick += delegate
        {
            var p = Application.OpenForms.OfType<VoidTransactionPrompt>().FirstOrDefault(f => f.Visible);
            if (p == null) return;
            t.Stop();
            // Control.Invoke runs the "Void Approved" click on the prompt's own thread.
            p.Invoke(new MethodInvoker(() => p.Controls.OfType<FlowLayoutPanel>().First().Controls.OfType<Button>().First(b => b.Text == "Void Approved").PerformClick()));
        };
        t.Start();
        Submit(mp);
        t.Dispose();
        Assert.Equal(XMLResponseResult.XMLRequestVoided, mp.LastXMLResponseResult);
        var voids = VanResponse_v1.FromXml(mp.XMLResponse).Response.PaymentResponses;
        Assert.Equal(new[] { "A", "A" }, voids.Select(p => p.Response.ResponseIndicator));
        // The voids cover the two approved payments, with amounts 10 and 20.
        Assert.Equal(new[] { 10.0, 20.0 }, voids.Select(p => p.TransactionResponse.Amount));
    }

    [Fact]
    public void AGatewayThatDoesNotAnswerIsNoResponse()
    {
        var mp = Open();
        Click(mp, "Select", 0);
        Capture(mp);
        var ws = Ui.Settings("BrimeVia.Libraries.Properties.Settings");
        string url = (string)ws["BrimeVia_Libraries_wsVan_wsVan"];
        // Port 1 on loopback refuses the connection. The settings object is shared, so the URL is
        // restored in finally.
        ws["BrimeVia_Libraries_wsVan_wsVan"] = "http://127.0.0.1:1/";
        try { Submit(mp); } finally { ws["BrimeVia_Libraries_wsVan_wsVan"] = url; }
        Assert.Equal((XMLResponseResult.XMLRequestNonResponsive, "NO RESPONSE FROM GATEWAY"), (mp.LastXMLResponseResult, mp.XMLResponse));
    }

    [Fact]
    public void CancelWithNothingSubmittedIsUserCancelled()
    {
        var mp = Open();
        Btn(mp, "btnCancel").PerformClick();
        Assert.Equal("USER CANCELLED", mp.XMLResponse);
        // The text is USER CANCELLED, with two Ls, unlike the single-payment screens' USER
        // CANCELED.
        Assert.Equal(XMLResponseResult.Cancelled, mp.LastXMLResponseResult);
    }
}
