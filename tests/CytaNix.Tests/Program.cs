using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using IxriLia;
using Xunit;

// The running program and the gateway stand-in, shared by the tests that talk to them as a client does.
public class ProgramFixture : IDisposable
{
    public static readonly string Bin = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/"));
    Process gateway, program;

    public ProgramFixture()
    {
        if (!Listening(8088))
        {
            gateway = Start(Path.GetFullPath(Path.Combine(Bin, "../stubs/Gateway/bin/Debug/net48/Gateway.exe")), "8088");
            for (int i = 0; i < 50 && !Listening(8088); i++) Thread.Sleep(200);
        }
        program = Start(Bin + "CytaNix.exe", "");
        for (int i = 0; i < 100 && Send("ACK").GetStatusCode() != 0; i++) Thread.Sleep(300);
    }

    public static Process Start(string exe, string args)
    {
        ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args) { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(exe) };
        psi.EnvironmentVariables["MONO_IOMAP"] = "all";
        return Process.Start(psi);
    }

    static bool Listening(int port)
    {
        try { using (new TcpClient("127.0.0.1", port)) return true; } catch (SocketException) { return false; }
    }

    public IModuleResponse Send(string request)
    {
        return new ModuleClient().GetResponse(request);
    }

    public void Dispose()
    {
        foreach (Process p in new[] { program, gateway })
            if (p != null && !p.HasExited) { p.Kill(); p.WaitForExit(5000); }
    }
}

[CollectionDefinition("Program")]
public class ProgramCollection : ICollectionFixture<ProgramFixture> { }

// Reaches the screens' controls and answers their message boxes, for the tests that drive a screen
// in this process.
public static class Ui
{
    // Mono's engine-less WebBrowser clears a shared flag whenever any browser shuts down, also from a
    // finalizer, and a screen being built meanwhile then fails; earlier tests' screens are finalized first.
    public static void Settle() { GC.Collect(); GC.WaitForPendingFinalizers(); }

    public static System.Configuration.ApplicationSettingsBase Settings(string type) => (System.Configuration.ApplicationSettingsBase)typeof(BrimeVia.Main).Assembly.GetType(type).GetProperty("Default").GetValue(null);

    public static T Get<T>(object o, string name)
    {
        for (Type t = o.GetType(); t != null; t = t.BaseType)
        {
            var f = t.GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public);
            if (f != null) return (T)f.GetValue(o);
            var p = t.GetProperty(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.DeclaredOnly);
            if (p != null) return (T)p.GetValue(o);
        }
        throw new MissingMemberException(o.GetType().Name, name);
    }

    // Runs the action; every message box it shows is answered with the given result, and its
    // text is returned, one entry a box.
    public static System.Collections.Generic.List<string> Answer(System.Windows.Forms.DialogResult answer, Action action)
    {
        var texts = new System.Collections.Generic.List<string>();
        var timer = new System.Windows.Forms.Timer { Interval = 100 };
        timer.Tick += delegate
        {
            foreach (System.Windows.Forms.Form f in System.Windows.Forms.Application.OpenForms)
                if (f.GetType().FullName.Contains("MessageBox") && f.Visible)
                {
                    var field = f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
                    texts.Add(field != null ? (string)field.GetValue(f) : f.Text);
                    f.DialogResult = answer;
                    break;
                }
        };
        timer.Start();
        try { action(); } finally { timer.Stop(); timer.Dispose(); }
        return texts;
    }
}
