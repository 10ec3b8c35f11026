''' <summary>
''' Progress of one step of a run, shown on the main window's status line: the progress bar
''' counts the rows, the label shows what is being done. Application.DoEvents keeps the window
''' painting while a conversion runs on the UI thread.
''' </summary>
Public Class Status

    Private mCount As Integer
    Private mCurrent As Integer

    ''' <summary>
    ''' Starts a step of count rows: the progress bar goes back to 0 with count as its maximum.
    ''' </summary>
    Public Sub New(ByVal count As Integer)
        mCount = Math.Max(count, 0)
        mCurrent = 0
        frmMain.prgStatus.Maximum = mCount
        frmMain.prgStatus.Value = 0
    End Sub

    ''' <summary>
    ''' Moves the progress bar one row on, never past its maximum.
    ''' </summary>
    Public Sub incrementCount()
        If mCurrent < mCount Then mCurrent += 1
        If frmMain.prgStatus.Value < frmMain.prgStatus.Maximum Then
            frmMain.prgStatus.Value += 1
        End If
    End Sub

    ''' <summary>
    ''' Shows the text with the progress ("text (n of count)") on the status line; with
    ''' showMessage True the text is also shown in a message box.
    ''' </summary>
    Public Sub UpdateStatus(ByVal text As String, ByVal showMessage As Boolean)
        If mCount > 0 Then
            Me.Show(text & " (" & mCurrent & " of " & mCount & ")", text, showMessage)
        Else
            Me.Show(text, text, showMessage)
        End If
    End Sub

    ''' <summary>
    ''' Shows the text on the status line; with showMessage True it is also shown in a message box.
    ''' </summary>
    Public Sub UpdateMessage(ByVal text As String, ByVal showMessage As Boolean)
        Me.Show(text, text, showMessage)
    End Sub

    Private Sub Show(ByVal lineText As String, ByVal messageText As String, ByVal showMessage As Boolean)
        frmMain.lblStatus.Text = lineText
        Application.DoEvents()
        If showMessage Then MessageBox.Show(messageText)
    End Sub

End Class
