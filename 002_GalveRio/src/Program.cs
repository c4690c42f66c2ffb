using System;
using System.Windows.Forms;

namespace GalveRio
{
    /// <summary>
    /// How the program was started: by hand, by the launcher for a picture-mail text, or to open
    /// compose or the inbox.
    /// </summary>
    public enum Startup
    {
        Normal,
        NewMessage,
        Compose,
        Inbox
    }

    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            Logger.SelectedLogLevel = Logger.getLoglevel(SettingConfig.LogLevel);
            Logger.StartSession();

            Application.Run(new StartMenu(StartupOf(args)));
        }

        /// <summary>
        /// The launcher starts the program with "SMSArrived"; "Compose" and "Inbox" open those
        /// screens; anything else, or nothing, is a normal start.
        /// </summary>
        public static Startup StartupOf(string[] args)
        {
            if (args.Length > 0)
            {
                switch (args[0])
                {
                    case "SMSArrived":
                        return Startup.NewMessage;
                    case "Compose":
                        return Startup.Compose;
                    case "Inbox":
                        return Startup.Inbox;
                }
            }
            return Startup.Normal;
        }
    }
}
