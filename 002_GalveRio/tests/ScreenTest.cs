/*
 * Test base for the program's screens. The constructor finds the stubs folder, loads the sample
 * store and serves it on a free loopback port that becomes the default web proxy. It also clears
 * caches, creates the device and \Temp folders and resets StartMenu's static state. Dispose undoes
 * this. Screen work runs one job at a time on a single shared STA thread, and the reflection
 * helpers reach the forms' non-public fields and methods. Dialogs answers the modal windows a job
 * opens, from a Windows Forms timer, so it is created on the screen thread inside a job.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using GalveRio;
using PictureMailService;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The program's surroundings for a test, as the start command lays them: the settings key set
/// aside, the web-service stand-in with the sample data on a free port as the proxy, an empty
/// device folder, empty caches, and the phone's \Temp folder.
/// </summary>
public abstract class ScreenTest : IDisposable
{
    protected const string Me = "5551234567";
    protected readonly Store Service;
    protected readonly string Sample;
    protected readonly string Device = Path.Combine(Path.GetTempPath(), "device-" + Guid.NewGuid().ToString("N"));
    protected readonly string Saved = Path.Combine(Path.GetTempPath(), "saved-" + Guid.NewGuid().ToString("N")) + "/";
    protected readonly string AppFolder = AppDomain.CurrentDomain.BaseDirectory;
    private readonly RegistrySandbox settings = new RegistrySandbox();
    private readonly Server server;

    protected ScreenTest()
    {
        string root = AppFolder;
        // Walks up parent folders until one holds "stubs". If none does, root becomes null at the
        // top and Path.Combine throws.
        while (!Directory.Exists(Path.Combine(root, "stubs")))
        {
            root = Path.GetDirectoryName(root.TrimEnd('/'));
        }
        Sample = Path.Combine(root, "stubs", "PictureMailService", "sample");
        Service = Store.Load(Sample);
        // Earlier tests in the same folder leave a cache folder and sysadex_*.xml files, so they
        // are removed to start empty.
        if (Directory.Exists(Path.Combine(AppFolder, "cache")))
        {
            Directory.Delete(Path.Combine(AppFolder, "cache"), true);
        }
        foreach (string cache in Directory.GetFiles(AppFolder, "sysadex_*.xml"))
        {
            File.Delete(cache);
        }
        Directory.CreateDirectory("/Temp");
        Directory.CreateDirectory(Path.Combine(Device, "texts"));
        Environment.SetEnvironmentVariable("DEVICE_FOLDER", Device);
        SettingConfig.SavePictureLocation = Saved;
        // These statics outlive a test in the same process, so each test resets them.
        StartMenu.m_smsInterceptor = null;
        StartMenu.closeApp = false;

        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        server = new Server(Service);
        server.Start(port);
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
    }

    public void Dispose()
    {
        server.Stop();
        WebRequest.DefaultWebProxy = null;
        Environment.SetEnvironmentVariable("DEVICE_FOLDER", null);
        settings.Dispose();
        Directory.Delete(Device, true);
        if (Directory.Exists(Saved))
        {
            Directory.Delete(Saved, true);
        }
    }

    protected static void SignIn(string password = "picture1")
    {
        SettingConfig.PhoneNumber = Me;
        SettingConfig.PicturePassword = password;
    }

    /// <summary>
    /// Static, so one queue and one thread serve every test in the run; the thread is started
    /// lazily on first use.
    /// </summary>
    private static readonly BlockingCollection<Action> screenWork = new BlockingCollection<Action>();
    private static Thread screen;

    /// <summary>
    /// Runs a job's steps on the one screen thread of the test run, which has a Windows Forms
    /// synchronization context as the program's UI thread has.
    /// </summary>
    protected static void OnScreenThread(Action steps)
    {
        if (screen == null)
        {
            screen = new Thread(delegate ()
            {
                // Code that posts through SynchronizationContext.Current then comes back to this
                // thread, as on the program's UI thread.
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                // Blocks waiting for work. The queue is never completed, so the loop never ends,
                // and IsBackground lets the process exit.
                foreach (Action work in screenWork.GetConsumingEnumerable())
                {
                    work();
                }
            });
            screen.IsBackground = true;
            screen.SetApartmentState(ApartmentState.STA);
            screen.Start();
        }
        Exception failure = null;
        using (ManualResetEvent done = new ManualResetEvent(false))
        {
            screenWork.Add(delegate
            {
                try
                {
                    steps();
                }
                catch (Exception e)
                {
                    // The exception is kept and done is still set, so the waiting caller never
                    // hangs and gets the failure rethrown below.
                    failure = e;
                }
                done.Set();
            });
            done.WaitOne();
        }
        if (failure != null)
        {
            throw new Exception("Failed on the screen thread", failure);
        }
    }

    /// <summary>
    /// Lets the screen thread handle its messages until the condition holds, for ten seconds at
    /// the most.
    /// </summary>
    protected static void Until(Func<bool> done)
    {
        // Application.DoEvents pumps the calling thread, so this is used from inside
        // OnScreenThread. It polls every 20 ms, and the final check passes a condition that turns
        // true at the deadline.
        DateTime end = DateTime.Now.AddSeconds(10);
        while (!done() && DateTime.Now < end)
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
        Assert.True(done());
    }

    protected static T Field<T>(object target, string name)
    {
        // Looks only at instance fields of the runtime type; a wrong name makes GetField return
        // null and throw here.
        return (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(target);
    }

    protected static object Call(object target, string method, params object[] args)
    {
        // Only non-public instance methods; overloads of the name make GetMethod throw
        // AmbiguousMatchException.
        return target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, args);
    }

    protected static void Click(object form, string menuItem)
    {
        Field<MenuItem>(form, menuItem).PerformClick();
    }

    protected static PMMessage Message(Inbox inbox, string subject)
    {
        ListView list = Field<ListView>(inbox, "lvMessages");
        // Single throws unless exactly one row carries that subject. Selecting the row makes later
        // menu actions apply to it.
        ListViewItem row = list.Items.Cast<ListViewItem>().Single(item => ((PMMessage)item.Tag).Subject == subject);
        row.Selected = true;
        return (PMMessage)row.Tag;
    }

    protected static string[] Subjects(Inbox inbox)
    {
        // Reads the text of column 1, not the message's Subject.
        return Field<ListView>(inbox, "lvMessages").Items.Cast<ListViewItem>().Select(item => item.SubItems[1].Text).ToArray();
    }
}

/// <summary>
/// Answers the modal windows that a job opens, from a timer that runs inside their modal loops:
/// message boxes get the answer given (their texts are kept), other windows their handler.
/// </summary>
public sealed class Dialogs : IDisposable
{
    public readonly List<string> Messages = new List<string>();
    public string Answer = "OK";
    private readonly Dictionary<Type, Action<Form>> handlers = new Dictionary<Type, Action<Form>>();
    private readonly HashSet<Form> seen = new HashSet<Form>();
    /// <summary>
    /// A Windows Forms timer ticks through whatever message loop runs, modal ones included, which
    /// lets it act while ShowDialog blocks.
    /// </summary>
    private readonly System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();

    public Dialogs()
    {
        timer.Interval = 50;
        timer.Tick += delegate { Look(); };
        timer.Start();
    }

    public Dialogs On<T>(Action<T> handle) where T : Form
    {
        // One handler per exact form type; a later On for the same type replaces it. Returns this
        // so calls chain.
        handlers[typeof(T)] = delegate (Form form) { handle((T)form); };
        return this;
    }

    private void Look()
    {
        // Copied first because handling a form can change OpenForms.
        foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
        {
            // A posted click runs later, so the form stays open across ticks; seen keeps it from
            // being handled twice.
            if (!form.Modal || !form.Visible || seen.Contains(form))
            {
                continue;
            }
            // A form with a non-public msgbox_text field is treated as a message box.
            FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            Action<Form> handle;
            if (text != null)
            {
                seen.Add(form);
                Messages.Add((string)text.GetValue(form));
                // With no button labelled Answer, the first button is used; First throws when
                // there is none.
                Button button = form.Controls.OfType<Button>().FirstOrDefault(b => b.Text == Answer) ?? form.Controls.OfType<Button>().First();
                // Posted, so the click runs after this tick returns.
                form.BeginInvoke(new MethodInvoker(button.PerformClick));
            }
            else if (handlers.TryGetValue(form.GetType(), out handle))
            {
                seen.Add(form);
                form.BeginInvoke(new MethodInvoker(delegate { handle(form); }));
            }
        }
    }

    public void Dispose()
    {
        timer.Dispose();
    }
}
