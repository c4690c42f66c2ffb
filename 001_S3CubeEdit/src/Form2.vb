' Edits four registry string values (Path, IconPath, IconPressPath, Param) for one entry whose key
' is picked by Form1.ThisSide and Form1.WhichButton, and offers a file-system tree for choosing
' paths. Button2, Button3 and Button4 set a tag in TextPath and show the tree with its Select and
' Cancel buttons. Choosing a node stores its FullPath in ActualPath, and SelectButton copies that
' path into the textbox the tag names. Folders are read only when expanded, using empty
' placeholder children. Button1 writes all four values and returns to Form1.
Imports Microsoft.Win32
Public Class Form2
    ''' <summary>
    ''' Image indexes for closed folder, open folder and file; icoFile also marks a node as a file,
    ''' so BeforeExpand skips it.
    ''' </summary>
    Private Const icoOpen As Integer = 0
    Private Const icoClose As Integer = 1
    Private Const icoFile As Integer = 2
    Dim copy As Boolean = True
    Dim fileName, pathName As String
    Dim ActualPath As String
    Dim TextPath As String

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each call writes a string under
        ' HKEY_LOCAL_MACHINE\Software\...\<ThisSide>\<WhichButton>, creating the key if needed:
        ' TextBox1 goes to Path, TextBox3 to IconPath, TextBox4 to IconPressPath and TextBox2 to
        ' Param.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & Form1.ThisSide & "\" & Form1.WhichButton, "Path", TextBox1.Text)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & Form1.ThisSide & "\" & Form1.WhichButton, "IconPath", TextBox3.Text)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & Form1.ThisSide & "\" & Form1.WhichButton, "IconPressPath", TextBox4.Text)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\HTC\Biotouch\" & Form1.ThisSide & "\" & Form1.WhichButton, "Param", TextBox2.Text)
        ' The form is hidden, not closed, so its fields and textbox contents stay in place.
        Form1.Show()
        Me.Hide()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Form1.Show()
        Me.Hide()
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Application.Exit()
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        MsgBox("Choose what side you would like to edit. Click on the Icon Box you would like to change. Change directories. Save, Exit, Soft Reset. Enjoy! Special thanks goes to TuneHelper42.", , "About")
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The root node's text is "\", so every FullPath below it starts with that backslash plus
        ' the path separator.
        Dim node As TreeNode = New TreeNode()
        Try
            node.ImageIndex = icoClose
            node.SelectedImageIndex = icoOpen
            node.Text = "\"

            'Add the root to the treeView control
            TreeView1.Nodes.Add(node)

            ' The empty placeholder child makes the tree draw an expand box; BeforeExpand clears
            ' it before loading the real children.
            node.Nodes.Add("")
            'Select the root in the treeview
            TreeView1.SelectedNode = node
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        'kill if file
        If e.Node.ImageIndex = icoFile Then Exit Sub
        'first remove any existing nodes
        Try
            ' Clearing first drops the placeholder and any earlier children, so each expansion
            ' rereads the folder without duplicating nodes.
            e.Node.Nodes.Clear()
            displayChildNodes(e.Node)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        'change the image of the parent node at this point
        If e.Node.GetNodeCount(False) > 0 Then
            ' Folder images are set only when the read produced at least one child.
            e.Node.ImageIndex = icoClose
            e.Node.SelectedImageIndex = icoOpen
        End If
    End Sub

    Private Sub displayChildNodes(ByVal parentNode As TreeNode)
        Dim subDir As System.IO.DirectoryInfo
        Dim fil As System.IO.FileInfo
        Dim dir As System.IO.DirectoryInfo
        'Retrieve a reference to the directory
        dir = New System.IO.DirectoryInfo(stripExtraSlash(parentNode.FullPath))
        Dim tNode As TreeNode
        Dim fNode As TreeNode
        Dim e As Exception
        'loop through the children and turn them into nodes
        Try
            ' Folders and files are listed in separate Try blocks, so an error while reading
            ' subfolders still lets the files be listed.
            For Each subDir In dir.GetDirectories
                tNode = New TreeNode
                tNode.Text = subDir.Name
                tNode.ImageIndex = icoClose
                tNode.SelectedImageIndex = icoOpen
                'add the node
                parentNode.Nodes.Add(tNode)
                'add a empty node to the new dir node
                'so a [+] box will be displayed
                tNode.Nodes.Add("")
            Next
        Catch e
            MsgBox(e.ToString)
        End Try
        Dim e2 As Exception
        Try
            For Each fil In dir.GetFiles
                fNode = New TreeNode
                fNode.Text = fil.Name
                fNode.ImageIndex = icoFile
                fNode.SelectedImageIndex = icoFile
                'add the node
                parentNode.Nodes.Add(fNode)
            Next
        Catch e2
            MsgBox(e2.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Drops the first character only when it is "\" and the string is longer than one character,
    ''' e.g. "\\Temp\a.txt" becomes "\Temp\a.txt".
    ''' </summary>
    Function stripExtraSlash(ByVal str As String) As String
        'If the path is just "\", strip nothing
        If str.Length > 1 And Mid(str, 1, 1) = "\" Then
            stripExtraSlash = Mid(str, 2, str.Length - 1)
        Else
            stripExtraSlash = str
        End If
    End Function

    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' The raw FullPath is kept here; the leading backslash is stripped only when SelectButton
        ' copies it.
        ActualPath = TreeView1.SelectedNode.FullPath
    End Sub

    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        ' The tag set by Button2, Button3 or Button4 picks the target textbox; with no matching
        ' tag, no textbox changes but the picker still hides.
        If TextPath = "Path" Then
            TextBox1.Text = stripExtraSlash(ActualPath)
        End If
        If TextPath = "IP" Then
            TextBox3.Text = stripExtraSlash(ActualPath)
        End If
        If TextPath = "IPP" Then
            TextBox4.Text = stripExtraSlash(ActualPath)
        End If
        TreeView1.Hide()
        SelectButton.Hide()
        CancelButton.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        TreeView1.Hide()
        SelectButton.Hide()
        CancelButton.Hide()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The "Path" tag sends the chosen path to TextBox1, which Button1 saves as Path.
        TextPath = "Path"
        TreeView1.Show()
        SelectButton.Show()
        CancelButton.Show()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The "IP" tag sends the chosen path to TextBox3, which Button1 saves as IconPath.
        TextPath = "IP"
        TreeView1.Show()
        SelectButton.Show()
        CancelButton.Show()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The "IPP" tag sends the chosen path to TextBox4, which Button1 saves as IconPressPath.
        TextPath = "IPP"
        TreeView1.Show()
        SelectButton.Show()
        CancelButton.Show()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub
End Class
