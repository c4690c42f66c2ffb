Imports Microsoft.Win32
''' <summary>
''' Main window with a side picker and twelve slot pictures. Each picture fills Form2's four text
''' boxes from one registry key, then shows Form2.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Registry subkey name of the chosen side under HKEY_LOCAL_MACHINE\Software\HTC\Biotouch. Load
    ''' and the combo box set it, so it is never Nothing once the form has loaded.
    ''' </summary>
    Public ThisSide As String
    ''' <summary>
    ''' Subkey name of the last slot opened, from "App0" to "App11". Each click handler overwrites
    ''' it before building key paths.
    ''' </summary>
    Public WhichButton As String
    ''' <summary>
    ''' Slot names are zero-based, so PictureBox N opens App(N-1). The pictures run down columns of
    ''' four. For example, PictureBox7 at (94, 161) is column 2, row 3, which is App6.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App0", "Path", ""), String)
        ' This must be set before the reads below, because they build their key path from it.
        WhichButton = "App0"
        ' Example: with Side 2 chosen, this reads value Path from
        ' HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher2\App0. A missing value gives the ""
        ' default. A missing key gives Nothing.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        ' All four boxes are overwritten before Show, so no value from an earlier slot is left
        ' showing.
        Form2.Show()
    End Sub

    ''' <summary>
    ''' Same steps as PictureBox1, for slot App1.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App1", "Path", ""), String)
        ' Under the rule given on PictureBox1, App1 is the slot opened by PictureBox2, so this
        ' handler differs from the first only in this one name.
        WhichButton = "App1"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        ' Show is modeless, so this handler returns at once and Form1 stays usable. Clicking
        ' another slot while Form2 is open rewrites its four boxes in place instead of opening a
        ' second window.
        Form2.Show()
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App2", "Path", ""), String)
        ' Example: PictureBox3 gives App2, so with Side 3 chosen the four reads below all target
        ' the key ending in APLauncher3\App2.
        WhichButton = "App2"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App3", "Path", ""), String)
        WhichButton = "App3"
        ' Form2 is referenced by its type name, which in Visual Basic means the default instance.
        ' All twelve handlers fill that same form, and if the user has closed it, the next access
        ' here builds a fresh one before the boxes are set.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox5.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App4", "Path", ""), String)
        WhichButton = "App4"
        ' Example: with Side 1 chosen, ThisSide is APLauncher and WhichButton is App4, so the key
        ' path ends in APLauncher\App4. Every slot key sits directly under the side subkey, and
        ' only this last part changes from handler to handler.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox6.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App5", "Path", ""), String)
        WhichButton = "App5"
        ' Registry.GetValue can throw a SecurityException when the process may not read the key
        ' under HKEY_LOCAL_MACHINE. No handler catches it, so the exception leaves the handler
        ' before Show runs.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox7.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App6", "Path", ""), String)
        WhichButton = "App6"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        ' CType on the returned Object turns a numeric value into its decimal text. A multi-string
        ' value, however, comes back as a String array, so this conversion throws
        ' InvalidCastException for it.
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox8.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App7", "Path", ""), String)
        WhichButton = "App7"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        ' Each GetValue call opens the key on its own. The four reads are therefore separate, and
        ' if the key vanished between them, the later reads would return Nothing.
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox9.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App8", "Path", ""), String)
        WhichButton = "App8"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox10.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App9", "Path", ""), String)
        WhichButton = "App9"
        ' All four reads rebuild the same path from the two fields, and nothing can change either
        ' field partway through. The handler runs on the UI thread, so the combo box event cannot
        ' fire until it returns.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    Private Sub PictureBox11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox11.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App10", "Path", ""), String)
        ' App10 and App11 are the only two-digit slot names. Because the key name is built by
        ' plain concatenation, no padding is involved, and App10 stays a different key from App1.
        WhichButton = "App10"
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    ''' <summary>
    ''' Last slot. App11 ends the zero-based range of twelve.
    ''' </summary>
    Private Sub PictureBox12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox12.Click
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\APLauncher\App11", "Path", ""), String)
        WhichButton = "App11"
        ' Example: with Side 3 chosen, this handler reads all four values from the key ending in
        ' APLauncher3\App11.
        Form2.TextBox1.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Path", ""), String)
        Form2.TextBox2.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "Param", ""), String)
        Form2.TextBox3.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPath", ""), String)
        Form2.TextBox4.Text = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & ThisSide & "\" & WhichButton, "IconPressPath", ""), String)
        Form2.Show()
    End Sub

    ''' <summary>
    ''' The texts compared here must match the items added in the designer exactly. Any other text
    ''' leaves ThisSide at its previous value.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Changing the side rereads no slot, because this handler does not touch Form2. If Form2
        ' is open, it keeps showing the values from the previous side until a picture is clicked
        ' again.
        If ComboBox1.Text = "Side 1" Then
            ' Side 1 uses the unnumbered subkey name. Sides 2 and 3 append their number.
            ThisSide = "APLauncher"
        ElseIf ComboBox1.Text = "Side 2" Then
            ' Example: after picking Side 2, a click on PictureBox5 reads from the key ending in
            ' APLauncher2\App4.
            ThisSide = "APLauncher2"
        ElseIf ComboBox1.Text = "Side 3" Then
            ' Side 3 is the last caption with a branch. A fourth side would need its own ElseIf
            ' here before any slot click could reach its subkey.
            ThisSide = "APLauncher3"
        End If
    End Sub

    ''' <summary>
    ''' Only this handler and the combo box handler assign ThisSide. WhichButton, by contrast, stays
    ''' Nothing until the first slot click sets it.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The designer selects no item, so this default makes slot clicks read side 1 until a side
        ' is picked. Without it, ThisSide would be Nothing and the key path would have no side
        ' part.
        ThisSide = "APLauncher"
    End Sub
    ''' <summary>
    ''' Application.Exit closes every open form, Form2 included, and then ends the message loop.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        'Exit
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The message box is modal and titled About. Its steps mention saving, exiting and a soft
    ''' reset, but Form1 itself does none of them, since it only reads the registry and shows Form2.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        'Show the instructions
        MsgBox("Choose what side you would like to edit. Click on the Icon Box you would like to change. Change directories. Save, Exit, Soft Reset. Enjoy! Special thanks goes to ForumHelper01.", , "About")
    End Sub
End Class
