/*
 * Wraps a shell notification that has two soft keys. Setting Visible to true makes sure the one
 * shared sink window exists, enters the instance in a static map keyed by its id, and passes a
 * filled SHNOTIFICATIONDATA to SHNotificationAdd. Setting it to false removes the notification
 * from the shell and drops the instance from the map. The sink window is given that same map when
 * it is created, and it raises this class's events through the internal On... methods. Icon,
 * caption, text and soft keys are read only at the moment the notification is shown.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;

namespace syritia.windowsce.forms
{
    /// <summary>
    /// What a soft key does to its notification when pressed.
    /// </summary>
    public enum SoftKeyType
    {
        /// <summary>
        /// Each value is passed unchanged as the soft key's grfFlags. Dismiss is 0, which is also
        /// what a missing key gets.
        /// </summary>
        Dismiss = 0,
        Hide = 1,
        StayOpen = 2,
        Submit = 4,
        Disabled = 8
    }

    /// <summary>
    /// An immutable pair, set once by the constructor. The title becomes the key's label and the
    /// type becomes its flags.
    /// </summary>
    public class NotificationSoftKey
    {
        private SoftKeyType m_type;
        private string m_title;

        public NotificationSoftKey(SoftKeyType type, string title)
        {
            m_type = type;
            m_title = title;
        }

        public SoftKeyType Type
        {
            get { return m_type; }
        }

        public string Title
        {
            get { return m_title; }
        }
    }

    /// <summary>
    /// Carries whether the balloon is now shown.
    /// </summary>
    public class BalloonChangedEventArgs : EventArgs
    {
        private bool m_visible;

        public BalloonChangedEventArgs(bool visible)
        {
            m_visible = visible;
        }

        public bool Visible
        {
            get { return m_visible; }
        }
    }

    public class ResponseSubmittedEventArgs : EventArgs
    {
        private string m_response;

        public ResponseSubmittedEventArgs(string response)
        {
            m_response = response;
        }

        public string Response
        {
            get { return m_response; }
        }
    }

    /// <summary>
    /// A notification of the shell with two soft keys. Visible = true adds it to the shell, with
    /// the command (id &lt;&lt; 8) | 0 for the left key and (id &lt;&lt; 8) | 1 for the right one;
    /// the shell sends them, and its notification events, to one sink window that decodes them
    /// into this class's events.
    /// </summary>
    public class NotificationWithSoftKeys
    {
        /// <summary>
        /// One class id shared by every instance. Together with dwID, it names a notification both
        /// when adding it and when removing it.
        /// </summary>
        private static readonly Guid m_clsid = new Guid("5A0E8C3B-6F1D-4C7E-9B2A-3D4E5F607182");
        /// <summary>
        /// Holds only the instances that are currently shown. The sink window is handed this same
        /// dictionary, so entries added or removed here are what it sees.
        /// </summary>
        private static Dictionary<int, NotificationWithSoftKeys> m_notifications = new Dictionary<int, NotificationWithSoftKeys>();
        /// <summary>
        /// Created on first show by RegisterMessageWindow. It is shared by all instances and is
        /// never replaced.
        /// </summary>
        private static NotificationMessageWindow m_messageWindow;
        /// <summary>
        /// Pre-incremented in the constructor, so the first instance gets id 1, the next 2, and so
        /// on.
        /// </summary>
        private static int m_lastId = 0;

        private int m_id;
        private bool m_visible;
        private Icon m_icon;
        private string m_caption = string.Empty;
        private string m_text = string.Empty;
        private NotificationSoftKey m_leftSoftKey;
        private NotificationSoftKey m_rightSoftKey;

        public event EventHandler<BalloonChangedEventArgs> BalloonChanged;
        public event EventHandler<ResponseSubmittedEventArgs> ResponseSubmitted;
        public event EventHandler<SpinnerClickEventArgs> SpinnerClick;
        public event EventHandler LeftSoftKeyClick;
        public event EventHandler RightSoftKeyClick;

        public NotificationWithSoftKeys()
        {
            m_id = ++m_lastId;
        }

        public Icon Icon
        {
            get { return m_icon; }
            set { m_icon = value; }
        }

        public string Caption
        {
            get { return m_caption; }
            set { m_caption = value; }
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = value; }
        }

        public NotificationSoftKey LeftSoftKey
        {
            get { return m_leftSoftKey; }
            set { m_leftSoftKey = value; }
        }

        public NotificationSoftKey RightSoftKey
        {
            get { return m_rightSoftKey; }
            set { m_rightSoftKey = value; }
        }

        public bool Visible
        {
            get { return m_visible; }
            set
            {
                // Returning early on an unchanged value keeps a second true from adding a
                // duplicate and a second false from removing twice.
                if (value == m_visible)
                {
                    return;
                }
                // A local copy, because the native remove call takes the class id by ref and a
                // static readonly field cannot be passed that way.
                Guid clsid = m_clsid;
                if (value)
                {
                    // Must run before hwndSink is read below, or m_messageWindow would still be
                    // null.
                    RegisterMessageWindow();
                    // Entered into the shared map so the sink window can reach this instance from
                    // its id.
                    m_notifications[m_id] = this;
                    SHNOTIFICATIONDATA data = new SHNOTIFICATIONDATA();
                    // cbStruct is the marshalled size of the record, not the managed one.
                    data.cbStruct = (uint)Marshal.SizeOf(typeof(SHNOTIFICATIONDATA));
                    data.dwID = (uint)m_id;
                    data.npPriority = NativeAPI.SHNP_INFORM;
                    // With no icon, a null handle is sent.
                    data.hicon = m_icon != null ? m_icon.Handle : IntPtr.Zero;
                    data.grfFlags = NativeAPI.SHNF_HASMENU;
                    data.clsid = clsid;
                    data.hwndSink = m_messageWindow.Hwnd;
                    // Text goes in as the HTML body, so the shell reads it as HTML.
                    data.pszHTML = m_text;
                    data.pszTitle = m_caption;
                    // Positions 0 and 1 are what tell left from right in the command the shell
                    // sends back.
                    data.leftSoftKey = SoftKey(m_leftSoftKey, 0);
                    data.rightSoftKey = SoftKey(m_rightSoftKey, 1);
                    NativeAPI.SHNotificationAdd(ref data);
                }
                else
                {
                    NativeAPI.SHNotificationRemove(ref clsid, (uint)m_id);
                    m_notifications.Remove(m_id);
                }
                // The stored state changes only after the native add or remove has been called.
                m_visible = value;
            }
        }

        /// <summary>
        /// Builds a soft key record whose command packs the id above the position. For id 3, the
        /// right key gets (3 &lt;&lt; 8) | 1 = 769. A null key still gets its command, but with no
        /// title and flags 0.
        /// </summary>
        private SOFTKEYNOTIFY SoftKey(NotificationSoftKey key, int position)
        {
            SOFTKEYNOTIFY softKey = new SOFTKEYNOTIFY();
            softKey.wpCmd = new IntPtr((m_id << 8) | position);
            if (key != null)
            {
                softKey.pszTitle = key.Title;
                softKey.grfFlags = (uint)key.Type;
            }
            return softKey;
        }

        /// <summary>
        /// Creates, once, the sink window over all notifications by id.
        /// </summary>
        public static void RegisterMessageWindow()
        {
            if (m_messageWindow == null)
            {
                m_messageWindow = new NotificationMessageWindow(m_notifications);
            }
        }

        /// <summary>
        /// These On... methods are internal entry points for the sink window. Each raises its event
        /// only when there are subscribers, so with none it does nothing.
        /// </summary>
        internal void OnBalloonChanged(BalloonChangedEventArgs e)
        {
            if (BalloonChanged != null)
            {
                BalloonChanged(this, e);
            }
        }

        internal void OnResponseSubmitted(ResponseSubmittedEventArgs e)
        {
            if (ResponseSubmitted != null)
            {
                ResponseSubmitted(this, e);
            }
        }

        internal void OnSpinnerClick(SpinnerClickEventArgs e)
        {
            if (SpinnerClick != null)
            {
                SpinnerClick(this, e);
            }
        }

        internal void OnLeftSoftKeyClick(EventArgs e)
        {
            if (LeftSoftKeyClick != null)
            {
                LeftSoftKeyClick(this, e);
            }
        }

        internal void OnRightSoftKeyClick(EventArgs e)
        {
            if (RightSoftKeyClick != null)
            {
                RightSoftKeyClick(this, e);
            }
        }
    }
}
