/*
 * Checks the card-reader plug-ins, the Settings screen that chooses one of them, and the Sale
 * screen's swipe flow, all with real forms in this process. The constructor copies the device DLLs
 * from the program's bin folder into a CaptureDevices folder beside the test binary, where both
 * Activator.CreateInstanceFrom and the Settings refresh look for them. Call runs private event
 * handlers and Ui.Get reads private controls. WinForms timers act as the user while a modal
 * dialog's message loop runs. The choices saved through Settings persist between steps, so
 * SettingsChooseTheDeviceAndKeepIt clears the user flag it set before it ends.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BrimeVia.BaseForms;
using BrimeVia.BaseForms.DeviceCaptureForms;
using BrimeVia.Forms;
using DeviceCL;
using NorvaRen.Client;
using Xunit;

// The card readers, the Settings screen that picks one, and the card screens' swipe.
[Collection("Program")]
public class DeviceTests
{
    /// <summary>
    /// Track 1 and then track 2 of one card. The asserts expect the masked number XXXXXXXXXXXX1111
    /// and the YYMM expiry 2709, which the screen shows as month 09 and year 27. A single Replace
    /// on the number or on "2709" changes both tracks at once.
    /// </summary>
    const string Track = "%B4111111111111111^DOE/JOHN^2709101?;4111111111111111=2709101?";
    /// <summary>
    /// The {0} placeholder is the ApplicationID. SetApplicationDefaults uses it to choose the
    /// profile defaults (DEMO or KEYED).
    /// </summary>
    const string Req = "<Request_v1><Application><ApplicationID>{0}</ApplicationID></Application><Payments><PaymentType><Merchant><MerchantID>123456</MerchantID><MerchantKey>KEY123</MerchantKey></Merchant><TransactionBase><TransactionID>T1001</TransactionID><TransactionType>11</TransactionType><Amount>10.00</Amount></TransactionBase></PaymentType></Payments></Request_v1>";
    /// <summary>
    /// The path is built by plain concatenation, so it depends on BaseDirectory ending with a
    /// separator.
    /// </summary>
    static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory + "CaptureDevices/";
    // The devices sit beside the running program; in this process that is the test's folder.
    public DeviceTests(ProgramFixture f)
    {
        Ui.Settle();
        // A DLL is copied only when it is missing here or older than the one in bin, so the
        // constructor, which runs before every test, does not recopy unchanged files.
        Directory.CreateDirectory(Dir);
        foreach (string d in Directory.GetFiles(ProgramFixture.Bin + "CaptureDevices", "*.dll"))
            if (!File.Exists(Dir + Path.GetFileName(d)) || File.GetLastWriteTimeUtc(d) > File.GetLastWriteTimeUtc(Dir + Path.GetFileName(d))) File.Copy(d, Dir + Path.GetFileName(d), true);
    }

    // Runs a form's own handler, as its control would.
    static void Call(object o, string m, params object[] a)
    {
        Type t = o.GetType();
        while (t.GetMethod(m, BindingFlags.Instance | BindingFlags.NonPublic) == null) t = t.BaseType;
        t.GetMethod(m, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, a);
    }

    // OK/Cancel on Settings after choosing a device (null: none) and the auto-swipe option.
    static List<object> Settings(string device, bool auto, bool ok)
    {
        // Collects the event payloads in the order they fire: device ID (or null), then the prompt
        // flag, then the user-settings flag. An empty list means Cancel fired nothing.
        var got = new List<object>();
        using (var s = new ApplicationSettings())
        {
            s.CaptureDeviceSet += d => got.Add(d?.DeviceID());
            s.ShowCaptureDeviceSet += b => got.Add(b);
            s.UserSettingsSet += b => got.Add(b);
            s.Show();
            var lst = Ui.Get<CheckedListBox>(s, "lstSupportedDevices");
            // The refresh rescans the DLL folder. The next assert expects exactly two devices, so
            // any DLL that is not a device must be skipped.
            Call(s, "lnkRefreshDevices_LinkClicked", null, null);
            Assert.Equal(new[] { "0 - Magensa", "1 - Clear Text Card Reader" }, lst.Items.Cast<string>().OrderBy(x => x));
            // OrderBy on a bool puts false before true, so the wanted device is checked last. The
            // assert below shows that only it stays checked. With a null device both items are
            // checked and the last one is unchecked on the next line.
            foreach (string i in lst.Items.Cast<string>().OrderBy(x => x == device)) lst.SetItemChecked(lst.Items.IndexOf(i), true);
            if (device == null) lst.SetItemChecked(lst.CheckedIndices[0], false);
            Assert.Equal(device == null ? new object[0] : new[] { device }, lst.CheckedItems.Cast<object>());
            Ui.Get<CheckBox>(s, "chkShowCaptureDevicePrompt").Checked = auto;
            Ui.Get<Button>(s, ok ? "btnOk" : "btnCancel").PerformClick();
        }
        // Reload re-reads the saved values, so the next ApplicationSettings sees what OK stored.
        Ui.Settings("BrimeVia.Forms.Properties.Settings").Reload();
        return got;
    }

    [Fact]
    public void SettingsChooseTheDeviceAndKeepIt()
    {
        // A DLL that is no device (here a copy of a library) is skipped; the rest still load.
        File.Copy(typeof(Request_v1).Assembly.Location, Dir + "Support.dll", true);
        try
        {
            // OK with device 1 and auto-swipe fires "1", true for the prompt, and true for the
            // user-set flag.
            Assert.Equal(new object[] { "1", true, true }, Settings("1 - Clear Text Card Reader", true, true));
            using (var d = new ApplicationSettings()) { d.Show(); Assert.True(Ui.Get<CheckBox>(d, "chkShowCaptureDevicePrompt").Checked); }
        }
        finally { File.Delete(Dir + "Support.dll"); }
        // Cancel fires no events and leaves the earlier choice in place, as the following assert
        // shows.
        Assert.Empty(Settings("0 - Magensa", false, false));
        var s = new ApplicationSettings();
        Assert.Equal(new object[] { "BrimeVia.CaptureDevices.Device1.dll", "1", true, true },
            new object[] { s.CurrentCaptureDeviceFilePath, s.CurrentCaptureDevice.DeviceID(), s.ShowCaptureDevicePromptOnLoad, s.SettingsHaveBeenSetByUser });
        // Choosing no device reports a null ID and clears the file path to "".
        Assert.Equal(new object[] { null, false, true }, Settings(null, false, true));
        Assert.Equal("", s.CurrentCaptureDeviceFilePath);
        Assert.Null(s.CurrentCaptureDevice);
        // OK earlier set this persisted flag to true; it is reset here.
        s.SettingsHaveBeenSetByUser = false;
    }

    // A Sale screen with the device; the reader types the track into the capture dialog (null:
    // Cancel). Gives the screen, the message boxes' texts and the request built.
    static (Sale, List<string>, string) Swipe(int device, string track, bool auto, bool live, Action<Sale> shown)
    {
        var s = new Sale(Request_v1.FromXml(string.Format(Req, "DEMO"))) { ShowCaptureDevicePromptOnLoad = auto, AllowLiveTransactionProcessing = live };
        // A device of -1 leaves the screen without a reader.
        if (device >= 0) s.CurrentCaptureDevice = (IDevice)Activator.CreateInstanceFrom(Dir + "BrimeVia.CaptureDevices.Device" + device + ".dll", "BrimeVia.CaptureDevices.Device" + device).Unwrap();
        string sent = null;
        // This stays null unless a transaction is actually processed.
        s.TransactionProcessed += (r, x) => sent = x;
        s.Shown += (o, e) => shown(s);
        var t = new Timer { Interval = 100 };
        t.Tick += delegate
        {
            // The tick runs inside ShowDialog's loop. It acts only on a capture dialog that is
            // visible and still waiting for a result. Each character goes through the dialog's
            // private KeyPress handler, and Enter finishes the read.
            var c = Application.OpenForms.OfType<CaptureGeneralDevice>().FirstOrDefault(f => f.Visible && f.DialogResult == DialogResult.None);
            if (c == null) return;
            if (track == null) { c.DialogResult = DialogResult.Cancel; return; }
            foreach (char k in track) Call(c, "txtData_KeyPress", null, new KeyPressEventArgs(k));
            Call(c, "txtData_KeyDown", null, new KeyEventArgs(Keys.Enter));
        };
        t.Start();
        // Every message box is answered with Cancel and its text recorded. ShowDialog returns once
        // the screen closes, either after a successful submit or through the shown callback's
        // Close.
        try { return (s, Ui.Answer(DialogResult.Cancel, () => s.ShowDialog()), sent); } finally { t.Dispose(); }
    }

    static void Click(Sale s) => Ui.Get<Button>(s, "btnSwipeCard").PerformClick();
    /// <summary>
    /// An enabled card-number box means keyed entry is open.
    /// </summary>
    static bool Open(Sale s) => Ui.Get<TextBox>(s, "txtCardNumber").Enabled;

    [Fact]
    public void SwipeFillsLocksAndSubmits()
    {
        var (s, boxes, sent) = Swipe(1, Track, false, false, Click);
        // After the swipe, the number is masked, the expiry comes from YYMM 2709, and the name
        // comes from track 1. The card and billing boxes are locked, and the link offers Edit.
        Assert.Equal(new object[] { "XXXXXXXXXXXX1111", "09", "27", "DOE/JOHN", false, false, "Edit" }, new object[] { Ui.Get<TextBox>(s, "txtCardNumber").Text,
            Ui.Get<ComboBox>(s, "ddlExpirationMonth").SelectedItem, Ui.Get<ComboBox>(s, "ddlExpirationYear").SelectedItem, Ui.Get<TextBox>(s, "txtBillingFirstName").Text, Open(s),
            Ui.Get<TextBox>(s, "txtBillingCity").Enabled, Ui.Get<LinkLabel>(s, "lnkEditPayInfo").Text });
        // Each line of the sent XML is trimmed and the lines are joined, so indentation does not
        // matter. The raw track and the device ID are sent.
        Assert.Contains("<ExternalDevice><Data>" + Track + "</Data><DeviceID>1</DeviceID></ExternalDevice>", string.Concat(sent.Split('\n').Select(l => l.Trim())));
        Assert.Equal(XMLResponseResult.Approved, Swipe(0, Track, false, true, Click).Item1.LastXMLResponseResult);
        // Changing the last digit of the number in both tracks makes the gateway decline.
        Assert.Equal(XMLResponseResult.Declined, Swipe(0, Track.Replace("4111111111111111", "4111111111111112"), false, true, Click).Item1.LastXMLResponseResult);
        // An expired card stays on the screen; Edit unlocks it for keyed entry.
        bool locked = true;
        (s, boxes, sent) = Swipe(0, Track.Replace("2709", "2001"), false, true, x => { Click(x); locked = !Open(x); Call(x, "lnkEditPayInfo_LinkClicked", null, null); x.Close(); });
        // The message box names the expiration date, and no request is sent.
        Assert.True(locked && Open(s) && boxes[0].Contains("Expiration date") && sent == null);
    }

    // Before any swipe the devices give nothing; a swipe of track 1 alone gives its YYMM.
    [Fact]
    public void DevicesReadTrackOneAlone()
    {
        foreach (int n in new[] { 0, 1 })
        {
            var d = (IDevice)Activator.CreateInstanceFrom(Dir + "BrimeVia.CaptureDevices.Device" + n + ".dll", "BrimeVia.CaptureDevices.Device" + n).Unwrap();
            Assert.Equal("", d.MaskedCardNumber() + d.ExpirationDate());
            // Remove cuts the string at ';', which keeps track 1 only. The device's private
            // capture handler gets that text directly.
            Call(d, "c_DeviceDataCaptured", Track.Remove(Track.IndexOf(';')));
            Assert.Equal(("XXXXXXXXXXXX1111", "2709"), (d.MaskedCardNumber(), d.ExpirationDate()));
        }
    }

    [Fact]
    public void AutoSwipeAndKeyedEntry()
    {
        // The value is nullable, so Assert.True fails if the callback never ran.
        bool? open = null;
        Action<Sale> look = x => { open = Open(x); x.Close(); };
        // With auto-swipe on and a null track the capture dialog is cancelled. No box appears and
        // keyed entry stays open.
        Assert.Empty(Swipe(0, null, true, false, look).Item2);
        Assert.True(open);
        // Data that is not a card gives the retry box, and the Cancel answer declines the retry.
        Assert.Equal("Card Swipe Unsuccessful.  Would you like to retry?", Swipe(1, "no card", true, false, look).Item2.Single());
        Assert.True(open);
        Swipe(-1, Track, true, false, x => { open = Ui.Get<Button>(x, "btnSwipeCard").Enabled; x.Close(); });
        Assert.False(open);
    }

    // The profile's settings (DEMO: device 1, start_swipe 1; KEYED: device 0, 0) count while the user has set none.
    [Fact]
    public void ProfileChoosesTheDeviceUntilTheUserDoes()
    {
        // Main is created without running its constructor. SuppressFinalize stops its finalizer
        // from running on that half-built object.
        var m = (BrimeVia.Main)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(BrimeVia.Main));
        GC.SuppressFinalize(m);
        // Each tuple is application, user-set flag, expected device ID, expected auto-swipe. With
        // the flag set, KEYED keeps the "1"/true left by the DEMO pass on the same object, so the
        // order of the tuples matters.
        foreach (var (app, user, id, auto) in new[] { ("DEMO", false, "1", true), ("KEYED", true, "1", true), ("KEYED", false, "0", false) })
        {
            m.UserSettingsSetByUser = user;
            Call(m, "SetApplicationDefaults", Request_v1.FromXml(string.Format(Req, app)), null, "US");
            Assert.Equal((id, auto), (m.CurrentCaptureDevice.DeviceID(), m.ShowCaptureDevicePromptOnLoad));
        }
    }
}
