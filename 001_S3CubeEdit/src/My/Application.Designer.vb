Namespace My
    ''' <summary>
    ''' The start: the compiler writes Main for MyType WindowsForms, and this names the form it runs.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.S3CubeEdit.Form1
        End Sub
    End Class
End Namespace
