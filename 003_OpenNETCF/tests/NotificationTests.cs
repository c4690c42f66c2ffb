/*
 * Shows one notification, then calls the sink window's protected WndProc by reflection with
 * WM_COMMAND messages built like the soft keys' commands. It checks that each command reaches the
 * matching click handler. Once the notification is hidden, the same command for its id makes
 * WndProc throw, which reflection wraps in TargetInvocationException.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.WindowsCE.Forms;
using syritia.windowsce.forms;
using Xunit;

public class NotificationTests
{
    [Fact]
    public void SoftKeyCommandsReachTheirNotificationThroughTheSinkWindow()
    {
        NotificationWithSoftKeys notification = new NotificationWithSoftKeys();
        notification.Caption = "Picture Mail";
        notification.Text = "You have Picture Mail!";
        notification.LeftSoftKey = new NotificationSoftKey(SoftKeyType.Dismiss, "Download");
        notification.RightSoftKey = new NotificationSoftKey(SoftKeyType.Dismiss, "Dismiss");
        List<string> clicks = new List<string>();
        notification.LeftSoftKeyClick += delegate { clicks.Add("left"); };
        notification.RightSoftKeyClick += delegate { clicks.Add("right"); };
        notification.Visible = true;

        BindingFlags hidden = BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
        // A static field, so it is read with a null target.
        MessageWindow sink = (MessageWindow)typeof(NotificationWithSoftKeys).GetField("m_messageWindow", hidden).GetValue(null);
        int id = (int)typeof(NotificationWithSoftKeys).GetField("m_id", hidden).GetValue(notification);
        MethodInfo wndProc = typeof(MessageWindow).GetMethod("WndProc", hidden);
        // The right key is sent first, so the recorded order shows the position bits, not the send
        // order, choose the handler.
        foreach (int position in new[] { 1, 0 })
        {
            Message command = new Message();
            command.HWnd = sink.Hwnd;
            // 0x0111 is WM_COMMAND, and the wParam is packed the same way SoftKey packs it.
            command.Msg = 0x0111;
            command.WParam = new IntPtr((id << 8) | position);
            wndProc.Invoke(sink, new object[] { command });
        }
        notification.Visible = false;

        Assert.Equal(new[] { "right", "left" }, clicks);
        Assert.Throws<TargetInvocationException>(() => wndProc.Invoke(sink, new object[] { new Message { Msg = 0x0111, WParam = new IntPtr(id << 8) } }));
    }
}
