/*
 * Drives the running CytaNix program end to end. Most tests send request XML through the shared
 * ProgramFixture and check both the status code and the parsed Response_v1. Others reach private
 * members of Main by reflection, or start separate mono processes to exercise IxriLia's client,
 * crypto and interprocess server. Pay and Req build the request XML, Send and Reply carry it and
 * check the code, and Call and Click invoke Main's methods and menu handlers by name. Each test
 * instance draws its own merchant ID, so batch counts and status queries see only that test's
 * transactions.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using BrimeVia;
using IxriLia;
using NorvaRen.Client;
using Xunit;

// The jobs a client reaches through IxriLia, and the tray menu's.
[Collection("Program")]
public class ClientTests
{
    /// <summary>
    /// Vault is the vault card GUID that payments use by default. Key is the MerchantKey element
    /// that Merchant appends; stripping it out makes a request incomplete.
    /// </summary>
    const string Vault = "6f1c2a7e-3b4d-4e5f-8a9b-0c1d2e3f4a5b", Key = "<MerchantKey>KEY123</MerchantKey>";
    /// <summary>
    /// Lets GetMethod and GetProperty find private as well as public instance members of Main.
    /// </summary>
    const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
    readonly ProgramFixture fx;
    // Each test's own merchant: the gateway's other transactions don't count.
    readonly string mid = new Random().Next(100000000, 999999999).ToString();

    public ClientTests(ProgramFixture f) { fx = f; }

    string Merchant => "<Merchant><MerchantID>" + mid + "</MerchantID>" + Key + "</Merchant>";

    /// <summary>
    /// ApplicationID defaults to DEMO; the profile test passes other IDs through app.
    /// </summary>
    static string Req(string body, string app = "DEMO") => "<Request_v1><Application><ApplicationID>" + app + "</ApplicationID></Application>" + body + "</Request_v1>";

    /// <summary>
    /// Builds one payment. TransactionID is "T" plus the type and the amount is always 10.00; tb
    /// goes inside TransactionBase and extra after it, and a null guid leaves out VaultStorage. For
    /// example, Pay(3, "&lt;VANReference&gt;R&lt;/VANReference&gt;", null) is a capture of R with
    /// no vault card.
    /// </summary>
    string Pay(int type, string tb = "", string guid = Vault, string extra = "") => Req("<Payments><PaymentType>" + Merchant + "<TransactionBase><TransactionID>T" + type
        + "</TransactionID><TransactionType>" + type + "</TransactionType><Amount>10.00</Amount>" + tb + "</TransactionBase>" + extra
        + (guid == null ? "" : "<VaultStorage><GUID>" + guid + "</GUID></VaultStorage>") + "</PaymentType></Payments>");

    // The code and the reply (IxriLia gives it as the description when the code is not 0).
    (int, string) Send(string xml)
    {
        IModuleResponse r = fx.Send(xml);
        int c = r.GetStatusCode();
        return (c, c == 0 ? r.GetResponseText() : r.GetStatusDescription());
    }

    Response_v1 Reply(int code, string xml)
    {
        var (c, t) = Send(xml);
        // On a wrong code the assertion message shows the code and the text. The text is parsed
        // even when the code is not 0, so the expected failures here must carry Response_v1 XML in
        // their description.
        Assert.True(c == code, c + " " + t);
        return Response_v1.FromXml(t);
    }

    static string Msg(Response_v1 r) => r.PaymentResponses[0].Response.ResponseMessage;

    /// <summary>
    /// MethodInfo.Invoke wraps any exception thrown by the method in a TargetInvocationException.
    /// </summary>
    static object Call(Main m, string method, params object[] a) => typeof(Main).GetMethod(method, Any).Invoke(m, a);

    /// <summary>
    /// Runs a menu item's Click handler directly with a null sender; the handler's name is the item
    /// name plus ToolStripMenuItem_Click.
    /// </summary>
    static void Click(Main m, string item) => Call(m, item + "ToolStripMenuItem_Click", null, EventArgs.Empty);

    [Fact]
    public void StartsOnceAndWritesItsRegistryValues()
    {
        string bin = ProgramFixture.Bin, key = @"HKEY_LOCAL_MACHINE\SOFTWARE\Sage Payment Solutions\CytaNix";
        // The program records its own path and its trace file's path under this registry key.
        Assert.Equal(bin + "CytaNix.exe", Microsoft.Win32.Registry.GetValue(key, "path", null));
        Assert.Equal(bin + "BrimeVia.log", Microsoft.Win32.Registry.GetValue(key, "tracefile", null));
        // A further start of the program must exit on its own within 30 seconds, and ACK must
        // still be answered afterwards.
        Assert.True(ProgramFixture.Start(bin + "CytaNix.exe", "").WaitForExit(30000));
        Assert.Equal((0, "ACK"), Send("ACK"));
    }

    [Fact]
    public void AnswersAckAndRejectsBadRequests()
    {
        Assert.Equal((0, "ACK"), Send("ACK"));
        // Text that is not a Request_v1 gives status 7.
        Assert.Equal((7, "INVALID REQUEST DATA"), Send("<x/>"));
        // Without MerchantKey and VaultStorage the request is refused with status 7, and the
        // message ends with the names of the missing fields.
        Assert.EndsWith("Merchant.MerchantKey,Request_v1.Payments[0].VaultStorage", Msg(Reply(7, Pay(1, "", null).Replace(Key, ""))));
        // A client on no display finds no program; with no PATH it opens no browser.
        var psi = new ProcessStartInfo("mono", Path.GetDirectoryName(typeof(object).Assembly.Location) + "/csharp.exe -r:IxriLia.dll")
        { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, WorkingDirectory = ProgramFixture.Bin };
        psi.EnvironmentVariables.Remove("DISPLAY");
        psi.EnvironmentVariables["PATH"] = "";
        var p = Process.Start(psi);
        // The status code and the description print with no space between them, so
        // "4Application..." means status 4.
        p.StandardInput.WriteLine("var r = new IxriLia.ModuleClient().GetResponse(\"ACK\"); print(r.GetStatusCode() + r.GetStatusDescription());");
        p.StandardInput.Close();
        Assert.StartsWith("4Application not installed locally", p.StandardOutput.ReadToEnd());
    }

    [Fact]
    public void ServerStartsAgainAndBadDataFails()
    {
        // A response that was never filled holds no data.
        Assert.Equal(0, new ModuleResponse().GetResponseLength());
        Type crypto = typeof(ModuleClient).Assembly.GetType("IxriLia.Crypto");
        // Something encrypted with "a" as the second argument must not decrypt with "b";
        // reflection's Invoke delivers the CryptographicException wrapped.
        object sealedAck = crypto.GetMethod("Encrypt").Invoke(null, new object[] { 0, "a", 1, "ACK" });
        Assert.IsType<System.Security.Cryptography.CryptographicException>(Assert.Throws<TargetInvocationException>(() => crypto.GetMethod("Decrypt").Invoke(null, new object[] { 0, "b", 1, sealedAck })).InnerException);
        // On a display of its own: a start whose channel fails, then a start, a stop and a start again.
        var psi = new ProcessStartInfo("xvfb-run", "-a mono " + Path.GetDirectoryName(typeof(object).Assembly.Location) + "/csharp.exe -r:IxriLia.dll -r:System.Windows.Forms.dll")
        { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, WorkingDirectory = ProgramFixture.Bin };
        var p = Process.Start(psi);
        p.StandardInput.WriteLine("var f = new System.Windows.Forms.Form(); var s = new IxriLia.InterprocessServer(); IxriLia.InterprocessServer.MessageHandler h = delegate(ref IxriLia.InterprocessServer.Message m) { return 0; };");
        p.StandardInput.WriteLine("print(s.Start(f.Handle, \"/no/such/dir/X\", \"Module\", h) + \" \" + s.Start(f.Handle, \"X\", \"Module\", h)); s.Stop(); print(s.Start(f.Handle, \"X\", \"Module\", h));");
        p.StandardInput.Close();
        // Start gives 4 when the channel under a missing directory can't be made, 0 for a plain
        // name, and 0 again after Stop.
        Assert.Equal("4 0\n0", p.StandardOutput.ReadToEnd().Trim());
    }

    [Fact]
    public void AppProfileIsCachedADayAndRetried()
    {
        // The capture devices beside this process too.
        string dev = AppContext.BaseDirectory + "CaptureDevices/";
        Directory.CreateDirectory(dev);
        foreach (string d in Directory.GetFiles(ProgramFixture.Bin + "CaptureDevices")) File.Copy(d, dev + Path.GetFileName(d), true);
        // A DLL that is no device is passed over.
        File.Copy(typeof(Request_v1).Assembly.Location, dev + "Support.dll", true);
        var ws = Ui.Settings("BrimeVia.Libraries.Properties.Settings");
        // Port 1 on the loopback address refuses connections, which stands for a gateway that
        // can't be reached.
        string W = "BrimeVia_Libraries_wsVan_wsVan", url = (string)ws[W], down = "http://127.0.0.1:1/";
        using (Main m = new Main())
            try
            {
                // Points the wsVan setting at the given address, then calls SetApplicationDefaults
                // with a request for the given app. Invoke writes the method's by-reference
                // results back into the array, so a[1] and a[2] hold them afterwards.
                Func<string, string, object[]> load = (app, at) =>
                {
                    ws[W] = at;
                    object[] a = { Request_v1.FromXml(Req("", app)), null, null };
                    Call(m, "SetApplicationDefaults", a);
                    return a;
                };
                // With no gateway and nothing cached, a[1] stays null and the country falls back
                // to US.
                Assert.Equal(new object[] { null, "US" }, load("DEMO", down).Skip(1));
                var a = load("DEMO", url);
                Assert.True(a[1] != null && (string)a[2] == "CA" && m.CurrentCaptureDevice.DeviceID() == "1" && m.ShowCaptureDevicePromptOnLoad);
                // The gateway is down again, but the profile loaded a moment ago still gives CA.
                Assert.Equal("CA", load("DEMO", down)[2]);
                // Moving the load time back 24 hours makes the cached profile old enough to be
                // fetched again; with the gateway down, the defaults come back.
                Main.ApplicationCacheItem.GetItem("DEMO").f_timeLoaded -= TimeSpan.FromHours(24).Ticks;
                Assert.Equal("US", load("DEMO", down)[2]);
                // A device id with no installed device gives no device; the other settings still apply.
                Main.ApplicationCacheItem.AddItem("NODEVICE", new Main.ApplicationCacheItem { f_profile = new NorvaRen.VAN.VanResponse_v1.ApplicationProfileResposeType { Settings = "device_id=9&default_country=CA" }, f_timeLoaded = DateTime.Now.Ticks });
                Assert.True((string)load("NODEVICE", down)[2] == "CA" && m.CurrentCaptureDevice == null);
                // Once the user has set settings, the profile sets no device or auto-swipe.
                m.UserSettingsSetByUser = true;
                m.CurrentCaptureDevice = null;
                load("KEYED", url);
                Assert.True(m.CurrentCaptureDevice == null && m.ShowCaptureDevicePromptOnLoad);
                // An application the gateway has no profile for gets the same defaults as an
                // unreachable gateway.
                Assert.Equal(new object[] { null, "US" }, load("NOSUCHAPP", url).Skip(1));
            }
            finally { ws[W] = url; File.Delete(dev + "Support.dll"); }
    }

    [Fact]
    public void BackgroundPaymentsOnAVaultCard()
    {
        // Sale, auth, force and credit are each approved on the vault card; the force carries an
        // AuthCode.
        foreach (int t in new[] { 1, 2, 5, 7 })
            Assert.Equal("APPROVED", Msg(Reply(0, Pay(t, t == 5 ? "<AuthCode>123456</AuthCode>" : ""))));
        // An unknown vault GUID comes back with status 1 and a DECLINED message.
        Assert.StartsWith("DECLINED", Msg(Reply(1, Pay(1, "", "d4c3b2a1-9f8e-4d7c-8b6a-5f4e3d2c1b0a"))));
    }

    [Fact]
    public void BackgroundByReference()
    {
        string r = Reply(0, Pay(1)).PaymentResponses[0].TransactionResponse.VANReference;
        foreach (int t in new[] { 3, 6, 4 })
            Reply(0, Pay(t, "<VANReference>" + r + "</VANReference>", null));
        // An unknown reference gives status 1.
        Reply(1, Pay(3, "<VANReference>NOSUCHREF</VANReference>", null));
    }

    [Fact]
    public void PassThroughBatchAndQueries()
    {
        // The recurring sale is this merchant's only transaction, so the batch settles one item of
        // 10.00.
        string rec = Reply(0, Pay(1, "", Vault, "<Recurring><Interval>1</Interval><TimesToProcess>12</TimesToProcess><StartDate>01/01/27</StartDate></Recurring>")).PaymentResponses[0].RecurringResponse.RecurringID;
        string batch = Req("<Batch>" + Merchant + "</Batch>");
        var b = Reply(0, batch).BatchResponse;
        Assert.Equal((1, 10.0), (b.Count, b.Net));
        // A second batch finds nothing left to settle and gives status 10.
        Reply(10, batch);
        // T1 is the TransactionID that Pay(1) gave the recurring sale.
        var s = Reply(0, Req("<TransactionStatusQueries><TransactionStatusQueryType>" + Merchant + "<TransactionID>T1</TransactionID></TransactionStatusQueryType></TransactionStatusQueries>")).TransactionStatusQueryResponses[0];
        Assert.Equal(("APPROVED", "SETTLED"), (s.Response.ResponseMessage, s.TransactionSettlementStatus.SettlementType));
        Reply(0, Req("<RecurringStatusQueries><RecurringStatusQueryType>" + Merchant + "<RecurringID>" + rec + "</RecurringID><StartDate>01/01/20</StartDate><EndDate>12/31/99</EndDate></RecurringStatusQueryType></RecurringStatusQueries>"));
        // The vault account request and the account query both pass through with status 0, and the
        // account reads as active.
        Reply(0, Req("<VaultAccount><Company><Name>Shop</Name></Company><Contact /></VaultAccount>"));
        Assert.True(Reply(0, Req("<AccountQuery>" + Merchant + "</AccountQuery>")).AccountQueryResponse.Active);
    }

    [Fact]
    public void TrayMenu()
    {
        // The trace log is deleted first, so whatever it holds afterwards comes from this test.
        string log = AppContext.BaseDirectory + "BrimeVia.log", x = "not a request";
        File.Delete(log);
        using (Main m = new Main())
        {
            ToolStripMenuItem item(string n, string s = "") => Ui.Get<ToolStripMenuItem>(m, n + "ToolStripMenuItem" + s);
            // Hands the server handler a message that is not a request and returns the status code
            // it gives back.
            int request() => (int)Call(m, "OnServerRequest", new InterprocessServer.Message(x));
            var settings = Ui.Settings("BrimeVia.Properties.Settings");
            Click(m, "on");
            // Reload reads the saved settings, so Trace is checked as stored, not only as held in
            // memory.
            settings.Reload();
            Assert.True((bool)settings["Trace"] && !item("on").Enabled && item("off").Enabled);
            Assert.Equal(7, request());
            Assert.Contains("Request data malformed", File.ReadAllText(log));
            // Check For Updates and Restart are off while a request runs.
            var busy = typeof(Main).GetProperty("ApplicationTransactionInProgress", Any);
            busy.SetValue(m, true);
            Assert.False(item("checkForUpdates", "1").Enabled || item("restartApplication", "1").Enabled);
            busy.SetValue(m, false);
            Assert.True(item("checkForUpdates", "1").Enabled && item("restartApplication", "1").Enabled);
            // The update page is tried through a proxy here, which refuses it.
            var proxy = WebRequest.DefaultWebProxy;
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", 1);
            try { Click(m, "checkForUpdates"); } finally { WebRequest.DefaultWebProxy = proxy; }
            Assert.Contains("Error during update", File.ReadAllText(log));
            // After the failed update check, the update timer is on.
            Assert.True(Ui.Get<Timer>(m, "timerForAppUpdate").Enabled);
            Click(m, "off");
            // With tracing off, a further request must leave the log's size unchanged.
            long size = new FileInfo(log).Length;
            request();
            Assert.True(size == new FileInfo(log).Length && item("viewLog").Enabled && item("on").Enabled);
            string[] about = null;
            // A Forms timer ticks on this thread's message loop. It can therefore still find and
            // close the About window if the click handler shows that window modally, recording the
            // window's title and version.
            var t = new Timer { Interval = 100 };
            t.Tick += delegate { foreach (var a in Application.OpenForms.OfType<BrimeVia.Forms.AboutApplication>().ToList()) { about = new[] { a.Text, a.ApplicationVersion }; a.Close(); } };
            t.Start();
            Click(m, "aboutCytaNix");
            t.Stop();
            Assert.Equal(new[] { "About CytaNix", "X.X.XXX.XXX" }, about);
        }
    }
}
