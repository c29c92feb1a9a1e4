''' <summary>
''' Modal dialog shown after the export. It shows the saved file's path, offers to reveal the file
''' in Explorer or open an upload page, and its close button ends the program.
''' </summary>
Public Class frmSendResults
    ''' <summary>
    ''' Must be set before ShowDialog, because Load copies it into the text box.
    ''' </summary>
    Public fileName As String = ""
    Private Sub frmSendResults_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.txtFileName.Text = fileName
    End Sub

    Private Sub llViewInWindowsExplorer_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llViewInWindowsExplorer.LinkClicked
        ' /select opens the folder with the file highlighted. The quotes keep paths with spaces
        ' intact.
        Shell("explorer.exe /select,""" & fileName & """", AppWinStyle.NormalFocus)
    End Sub

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        ' Ends the whole application, not just this dialog.
        Application.Exit()
    End Sub

    Private Sub btnUploadFile_Click(sender As System.Object, e As System.EventArgs) Handles btnUploadFile.Click
        ' Opens only the upload page in a browser; this code does not send the file.
        OpenWebPage("http://fenratra.com/upload-diagnostic-data/")
    End Sub
End Class
