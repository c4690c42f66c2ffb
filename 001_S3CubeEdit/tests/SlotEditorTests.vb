<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 and Form2 through their default instances, as the program joins them, against
''' slot keys that each test writes and removes again.
''' </summary>
Public Class SlotEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Full registry path with the hive name, as Registry.SetValue and GetValue need; Dispose
    ''' deletes under Registry.LocalMachine, so it repeats the same path without the hive part.
    ''' </summary>
    Private Const Biotouch As String = "HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\"
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own unused temp
    ''' folder, and Dispose removes it recursively only if the test created it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "s3cube-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Subkeys below the Biotouch key that Dispose deletes; a key can be listed twice, which is
    ''' harmless because the delete ignores a key that is already gone.
    ''' </summary>
    Private ReadOnly slotKeys As New List(Of String)

    Private ReadOnly Property Sides As Global.S3CubeEdit.Form1
        Get
            Return Global.S3CubeEdit.My.MyProject.Forms.Form1
        End Get
    End Property

    Private ReadOnly Property Slot As Global.S3CubeEdit.Form2
        Get
            Return Global.S3CubeEdit.My.MyProject.Forms.Form2
        End Get
    End Property

    Public Sub New()
        Sides.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting a My.Forms default instance to Nothing discards it, so the next test's first
        ' access builds fresh forms instead of inheriting text, selection or visibility.
        Global.S3CubeEdit.My.MyProject.Forms.Form2 = Nothing
        Global.S3CubeEdit.My.MyProject.Forms.Form1 = Nothing
        For Each key In slotKeys
            ' False stops the delete from throwing when a listed key was never written.
            Registry.LocalMachine.DeleteSubKeyTree("Software\HTC\Biotouch\" & key, False)
        Next
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    Private Sub Store(side As String, app As String, name As String, value As String)
        ' The key is recorded before the write, so cleanup still covers a key that SetValue
        ' created partway.
        slotKeys.Add(side & "\" & app)
        Registry.SetValue(Biotouch & side & "\" & app, name, value)
    End Sub

    Private Shared Sub ClickOn(picture As Control)
        ' PictureBox has no PerformClick, so the protected Control.OnClick is invoked by
        ' reflection to raise Click as a mouse click would.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picture, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Opens the folders of a path from the tree's root down, as a user expands each in turn,
    ''' and gives the node of its last part.
    ''' </summary>
    Private Function Reveal(fullPath As String) As TreeNode
        Dim node = Slot.TreeView1.Nodes(0)
        ' Splitting on "/" with RemoveEmptyEntries drops the empty first part of an absolute path
        ' such as "/tmp/x", and First throws if a part has no matching child.
        For Each part In fullPath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            ' Each node is expanded before its children are searched, because the children only
            ' exist after an expand.
            node.Expand()
            node = node.Nodes.Cast(Of TreeNode)().First(Function(child) child.Text = part)
        Next
        Return node
    End Function

    <Fact>
    Public Sub SlotsReadSideOneUntilAnotherSideIsPicked()
        ' Each side key gets a different App0 path, so TextBox1 shows which side was read.
        Dim sideKeys = {"APLauncher", "APLauncher2", "APLauncher3"}
        For Each side In sideKeys
            Store(side, "App0", "Path", "\Windows\" & side & ".exe")
        Next
        ClickOn(Sides.PictureBox1)
        Assert.Equal("\Windows\APLauncher.exe", Slot.TextBox1.Text)
        ' Indices 2, 1, 0 make each pick differ from the one before, and ending on 0 checks that
        ' picking the first side explicitly goes back to it.
        For index = 2 To 0 Step -1
            Sides.ComboBox1.SelectedIndex = index
            ClickOn(Sides.PictureBox1)
            Assert.Equal("\Windows\" & sideKeys(index) & ".exe", Slot.TextBox1.Text)
        Next
    End Sub

    <Fact>
    Public Sub EachPictureOpensItsOwnSlotAndAMissingValueShowsEmpty()
        For n = 1 To 12
            Store("APLauncher", "App" & (n - 1), "Path", "\slot" & n & ".exe")
        Next
        ' Only App11 gets Param and IconPath, so after the last click (PictureBox12, App11) boxes
        ' 2 and 3 show them, and IconPressPath, never stored, reads as "".
        Store("APLauncher", "App11", "Param", "-quiet")
        Store("APLauncher", "App11", "IconPath", "\Icons\slot.brn")
        For n = 1 To 12
            ClickOn(Sides.Controls("PictureBox" & n))
            Assert.Equal("\slot" & n & ".exe", Slot.TextBox1.Text)
        Next
        Assert.Equal("-quiet", Slot.TextBox2.Text)
        Assert.Equal("\Icons\slot.brn", Slot.TextBox3.Text)
        Assert.Equal("", Slot.TextBox4.Text)
        Assert.True(Slot.Visible)
    End Sub

    <Fact>
    Public Sub BrowseFillsThePathFromTheTreeAndCancelFillsNothing()
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "app.exe"), "")
        ClickOn(Sides.PictureBox1)
        Slot.Button2.PerformClick()
        Assert.True(Slot.TreeView1.Visible)
        Slot.TreeView1.SelectedNode = Reveal(Path.Combine(folder, "app.exe"))
        Slot.SelectButton.PerformClick()
        ' Replace turns a "/"-separated temp path into the backslash form the path box is expected
        ' to hold.
        Dim chosen = folder.Replace("/"c, "\"c) & "\app.exe"
        Assert.Equal(chosen, Slot.TextBox1.Text)
        Assert.False(Slot.TreeView1.Visible)

        Slot.Button2.PerformClick()
        ' The root is selected before Cancel to show that Cancel ignores the selection.
        Slot.TreeView1.SelectedNode = Slot.TreeView1.Nodes(0)
        Slot.CancelButton.PerformClick()
        Assert.Equal(chosen, Slot.TextBox1.Text)
        Assert.False(Slot.TreeView1.Visible)
        Assert.False(Slot.SelectButton.Visible)
    End Sub

    <Fact>
    Public Sub SaveWritesTheFourBoxesToTheSidesSlotAndGoesBack()
        ' No Store call writes this key, so it is listed for cleanup by hand.
        slotKeys.Add("APLauncher3\App3")
        ' Index 2 picks the third side, APLauncher3, and picture n maps to App(n-1), so
        ' PictureBox4 is App3.
        Sides.ComboBox1.SelectedIndex = 2
        ClickOn(Sides.PictureBox4)
        Slot.TextBox1.Text = "\Windows\calc.exe"
        Slot.TextBox2.Text = "/s"
        Slot.TextBox3.Text = "\Icons\calc.brn"
        Slot.TextBox4.Text = "\Icons\calc_press.brn"
        Slot.Button1.PerformClick()
        Assert.False(Slot.Visible)
        Assert.Equal("\Windows\calc.exe", Registry.GetValue(Biotouch & "APLauncher3\App3", "Path", Nothing))
        Assert.Equal("/s", Registry.GetValue(Biotouch & "APLauncher3\App3", "Param", Nothing))
        Assert.Equal("\Icons\calc.brn", Registry.GetValue(Biotouch & "APLauncher3\App3", "IconPath", Nothing))
        Assert.Equal("\Icons\calc_press.brn", Registry.GetValue(Biotouch & "APLauncher3\App3", "IconPressPath", Nothing))

        ' Opening another slot and coming back shows that the boxes are read again from the
        ' registry.
        ClickOn(Sides.PictureBox1)
        ClickOn(Sides.PictureBox4)
        Assert.True(Slot.Visible)
        Assert.Equal({"\Windows\calc.exe", "/s", "\Icons\calc.brn", "\Icons\calc_press.brn"},
                     {Slot.TextBox1.Text, Slot.TextBox2.Text, Slot.TextBox3.Text, Slot.TextBox4.Text})
    End Sub

    <Fact>
    Public Sub BackShowsTheSidesAgain()
        ClickOn(Sides.PictureBox1)
        Slot.MenuItem1.PerformClick()
        Assert.False(Slot.Visible)
        Assert.True(Sides.Visible)
    End Sub

    <Fact>
    Public Sub StripExtraSlashDropsOnlyTheLeadingSlashOfALongerPath()
        ' "\\Temp\a.exe" loses one leading backslash, a lone "\" stays, and a path with no leading
        ' backslash is unchanged.
        Assert.Equal("\Temp\a.exe", Slot.stripExtraSlash("\\Temp\a.exe"))
        Assert.Equal("\", Slot.stripExtraSlash("\"))
        Assert.Equal("Temp\a.exe", Slot.stripExtraSlash("Temp\a.exe"))
    End Sub

    <Fact>
    Public Sub ExpandListsFoldersWithAPlusBoxBeforeFilesAndReadsTheDiskAgain()
        Directory.CreateDirectory(Path.Combine(folder, "zeta"))
        File.WriteAllText(Path.Combine(folder, "alpha.brn"), "")
        ClickOn(Sides.PictureBox1)
        Dim node = Reveal(folder)
        ' Reveal expands only the ancestors, so the folder's own entries appear after this Expand.
        node.Expand()
        Assert.Equal({"zeta", "alpha.brn"}, node.Nodes.Cast(Of TreeNode)().Select(Function(child) child.Text))
        ' Folders use image 1 and files image 2, and the empty folder still holds one child so
        ' that it shows a plus box.
        Assert.Equal(1, node.Nodes(0).ImageIndex)
        Assert.Equal(1, node.Nodes(0).Nodes.Count)
        Assert.Equal(2, node.Nodes(1).ImageIndex)

        node.Collapse()
        ' Collapsing, adding a file and expanding again gives 3 entries, so each expand rebuilds
        ' the list from the disk.
        File.WriteAllText(Path.Combine(folder, "beta.brn"), "")
        node.Expand()
        Assert.Equal(3, node.Nodes.Count)
    End Sub

    <Fact>
    Public Sub EachBrowseButtonFillsOnlyItsOwnBox()
        Directory.CreateDirectory(folder)
        ClickOn(Sides.PictureBox1)
        ' Buttons and boxes pair by position: Button2 with TextBox1, Button3 with TextBox3 and
        ' Button4 with TextBox4.
        Dim boxes = {Slot.TextBox1, Slot.TextBox3, Slot.TextBox4}
        Dim buttons = {Slot.Button2, Slot.Button3, Slot.Button4}
        ' The selection is set once and reused on every pass.
        Slot.TreeView1.SelectedNode = Reveal(folder)
        For index = 0 To 2
            For Each box In boxes
                ' Clearing all boxes on each pass means only the box filled on that pass can hold
                ' the folder path.
                box.Text = ""
            Next
            buttons(index).PerformClick()
            Slot.SelectButton.PerformClick()
            For other = 0 To 2
                Assert.Equal(If(other = index, folder.Replace("/"c, "\"c), ""), boxes(other).Text)
            Next
        Next
    End Sub
End Class
