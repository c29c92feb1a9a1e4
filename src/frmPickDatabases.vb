''' <summary>
''' Lists the instance's online non-system databases as checkable items, taken from the shared
''' dbResults "(instance)" table. Select-all and select-none links set every item's check state. OK
''' refuses an empty selection. Otherwise it stores the checked names in the shared checkedDatabases
''' and opens frmCollectData modally, which reads that list.
''' </summary>
Public Class frmPickDatabases

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmPickDatabases_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadDatabases()
    End Sub

    Private Sub LoadDatabases()
        ' Cleared first so a reload does not duplicate items.
        lvDatabases.Items.Clear()

        Dim dt As DataTable = dbResults("(instance)")("databases")

        For Each dr As DataRow In dt.Rows
            Dim dbName As String = dr("name")
            Dim state As String = dr("state_desc")
            ' The same filter GetDatabaseData applies, so only names listed here can match
            ' checkedDatabases.
            If dbName <> "master" AndAlso dbName <> "model" AndAlso dbName <> "tempdb" AndAlso dbName <> "msdb" AndAlso state = "ONLINE" Then
                Dim li As New ListViewItem(dbName)
                lvDatabases.Items.Add(li)
            End If
        Next
    End Sub

    Private Sub llSelectAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSelectAll.LinkClicked
        Try
            For Each li As ListViewItem In lvDatabases.Items
                li.Checked = True
            Next
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub llSelectNone_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llSelectNone.LinkClicked
        Try
            For Each li As ListViewItem In lvDatabases.Items
                li.Checked = False
            Next
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Each call builds a new list from the current check states.
        If GetCheckedDatabases().Count = 0 Then
            MsgBox("Please check at least one database to analyze", MsgBoxStyle.Critical, "No Databases Checked")
            Exit Sub
        End If

        ' Set before the collect form opens, since GetDatabaseData reads it.
        checkedDatabases = GetCheckedDatabases()

        'popup order id screen
        Dim f As New frmCollectData
        ' ShowDialog blocks until the collect form closes; a modal form is not disposed on close,
        ' hence the explicit Dispose.
        f.ShowDialog()
        f.Dispose()
    End Sub

    Private Function GetCheckedDatabases() As List(Of String)
        Dim checked As New List(Of String)
        For Each li As ListViewItem In lvDatabases.Items
            If li.Checked Then
                checked.Add(li.Text)
            End If
        Next
        ' Returns an empty list when nothing is checked.
        GetCheckedDatabases = checked
    End Function
End Class
