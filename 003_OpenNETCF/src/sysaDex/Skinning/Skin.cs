/*
 * Holds the application's skin as static state: a table of named color and image-path values that
 * starts from built-in defaults and is overridden by entries from the chosen skin's XML file. The
 * static constructor fills the table through RefreshSkin, which reads the skin name from the
 * registry, so after DefaultSkin changes RefreshSkin must run again for the new skin to take
 * effect. Color properties turn stored hex strings into Colors through SkinHelper, image
 * properties load bitmaps from paths relative to the Skins folder, SetUIColors paints a control
 * tree with these colors, and Update writes the current table back to the skin file.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Text;
using System.Collections.Specialized;
using Microsoft.Win32;
using System.Windows.Forms;
using System.IO;
using System.Collections;
using System.Xml;

namespace sysaDex.Skinning {
    public class Skin {

        /// <summary>
        /// object used to retrieve config values
        /// </summary>
        private static NameValueCollection m_settings;


        /// <summary>
        /// The path of the settings file of the current skin.
        /// </summary>
        private static string m_settingsPath;

        /// <summary>
        /// Ends with a backslash so getThemeImage can append a relative path directly, e.g.
        /// Default\background.jpg becomes the application path followed by
        /// \Skins\Default\background.jpg.
        /// </summary>
        private static string SkinFolder {
            get {  
                return Utility.GetApplicationPath() + "\\Skins\\";
            }
        }

        /// <summary>
        /// Kept under SOFTWARE\sysaDexMail in the local machine registry, with "Default" when the
        /// value is absent; CreateSubKey creates the key when needed. Setting it does not reload
        /// the settings.
        /// </summary>
        public static String DefaultSkin {
            get { 
                 RegistryKey cfg = Registry.LocalMachine.CreateSubKey("SOFTWARE\\sysaDexMail");
                 return cfg.GetValue("DefaultSkin","Default").ToString();
            
            }
            set { 
                RegistryKey cfg = Registry.LocalMachine.CreateSubKey("SOFTWARE\\sysaDexMail");
                cfg.SetValue("DefaultSkin",value);
        }
        }

        /// <summary>
        /// Lists skin names as the names of .xml files in the Skins folder without their extension,
        /// matching the extension case-insensitively, so Default.XML yields Default; other files
        /// are ignored and subfolders are not searched.
        /// </summary>
        public static ArrayList SkinList {
            get {
                ArrayList al = new ArrayList();

                string[] files = Directory.GetFiles(SkinFolder);
                foreach(string file in files){
                    if(Path.GetExtension(file).ToLower() == ".xml"){
                        al.Add(Path.GetFileNameWithoutExtension(file));
                    }
                }

                return al;            
            }
        }

        /// <summary>
        /// Fills the settings before any static member is used, so the property getters always find
        /// a table.
        /// </summary>
        static Skin() {
            RefreshSkin();
        }

        /// <summary>
        /// Loads the built-in default skin values and overrides them with the
        /// values from the selected skin's xml file in the application's Skins folder.
        /// 
        /// Colors are given as hex values, images as paths relative to the Skins folder.
        /// </summary>
        public static void RefreshSkin() {
            //default values if the skin has issues
            m_settings = new NameValueCollection();

            // Every key read by a property getter has an entry here, so keys missing from the skin
            // file still resolve to a value.
            m_settings.Add("TextBoxBackColorSP", "#213754");
            m_settings.Add("TextBoxBackColorPPC", "#213754");
            m_settings.Add("FormBackColor", "#213754");
            m_settings.Add("TextBoxForeColor", "#BDCEE5");
            m_settings.Add("LabelForeColor", "#BDCEE5");

            m_settings.Add("GridColor", "#4371AD");

            m_settings.Add("ListBackColor", "#213754");
            m_settings.Add("ListForeColor", "#BDCEE5");
            m_settings.Add("ListSelectedBackColor", "#325481");
            m_settings.Add("ListSelectedForeColor", "#FFFF00");
            
            m_settings.Add("InboxButtonText", "#FFFFF8");
            m_settings.Add("InboxButtonTextHighlight", "#FFFF00");

            m_settings.Add("StartMenuBackground", @"Default\background.jpg");
            m_settings.Add("StartMenuMessages", @"Default\messages_menu.png");
            m_settings.Add("StartMenuGallery", @"Default\gallery_menu.png");
            m_settings.Add("StartMenuCompose", @"Default\compose_menu.png");
            m_settings.Add("StartMenuSettings", @"Default\settings_menu.png");
            m_settings.Add("StartMenuExit", @"Default\exit_menu.png");

            m_settings.Add("InboxBackground", @"Default\background.jpg");
            m_settings.Add("InboxHeader", @"Default\Inbox_header.png");
            m_settings.Add("InboxSent", @"Default\Inbox_btn_lt.png");
            m_settings.Add("InboxInbox", @"Default\Inbox_btn_cr.png");
            m_settings.Add("InboxSaved", @"Default\Inbox_btn_rt.png");
            

            // If the chosen skin file does not exist or is not well-formed XML, the defaults above
            // stay in force. m_settingsPath is still set, so Update will write the file at that path.
            string skin = DefaultSkin;
            m_settingsPath = Path.Combine(SkinFolder, skin + ".xml");
            if (File.Exists(m_settingsPath)) {

                XmlDocument doc = new XmlDocument();
                try {
                    doc.Load(m_settingsPath);
                }
                catch (XmlException) {
                    return;
                }
                // Only add elements under /configuration/Skin are read, the same layout Update
                // writes, so a saved file loads back the same values.
                XmlNodeList nodeList = doc.SelectNodes("/configuration/Skin/add");
                if (m_settings == null) {
                    m_settings = new NameValueCollection();
                }
                string value;

                foreach (XmlNode node in nodeList) {
                    value = node.Attributes.GetNamedItem("value").Value;
                    // Empty or whitespace values are skipped so they keep the default; a key
                    // already present is removed first so the file's value replaces the default
                    // instead of being appended as a second value.
                    if (!string.IsNullOrEmpty(value.Trim())) {
                        if (!string.IsNullOrEmpty(m_settings.Get(node.Attributes.GetNamedItem("key").Value))) {
                            m_settings.Remove(node.Attributes.GetNamedItem("key").Value);
                        }

                        m_settings.Add(node.Attributes.GetNamedItem("key").Value, node.Attributes.GetNamedItem("value").Value);
                    }
                }
            }
        }

        /// <summary>
        /// Changes the look of the controls on the board for all controls
        /// on the form in a recursive manner where any special controls that
        /// need special attention can be handled.
        /// </summary>
        /// <param name="frm"></param>
        public static void SetUIColors(Control frm) {
            // isSP chooses TextBoxBackColorSP over TextBoxBackColorPPC for the input controls
            // below.
            bool isSP = EnvironmentEx.PlatformName == Platform.SmartPhone;

            frm.BackColor = FormBackColor;

            // Walks the control tree breadth-first with a queue of child collections, so controls
            // nested in panels, tab pages and group boxes are reached without recursion; each
            // control's children are queued whatever its type.
            Queue cache = new Queue();
            cache.Enqueue(frm.Controls);
            while (cache.Count > 0) {
                Control.ControlCollection collection = ((Control.ControlCollection)cache.Dequeue());
                if (collection != null && collection.Count != 0) {

                    foreach (Control c in collection) {
                        // Types are compared exactly with GetType().Equals, so subclasses of the
                        // listed controls keep their colors, though their children are still
                        // visited.
                        if (c.GetType().Equals(typeof(TextBox)) || c.GetType().Equals(typeof(NumericUpDown)) || c.GetType().Equals(typeof(ComboBox))) {
                            if (isSP) {
                                c.BackColor = TextBoxBackColorSP;
                            }
                            else {
                                c.BackColor = TextBoxBackColorPPC;
                            }
                            c.ForeColor = TextBoxForeColor;
                        }
                        else if (c.GetType().Equals(typeof(Label)) || c.GetType().Equals(typeof(CheckBox)) || c.GetType().Equals(typeof(Panel)) || c.GetType().Equals(typeof(PictureBox)) || c.GetType().Equals(typeof(TabPage)) || c.GetType().Equals(typeof(OpenNETCF.Windows.Forms.GroupBox)) || c.GetType().Equals(typeof(LinkLabel)) ) {
                            c.BackColor = FormBackColor;
                            c.ForeColor = LabelForeColor;
                        }
                        cache.Enqueue(c.Controls);
                    }
                }
            }
        }

        /// <summary>
        /// Overwrites the file at m_settingsPath with every current key and value in the
        /// /configuration/Skin/add layout that RefreshSkin reads; defaults the file did not
        /// override are written too, so the saved file afterwards holds the full set.
        /// </summary>
        public static void Update() {
            //we want to save the values we are setting since skins can be modified     
            XmlTextWriter writer = new XmlTextWriter(m_settingsPath, Encoding.UTF8);
            writer.WriteStartDocument();
            writer.WriteStartElement("configuration");
            writer.WriteStartElement("Skin");
            // Reading by position with GetKey and Get gives one value per key, because RefreshSkin
            // never stores two values under the same key.
            for (int i = 0; i < m_settings.Count; i++) {
                writer.WriteStartElement("add");
                writer.WriteStartAttribute("key", String.Empty);
                writer.WriteString(m_settings.GetKey(i));
                writer.WriteEndAttribute();

                writer.WriteStartAttribute("value", String.Empty);
                writer.WriteString(m_settings.Get(i));
                writer.WriteEndAttribute();

                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.Close();
        }

        #region "Properties"

        /// <summary>
        /// Each color getter converts its hex string through SkinHelper.HexToColor on every read;
        /// nothing is cached, so values loaded by a later RefreshSkin are seen at once.
        /// </summary>
        public static Color TextBoxBackColorSP {
            get {
                return SkinHelper.HexToColor(m_settings.Get("TextBoxBackColorSP"));
            }
        }

        public static Color TextBoxBackColorPPC {
            get {
                return SkinHelper.HexToColor(m_settings.Get("TextBoxBackColorPPC"));
            }
        }

        public static Color FormBackColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("FormBackColor"));
            }
        }

        public static Color TextBoxForeColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("TextBoxForeColor"));
            }
        }

        public static Color LabelForeColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("LabelForeColor"));
            }
        }

        public static Color GridColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("GridColor"));
            }
        }

        public static Color ListForeColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("ListForeColor"));
            }
        }

        public static Color ListBackColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("ListBackColor"));
            }
        }

        public static Color ListSelectedBackColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("ListSelectedBackColor"));
            }
        }

        public static Color ListSelectedForeColor {
            get {
                return SkinHelper.HexToColor(m_settings.Get("ListSelectedForeColor"));
            }
        }

        public static Color InboxButtonText {
            get {
                return SkinHelper.HexToColor(m_settings.Get("InboxButtonText"));
            }
        }

        public static Color InboxButtonTextHighlight {
            get {
                return SkinHelper.HexToColor(m_settings.Get("InboxButtonTextHighlight"));
            }
        }

        /// <summary>
        /// Loads a new Bitmap on each call, so callers own and should dispose the image; returns
        /// null when the file does not exist, which every image property passes on.
        /// </summary>
        private static Image getThemeImage(string param) {
            string imgPath = SkinFolder + m_settings.Get(param);
            if (File.Exists(imgPath)) {
                return new Bitmap(imgPath);
            }            
            
            return null;
        }

        public static Image StartMenuBackground {
            get { return getThemeImage("StartMenuBackground"); }
        }

        public static Image StartMenuMessages {
            get { return getThemeImage("StartMenuMessages"); }
        }

        public static Image StartMenuGallery {
            get { return getThemeImage("StartMenuGallery"); }
        }

        public static Image StartMenuCompose {
            get { return getThemeImage("StartMenuCompose"); }
        }

        public static Image StartMenuSettings {
            get { return getThemeImage("StartMenuSettings"); }
        }

        public static Image StartMenuExit {
            get { return getThemeImage("StartMenuExit"); }
        }

        public static Image InboxBackground {
            get { return getThemeImage("InboxBackground"); }
        }

        public static Image InboxHeader {
            get { return getThemeImage("InboxHeader"); }
        }

        public static Image InboxSent {
            get { return getThemeImage("InboxSent"); }
        }

        public static Image InboxInbox {
            get { return getThemeImage("InboxInbox"); }
        }

        public static Image InboxSaved {
            get { return getThemeImage("InboxSaved"); }
        }
        #endregion

    }
}
