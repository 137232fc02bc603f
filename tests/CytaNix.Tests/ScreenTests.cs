/*
 * Drives the bankcard screens and the vault screen in this process and checks what they send and
 * reply. Open sets the country code when the form has that property, shows the form and pumps
 * messages. Set writes control texts from name/text pairs. Click presses buttons while Ui.Answer
 * answers every message box with OK, then joins the box texts with "|", so "" means no box
 * appeared. The referenced-transaction tests first send an original payment through the running
 * program with fx.Send, then open a screen on the returned reference.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.TransactionForms;
using BrimeVia.Forms;
using NorvaRen.Client;
using Xunit;

// The card screens (11, 12, 13, 15, 16, 17) and the vault screen, driven in this process against the gateway stand-in.
[Collection("Program")]
public class ScreenTests
{
    /// <summary>
    /// These same credentials are passed to GetVaultData to read back what the vault stored.
    /// </summary>
    const string Merchant = "<Merchant><MerchantID>123456</MerchantID><MerchantKey>KEY123</MerchantKey></Merchant>";
    /// <summary>
    /// A two-digit year one ahead, for example "26" during 2025, so it is always a valid expiry
    /// year.
    /// </summary>
    static readonly string NL = Environment.NewLine, NextYear = (DateTime.Now.Year % 100 + 1).ToString("00");
    readonly ProgramFixture fx;

    public ScreenTests(ProgramFixture fixture) { fx = fixture; Ui.Settle(); }

    /// <summary>
    /// Builds a one-payment KEYED request. tb is placed inside TransactionBase, and rest follows it
    /// inside PaymentType.
    /// </summary>
    static string Pay(int type, string tb, string rest) =>
        "<Request_v1><Application><ApplicationID>KEYED</ApplicationID></Application><Payments><PaymentType>" + Merchant
        + "<TransactionBase><TransactionID>T" + type + "</TransactionID><TransactionType>" + type + "</TransactionType><Amount>10.00</Amount>" + tb + "</TransactionBase>"
        + rest + "</PaymentType></Payments></Request_v1>";

    const string BillTo = "<Customer><Name><FirstName>Jane</FirstName><LastName>Doe</LastName></Name><Address><AddressLine1>1 Main St</AddressLine1>"
        + "<City>Springfield</City><State>IL</State><ZipCode>62701</ZipCode><Country>US</Country><Telephone>555-1234</Telephone></Address></Customer>";

    static T Open<T>(T f) where T : Form
    {
        // The ?. skips forms that have no DefaultCountryCode property.
        f.GetType().GetProperty("DefaultCountryCode")?.SetValue(f, "US");
        ((BaseDisplayForm)(object)f).ThirdPartyLogoByteArray = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAgAAAAICAIAAABLbSncAAAAD0lEQVR42mP4jwMwDC0JALoev0GJ6La7AAAAAElFTkSuQmCC");
        f.Show();
        Application.DoEvents();
        return f;
    }

    static Control C(Form f, string name) => Ui.Get<Control>(f, name);

    static void Set(Form f, params string[] nameText)
    {
        // Reads the array as name/text pairs, so it must have an even length.
        for (int i = 0; i < nameText.Length; i += 2) C(f, nameText[i]).Text = nameText[i + 1];
    }

    static string Click(Form f, params string[] buttons) => string.Join("|", Ui.Answer(DialogResult.OK, () => { foreach (string b in buttons) ((Button)C(f, b)).PerformClick(); }));

    static void Year(Form f, string yy)
    {
        var y = Ui.Get<BrimeVia.BaseControls.ComboBoxWExpirationYear>(f, "ddlExpirationYear");
        // Past years such as "20" are not listed, so one is added at the top before it is
        // selected.
        if (!y.Items.Contains(yy)) y.AddYearAtTop(yy);
        y.SelectedItem = yy;
    }

    [Theory, InlineData("Sale", 11), InlineData("Auth", 12), InlineData("Force", 15), InlineData("Credit", 17)]
    public void KeyedCardIsSubmitted(string form, int type)
    {
        // The form type is found by name in the CytaNix assembly, and the constructor pre-fills
        // the billing fields from BillTo.
        var f = Open((BaseBankcardWizard)Activator.CreateInstance(Type.GetType("BrimeVia.Forms." + form + ", CytaNix"), Request_v1.FromXml(Pay(type, "", BillTo))));
        Assert.Equal(new[] { "10.00", "10.00", "Jane Doe", "Springfield" }, new[] { C(f, "txtSubtotal").Text, C(f, "txtTotal").Text, C(f, "txtBillingFirstName").Text, C(f, "txtBillingCity").Text });
        // Shipping 2.50 is added to the 10.00 subtotal, which gives the 12.5 amount asserted in
        // the reply.
        Set(f, "txtCardNumber", "4111 1111 1111 1111", "txtCVV", "123", "txtShipping", "2.50");
        Assert.Equal("", Click(f, "btnNext", "btnSubmit"));
        Assert.Equal(XMLResponseResult.Approved, f.LastXMLResponseResult);
        // (?s) lets .* match across line breaks in the response XML.
        Assert.Matches("(?s)<ResponseIndicator>A</ResponseIndicator>.*<Amount>12.5</Amount>", f.XMLResponse);
        // After an approved submit the form disposes itself.
        Assert.True(f.IsDisposed);
    }

    [Fact]
    public void KeyedEntryIsChecked()
    {
        var f = Open(new Sale(Request_v1.FromXml(Pay(11, "", BillTo))));
        string head = "The following Payment Information fields have problems:" + NL + NL;
        Set(f, "txtCardNumber", "4111", "txtCVV", "12", "txtSubtotal", "0");
        // A 4-digit number, a 2-digit CVV and a zero subtotal are each listed under the common
        // heading.
        Assert.Equal(head + "Card number" + NL + "CVV" + NL + "Total Must be Greater than 0" + NL, Click(f, "btnNext"));
        Set(f, "txtCardNumber", "4111111111111112", "txtCVV", "12345", "txtSubtotal", "10");
        // A full-length number that fails the check is "not valid", and a 5-digit CVV is also
        // rejected.
        Assert.Equal(head + "Card number is not valid" + NL + "CVV" + NL, Click(f, "btnNext"));
        // An empty CVV is not listed, so CVV is optional here.
        Set(f, "txtCardNumber", "4111111111111111", "txtCVV", "");
        Year(f, "20");
        Assert.Equal(head + "Expiration date" + NL, Click(f, "btnNext"));
        Year(f, NextYear);
        Assert.Equal("", Click(f, "btnNext"));
        // With country AF, State is listed as a problem. A name of one space counts as missing,
        // and "a--b" fails as an email.
        Ui.Get<ComboBox>(f, "ddlBillingCountry").SelectedValue = "AF";
        Set(f, "txtBillingFirstName", " ", "txtBillingAddress", "", "txtBillingCity", "", "txtBillingZip", "", "txtBillingPhone", "", "txtBillingEmail", "a--b");
        Assert.Equal("The following Bill To fields have problems:" + NL + NL + "Name" + NL + "Address" + NL + "City" + NL + "State" + NL + "Zip Code" + NL + "Telephone" + NL + "Email" + NL, Click(f, "btnSubmit"));
        // The submit was refused, so no response was produced.
        Assert.Null(f.XMLResponse);
        f.Close();
    }

    // With a comma for the decimal point, the amounts written to the boxes are read back alike.
    [Fact]
    public void AmountsFollowTheMachineLocale()
    {
        var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        // de-DE uses a comma as the decimal point. "2,50" is read as 2.5 and the total shows as
        // 12,50, yet the request still carries 12.5.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
        try
        {
            var f = Open(new Sale(Request_v1.FromXml(Pay(11, "", BillTo))));
            Set(f, "txtCardNumber", "4111111111111111", "txtShipping", "2,50");
            Assert.Equal(new[] { "10,00", "12,50" }, new[] { C(f, "txtSubtotal").Text, C(f, "txtTotal").Text });
            Assert.Equal("", Click(f, "btnNext", "btnSubmit"));
            Assert.Contains("<Amount>12.5</Amount>", f.XMLResponse);
        }
        finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
    }

    // A disabled button keeps its grey look when its role or length is set.
    [Fact]
    public void DisabledButtonStaysGrey()
    {
        // The button is created disabled and then marked primary. Changing its length afterwards
        // must not restore the enabled colour.
        var b = new BrimeVia.BaseControls.Button { Enabled = false, IsPrimaryButton = true };
        Assert.Equal((System.Drawing.Color.Gray, Cursors.Default), (b.ForeColor, b.Cursor));
        b.SelectedButtonLength = BrimeVia.BaseControls.Button.ButtonLength.Long;
        Assert.Equal((System.Drawing.Color.Gray, Cursors.Default), (b.ForeColor, b.Cursor));
    }

    [Fact]
    public void CancelGivesUserCanceled()
    {
        var f = Open(new Credit(Request_v1.FromXml(Pay(17, "", ""))));
        Click(f, "btnCancel");
        Assert.Equal("USER CANCELED", f.XMLResponse);
        Assert.Equal(XMLResponseResult.TransactionCanceled, f.LastXMLResponseResult);
    }

    [Theory, InlineData("CaptureByReference", 13), InlineData("CreditByReference", 16)]
    public void ReferencedTransactionIsShownLockedAndSubmitted(string form, int type)
    {
        // An original payment is sent through the running program with the order ID ORD7, billing
        // details and a vault GUID. Its type is 2 for the capture test and 1 for the credit test.
        string sale = fx.Send(Pay(type == 13 ? 2 : 1, "<Reference1>ORD7</Reference1>", BillTo + "<VaultStorage><GUID>6f1c2a7e-3b4d-4e5f-8a9b-0c1d2e3f4a5b</GUID></VaultStorage>")).GetResponseText();
        string reference = Regex.Match(sale, "<VANReference>(.*?)</VANReference>").Groups[1].Value;
        var f = (BaseBankcardWizard)Activator.CreateInstance(Type.GetType("BrimeVia.Forms." + form + ", CytaNix"), Request_v1.FromXml(Pay(type, "<VANReference>" + reference + "</VANReference>", "")));
        // The screen is set to fetch the original by its reference, with no swipe prompt, before
        // it is shown.
        f.RequiresTransactionDataDownload = true;
        f.IgnoreAutoSwipe = true;
        Open(f);
        Assert.Equal(new[] { "ORD7", "Jane Doe", "10.00" }, new[] { C(f, "txtOrderID").Text, C(f, "txtBillingFirstName").Text, C(f, "txtTotal").Text });
        Assert.Contains("1111", C(f, "txtCardNumber").Text);
        // Card, order and billing boxes come locked from the original. Only the tax box stays
        // editable, and 1.00 tax raises the 10.00 total to 11.
        Assert.False(C(f, "txtCardNumber").Enabled || C(f, "txtOrderID").Enabled || C(f, "txtBillingCity").Enabled);
        Assert.True(C(f, "txtTax").Enabled);
        Set(f, "txtTax", "1.00");
        Assert.Equal("", Click(f, "btnSubmit"));
        Assert.Equal(XMLResponseResult.Approved, f.LastXMLResponseResult);
        Assert.Contains("<Amount>11</Amount>", f.XMLResponse);
    }

    /// <summary>
    /// Builds a vault request for the given service and GUID and opens the screen on it.
    /// </summary>
    static VaultOperation Vault(string service, string guid) => Open(new VaultOperation(Request_v1.FromXml("<Request_v1><Application><ApplicationID>KEYED</ApplicationID></Application><VaultOperation>"
        + Merchant + "<VaultStorage><GUID>" + guid + "</GUID><Service>" + service + "</Service></VaultStorage></VaultOperation></Request_v1>")));

    [Fact]
    public void VaultCardIsCreatedUpdatedAndRetrieved()
    {
        var f = Vault("CREATE", "");
        Assert.Equal("", C(f, "txtCardNumber").Text);
        string head = "The following fields have problems:" + NL + NL;
        Set(f, "txtCardNumber", "4111111111111112");
        Assert.Equal(head + "Card number is not valid" + NL, Click(f, "btnSubmit"));
        // Dashes in the number are accepted; only the past year is reported.
        Set(f, "txtCardNumber", "4111-1111-1111-1111");
        Year(f, "20");
        Assert.Equal(head + "Expiration date" + NL, Click(f, "btnSubmit"));
        Year(f, NextYear);
        Ui.Get<ComboBox>(f, "ddlExpirationMonth").SelectedItem = "07";
        Assert.Equal("", Click(f, "btnSubmit"));
        Assert.Equal(XMLResponseResult.Approved, f.LastXMLResponseResult);
        string guid = Regex.Match(f.XMLResponse, "<GUID>(.+?)</GUID>").Groups[1].Value;
        // GetVaultData returns number|MMYY, for example "4111111111111111|0726" when NextYear is
        // "26".
        Assert.Equal("4111111111111111|07" + NextYear, BrimeVia.Libraries.Transactions.GetVaultData("123456", "KEY123", guid));

        f = Vault("UPDATE", guid);
        // UPDATE loads the stored number unmasked and editable.
        Assert.True(C(f, "txtCardNumber").Enabled);
        Assert.Equal("4111111111111111", C(f, "txtCardNumber").Text);
        Ui.Get<ComboBox>(f, "ddlExpirationMonth").SelectedItem = "03";
        Assert.Equal("", Click(f, "btnSubmit"));
        Assert.Equal(XMLResponseResult.Approved, f.LastXMLResponseResult);
        Assert.Equal("4111111111111111|03" + NextYear, BrimeVia.Libraries.Transactions.GetVaultData("123456", "KEY123", guid));

        // A create on a stored card shows it masked; a new expiry alone is checked and sent with the stored number.
        f = Vault("CREATE", guid);
        // A CREATE on an existing GUID shows the card masked. The reply carries its own GUID,
        // which is read back below.
        Assert.Equal("XXXX-XXXX-XXXX-1111", C(f, "txtCardNumber").Text);
        Ui.Get<ComboBox>(f, "ddlExpirationMonth").SelectedItem = "05";
        Assert.Equal("", Click(f, "btnSubmit"));
        Assert.Equal("4111111111111111|05" + NextYear, BrimeVia.Libraries.Transactions.GetVaultData("123456", "KEY123", Regex.Match(f.XMLResponse, "<GUID>(.+?)</GUID>").Groups[1].Value));

        f = Vault("RETRIEVE", guid);
        Assert.Equal("4111111111111111", C(f, "txtCardNumber").Text);
        // RETRIEVE only displays the card and hides Submit.
        Assert.False(C(f, "btnSubmit").Visible);
        f.Close();

        // For both services the response is already USER CANCELED right after the screen opens
        // with the GUID below, without any click.
        foreach (string service in new[] { "UPDATE", "RETRIEVE" })
        {
            f = Vault(service, "00000000-0000-0000-0000-000000000000");
            Assert.Equal("USER CANCELED", f.XMLResponse);
        }
    }
}
