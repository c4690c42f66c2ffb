// Stand-in for the picture-mail web service: its data. Loaded at start from a data folder:
//   users.txt                      one user a line: phone number, a tab, password
//   <number>/<Inbox|Sent|Saved>/<message id>.txt
//                                  header lines "Subject: …", "From: …" (for Sent, the
//                                  recipient), "Date: …", "Picture: <media id> <caption>",
//                                  "Video: <media id> <caption>", a blank line, then the memo
//   media/<media id>.jpg           a picture, or a video's still
//   media/<media id>.3gp           a video
// The calls of the service change it in memory for as long as it runs.
using System;
using System.Collections.Generic;
using System.IO;

namespace PictureMailService
{
    public class Media
    {
        public string Id;
        public bool IsVideo;
        public string Caption = string.Empty;
    }

    public class Mail
    {
        public string Id;
        public string Subject = string.Empty;
        public string Address = string.Empty;
        public string Date = string.Empty;
        public string Memo = string.Empty;
        public List<Media> Media = new List<Media>();
    }

    public class Element
    {
        public string Id;
        public string FileName;
        public byte[] Data;
    }

    public class Album
    {
        public string Id;
        public string Title;
        public List<Element> Elements = new List<Element>();
    }

    public class User
    {
        public string Number;
        public string Password;
        public Dictionary<string, List<Mail>> Folders = new Dictionary<string, List<Mail>>();
        public List<Album> Albums = new List<Album>();

        public User()
        {
            foreach (string folder in Store.FolderNames)
            {
                Folders[folder] = new List<Mail>();
            }
        }
    }

    public class Store
    {
        public static readonly string[] FolderNames = { "Inbox", "Sent", "Saved" };

        public readonly Dictionary<string, User> Users = new Dictionary<string, User>();
        public readonly Dictionary<string, byte[]> Pictures = new Dictionary<string, byte[]>();
        public readonly Dictionary<string, byte[]> Videos = new Dictionary<string, byte[]>();

        public static string NewId()
        {
            return Guid.NewGuid().ToString("N").Substring(0, 12);
        }

        public static Store Load(string folder)
        {
            Store store = new Store();
            foreach (string line in File.ReadAllLines(Path.Combine(folder, "users.txt")))
            {
                string[] parts = line.Split('\t');
                if (parts.Length < 2)
                {
                    continue;
                }
                User user = new User();
                user.Number = parts[0].Trim();
                user.Password = parts[1].Trim();
                store.Users[user.Number] = user;
                foreach (string name in FolderNames)
                {
                    string messages = Path.Combine(folder, user.Number, name);
                    if (Directory.Exists(messages))
                    {
                        string[] files = Directory.GetFiles(messages, "*.txt");
                        Array.Sort(files, StringComparer.Ordinal);
                        foreach (string file in files)
                        {
                            user.Folders[name].Add(ReadMail(file));
                        }
                    }
                }
            }
            string media = Path.Combine(folder, "media");
            if (Directory.Exists(media))
            {
                foreach (string file in Directory.GetFiles(media))
                {
                    string id = Path.GetFileNameWithoutExtension(file);
                    (Path.GetExtension(file).ToLowerInvariant() == ".3gp" ? store.Videos : store.Pictures)[id] = File.ReadAllBytes(file);
                }
            }
            return store;
        }

        private static Mail ReadMail(string file)
        {
            Mail mail = new Mail();
            mail.Id = Path.GetFileNameWithoutExtension(file);
            string[] lines = File.ReadAllLines(file);
            int line = 0;
            for (; line < lines.Length && lines[line].Trim().Length > 0; line++)
            {
                int colon = lines[line].IndexOf(':');
                string name = lines[line].Substring(0, colon).Trim();
                string value = lines[line].Substring(colon + 1).Trim();
                if (name == "Subject")
                {
                    mail.Subject = value;
                }
                else if (name == "From")
                {
                    mail.Address = value;
                }
                else if (name == "Date")
                {
                    mail.Date = value;
                }
                else if (name == "Picture" || name == "Video")
                {
                    Media media = new Media();
                    int space = value.IndexOf(' ');
                    media.Id = space < 0 ? value : value.Substring(0, space);
                    media.Caption = space < 0 ? string.Empty : value.Substring(space + 1);
                    media.IsVideo = name == "Video";
                    mail.Media.Add(media);
                }
            }
            mail.Memo = string.Join("\n", lines, Math.Min(line + 1, lines.Length), Math.Max(0, lines.Length - line - 1));
            return mail;
        }

        public User FindUser(string number)
        {
            foreach (User user in Users.Values)
            {
                if (Digits(user.Number) == Digits(number))
                {
                    return user;
                }
            }
            return null;
        }

        private static string Digits(string number)
        {
            return new string(Array.FindAll((number ?? string.Empty).ToCharArray(), char.IsDigit));
        }
    }
}
