Namespace My
    Partial Friend Class MyApplication
        ' Names the startup form: the default instance, which My.Forms also hands to other classes.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.frmmain
        End Sub
    End Class
End Namespace
