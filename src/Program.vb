''' <summary>
''' The start: runs the main window's default instance, which modMain reads through My.Forms.
''' </summary>
Module Program
    Sub Main()
        Application.Run(frmMain)
    End Sub
End Module
