/*
 * Turns native notification window messages into events on NotificationWithSoftKeys objects,
 * looked up by ID in a dictionary supplied by the creator. WM_NOTIFY carries balloon show and
 * dismiss, link selection and spinner steps, while WM_COMMAND carries soft-key clicks. Every
 * message, handled or not, is then passed to the base WndProc.
 */
using System;
using System.Collections.Generic;
using Microsoft.WindowsCE.Forms;

namespace syritia.windowsce.forms
{
    /// <summary>
    /// Converts WndProc() notificaiton events to Notification objcts via
    /// the Notificaiton.OnXXXXX() methods.
    /// This MessageWindow should only be created during 
    /// Notification.RegisterMessageWindow().
    /// </summary>
    internal class NotificationMessageWindow : MessageWindow
    {
        /// <summary>
        /// Held by reference, so notifications the creator adds later are found here; an ID that is
        /// not in it makes the indexer throw KeyNotFoundException.
        /// </summary>
        Dictionary<int, NotificationWithSoftKeys> m_notifications;

        public NotificationMessageWindow(
            Dictionary<int, NotificationWithSoftKeys> notifications)
        {
            m_notifications = notifications;
        }

        protected override void WndProc(ref Message m)
        {
            switch (m.Msg)
            {
                case NativeAPI.WM_NOTIFY:
                    NMSHN nmshn = (NMSHN)System.Runtime.InteropServices.
                        Marshal.PtrToStructure(m.LParam, typeof(NMSHN));
                    NotificationWithSoftKeys notification =
                        m_notifications[nmshn.idFrom];
                    SHNN shnNotification = nmshn.code;
                    if (shnNotification == SHNN.DISMISS)
                    {
                        notification.OnBalloonChanged(
                            new BalloonChangedEventArgs(false));
                    }
                    else if (shnNotification == SHNN.SHOW)
                    {
                        notification.OnBalloonChanged(
                            new BalloonChangedEventArgs(true));
                    }
                    else if (shnNotification == SHNN.LINKSEL)
                    {
                        // For a link selection, union1 points to a Unicode string holding the link
                        // target.
                        string href = 
                            System.Runtime.InteropServices.Marshal.PtrToStringUni(
                            nmshn.union1);
                        notification.OnResponseSubmitted(
                            new ResponseSubmittedEventArgs(href));
                    }
                    else if (shnNotification == SHNN.NAVNEXT)
                    {
                        notification.OnSpinnerClick(
                            new SpinnerClickEventArgs(true));
                    }
                    else if (shnNotification == SHNN.NAVPREV)
                    {
                        notification.OnSpinnerClick(
                            new SpinnerClickEventArgs(false));
                    }
                    break;
                case NativeAPI.WM_COMMAND:
                    // Only the low 16 bits count: the high byte of those is the notification ID
                    // and the low byte is the soft-key position. For wParam 0x0301, nId is 3 and
                    // position is 1, a right soft-key click.
                    uint wParam = (uint)m.WParam.ToInt32() & 0x0000ffff;
                    int nId = (int)wParam >> 8;
                    byte position = (byte)(wParam & 0x000000ff);
                    NotificationWithSoftKeys notif = m_notifications[nId];
                    // Position 0 is the left soft key; any other value is treated as the right
                    // one.
                    if (position == 0)
                    {
                        notif.OnLeftSoftKeyClick(EventArgs.Empty);
                    }
                    else
                    {
                        notif.OnRightSoftKeyClick(EventArgs.Empty);
                    }
                    break;
            }
            base.WndProc(ref m);
        }
    }
}
