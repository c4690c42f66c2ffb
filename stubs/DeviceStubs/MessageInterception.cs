// Stand-in for Microsoft.WindowsMobile.PocketOutlook.MessageInterception: a live interceptor looks
// at the texts folder of the device stand-in (see PocketOutlook.cs) twice a second, and raises
// MessageReceived on the thread that created it for each text whose body meets its condition;
// for NotifyAndDelete it deletes that text's file, and it leaves the others. Launcher
// registrations are kept as files, so they last across runs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace Microsoft.WindowsMobile.PocketOutlook.MessageInterception
{
    public enum InterceptionAction
    {
        Notify,
        NotifyAndDelete
    }

    /// <summary>
    /// The stub's condition enums have a single member each (Body, Contains), whereas the public
    /// Windows Mobile enums also offer properties such as Sender and Subject and comparisons such
    /// as Equal and StartsWith; IsMetBy therefore only checks whether the body contains the value.
    /// </summary>
    public enum MessageProperty
    {
        Body
    }

    public enum MessagePropertyComparisonType
    {
        Contains
    }

    public class MessageCondition
    {
        public MessageProperty Property { get; set; }

        public MessagePropertyComparisonType ComparisonType { get; set; }

        public string ComparisonValue { get; set; }

        public bool CaseSensitive { get; set; }

        internal bool IsMetBy(SmsMessage message)
        {
            return message.Body.IndexOf(ComparisonValue, CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase) >= 0;
        }
    }

    public class MessageInterceptorEventArgs : EventArgs
    {
        internal MessageInterceptorEventArgs(Message message)
        {
            Message = message;
        }

        public Message Message { get; private set; }
    }

    public delegate void MessageInterceptorEventHandler(object sender, MessageInterceptorEventArgs e);

    public class MessageInterceptor : IDisposable
    {
        private readonly InterceptionAction action;
        private readonly SynchronizationContext creator;
        private readonly HashSet<string> raised = new HashSet<string>();
        private readonly Timer poll;
        private string launcherId;

        public event MessageInterceptorEventHandler MessageReceived;

        public MessageInterceptor(InterceptionAction action)
        {
            this.action = action;
            creator = SynchronizationContext.Current ?? new SynchronizationContext();
            poll = new Timer(delegate { Look(); }, null, 500, 500);
        }

        /// <summary>
        /// Reopens the launcher registration of that id, with its stored condition and action.
        /// </summary>
        public MessageInterceptor(string applicationLauncherId)
            : this(Stored(applicationLauncherId))
        {
            launcherId = applicationLauncherId;
        }

        private MessageInterceptor(KeyValuePair<InterceptionAction, MessageCondition> stored)
            : this(stored.Key)
        {
            MessageCondition = stored.Value;
        }

        public MessageCondition MessageCondition { get; set; }

        public static bool IsApplicationLauncherEnabled(string applicationLauncherId)
        {
            return File.Exists(LauncherFile(applicationLauncherId));
        }

        public void EnableApplicationLauncher(string applicationLauncherId, string path, string commandLine)
        {
            launcherId = applicationLauncherId;
            Directory.CreateDirectory(Device.Folder("launchers"));
            MessageCondition c = MessageCondition ?? new MessageCondition { ComparisonValue = string.Empty };
            File.WriteAllLines(LauncherFile(applicationLauncherId), new string[]
            {
                path, commandLine, action.ToString(), c.Property.ToString(), c.ComparisonType.ToString(), c.ComparisonValue, c.CaseSensitive.ToString()
            });
        }

        public void DisableApplicationLauncher()
        {
            if (launcherId != null)
            {
                File.Delete(LauncherFile(launcherId));
            }
        }

        public void Dispose()
        {
            poll.Dispose();
        }

        private static string LauncherFile(string applicationLauncherId)
        {
            return Path.Combine(Device.Folder("launchers"), applicationLauncherId);
        }

        private static KeyValuePair<InterceptionAction, MessageCondition> Stored(string applicationLauncherId)
        {
            string[] lines = File.ReadAllLines(LauncherFile(applicationLauncherId));
            MessageCondition condition = new MessageCondition();
            condition.Property = (MessageProperty)Enum.Parse(typeof(MessageProperty), lines[3]);
            condition.ComparisonType = (MessagePropertyComparisonType)Enum.Parse(typeof(MessagePropertyComparisonType), lines[4]);
            condition.ComparisonValue = lines[5];
            condition.CaseSensitive = bool.Parse(lines[6]);
            return new KeyValuePair<InterceptionAction, MessageCondition>((InterceptionAction)Enum.Parse(typeof(InterceptionAction), lines[2]), condition);
        }

        private void Look()
        {
            string texts = Device.Folder("texts");
            if (!Directory.Exists(texts) || !Monitor.TryEnter(raised))
            {
                return;
            }
            try
            {
                LookAt(texts);
            }
            finally
            {
                Monitor.Exit(raised);
            }
        }

        private void LookAt(string texts)
        {
            foreach (string file in Directory.GetFiles(texts))
            {
                if (raised.Contains(file))
                {
                    continue;
                }
                string[] lines;
                try
                {
                    lines = File.ReadAllLines(file);
                }
                catch (IOException)
                {
                    continue;
                }
                SmsMessage text = new SmsMessage();
                text.From = new Recipient(lines.Length > 0 ? lines[0] : string.Empty);
                text.Body = lines.Length > 1 ? string.Join("\n", lines, 1, lines.Length - 1) : string.Empty;
                if (MessageCondition != null && !MessageCondition.IsMetBy(text))
                {
                    continue;
                }
                raised.Add(file);
                if (action == InterceptionAction.NotifyAndDelete)
                {
                    File.Delete(file);
                }
                creator.Post(delegate
                {
                    MessageInterceptorEventHandler handler = MessageReceived;
                    if (handler != null)
                    {
                        handler(this, new MessageInterceptorEventArgs(text));
                    }
                }, null);
            }
        }
    }
}
