// Stand-in for Microsoft.WindowsMobile.PocketOutlook and its MessageInterception namespace: the
// phone's contacts, texts and texting screen. It works on a folder that the DEVICE_FOLDER
// environment variable names (by default "device" in the program's folder):
//   texts/         incoming texts, one a file: the first line the sender, the rest the body
//   contacts.txt   one contact a line: FirstName, LastName, MobileTelephoneNumber,
//                  Email1Address, Email2Address, Email3Address, separated by tabs
//   launchers/     the interceptor registrations that last across runs, one file an id
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

namespace Microsoft.WindowsMobile.PocketOutlook
{
    internal static class Device
    {
        public static string Folder(string name)
        {
            string device = Environment.GetEnvironmentVariable("DEVICE_FOLDER");
            if (string.IsNullOrEmpty(device))
            {
                device = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "device");
            }
            return Path.Combine(device, name);
        }
    }

    public class Recipient
    {
        public Recipient(string address)
        {
            Name = address;
            Address = address;
        }

        public string Name { get; set; }

        public string Address { get; set; }
    }

    public abstract class Message
    {
    }

    public class SmsMessage : Message
    {
        internal Recipient To;

        public SmsMessage()
        {
        }

        public SmsMessage(string to, string body)
        {
            To = new Recipient(to);
            Body = body;
        }

        public Recipient From { get; set; }

        public string Body { get; set; }
    }

    public static class MessagingApplication
    {
        /// <summary>
        /// The phone's own texting screen: here it prints what it would open.
        /// </summary>
        public static void DisplayComposeForm(SmsMessage message)
        {
            Console.WriteLine("Texting screen: to \"{0}\", body \"{1}\"", message.To == null ? "" : message.To.Address, message.Body);
        }
    }

    public class Contact
    {
        internal static readonly string[] Fields = { "FirstName", "LastName", "MobileTelephoneNumber", "Email1Address", "Email2Address", "Email3Address" };
        internal readonly Dictionary<string, string> Values = new Dictionary<string, string>();

        internal Contact(string line)
        {
            string[] parts = line.Split('\t');
            for (int i = 0; i < Fields.Length; i++)
            {
                Values[Fields[i]] = i < parts.Length ? parts[i].Trim() : string.Empty;
            }
        }

        public string FirstName
        {
            get { return Values["FirstName"]; }
        }

        public string LastName
        {
            get { return Values["LastName"]; }
        }
    }

    public class ContactCollection
    {
        private readonly List<Contact> contacts;

        internal ContactCollection(List<Contact> contacts)
        {
            this.contacts = contacts;
        }

        public int Count
        {
            get { return contacts.Count; }
        }

        public Contact this[int index]
        {
            get { return contacts[index]; }
        }

        /// <summary>
        /// The contacts that meet any of the OR-joined terms <c>[Field] = "value"</c>.
        /// </summary>
        public ContactCollection Restrict(string restriction)
        {
            MatchCollection terms = Regex.Matches(restriction, "\\[(\\w+)\\]\\s*=\\s*\"([^\"]*)\"");
            return new ContactCollection(contacts.FindAll(delegate(Contact contact)
            {
                foreach (Match term in terms)
                {
                    string value;
                    if (contact.Values.TryGetValue(term.Groups[1].Value, out value) && value.Length > 0 && value == term.Groups[2].Value)
                    {
                        return true;
                    }
                }
                return false;
            }));
        }
    }

    public class ContactFolder
    {
        public ContactCollection Items
        {
            get
            {
                List<Contact> contacts = new List<Contact>();
                string file = Device.Folder("contacts.txt");
                if (File.Exists(file))
                {
                    foreach (string line in File.ReadAllLines(file))
                    {
                        if (line.Trim().Length > 0)
                        {
                            contacts.Add(new Contact(line));
                        }
                    }
                }
                return new ContactCollection(contacts);
            }
        }
    }

    public class OutlookSession
    {
        public ContactFolder Contacts
        {
            get { return new ContactFolder(); }
        }
    }
}
