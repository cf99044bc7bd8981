Namespace My
    ''' <summary>
    ''' The start: the MimeTia_Downloader default instance, which Settings.vb fills, is the main form.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SW_Downloader.My.Forms.MimeTia_Downloader
        End Sub
    End Class
End Namespace
