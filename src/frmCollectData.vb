''' <summary>
''' Collects query results for each database checked on the pick form, then calls SaveToFile. The
''' button handler checks the order id and stores it in the shared orderId, then calls
''' GetDatabaseData and SaveToFile in that order. GetDatabaseData reads the instance's database list
''' from the shared dbResults and clears older per-database entries. For each eligible database it
''' runs every query in dbSql and files each table under dbResults(dbName)(key). UpdateStatus pumps
''' messages so the label and progress bar repaint during the long synchronous run.
''' </summary>
Public Class frmCollectData

    Private Sub btnStartDataCollection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartDataCollection.Click
        If txtOrderId.Text.Trim = "" Then
            MsgBox("Please enter Order Id.", MsgBoxStyle.Critical, "Missing Order Id")
            Exit Sub
        End If
        ' The value is trimmed and upper-cased, so " ab12 " becomes "AB12".
        orderId = txtOrderId.Text.Trim.ToUpper

        ' Off while queries run, as DoEvents in UpdateStatus would otherwise start a second run.
        btnStartDataCollection.Enabled = False
        UpdateStatus("")
        lblStatus.Visible = True

        GetDatabaseData()

        'get all database stuff

        UpdateStatus("Saving results to file")

        SaveToFile()
        btnStartDataCollection.Enabled = True
    End Sub

    Public Sub GetDatabaseData()
        ' Needs the "(instance)" entry and its "databases" table to be loaded already, or the
        ' lookup throws.
        Dim dt As DataTable = dbResults("(instance)")("databases")

        ' Entries from an earlier run are dropped, so only the databases checked now are saved.
        For Each oldName As String In dbResults.Keys.ToList()
            If oldName <> "(instance)" Then dbResults.Remove(oldName)
        Next

        'show progress
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = dt.Rows.Count
        ProgressBar1.Value = 0

        For Each dr As DataRow In dt.Rows
            Dim dbName As String = dr("name")
            Dim state As String = dr("state_desc")

            If dbName <> "master" AndAlso dbName <> "model" AndAlso dbName <> "tempdb" AndAlso dbName <> "msdb" _
            AndAlso state = "ONLINE" AndAlso checkedDatabases.Contains(dbName) Then
                'get database details for this db
                For Each key As String In dbSql.Keys
                    UpdateStatus("Getting " & dbName & " database settings: " & key)
                    ' Each query runs after a use statement for its database; a closing bracket is
                    ' doubled, so a]b becomes [a]]b].
                    Dim dtTemp As DataTable = ExecSqlReturnDataTable("use [" & dbName.Replace("]", "]]") & "]" & vbNewLine & dbSql(key))
                    ' A Nothing result is skipped, so a database whose queries all return Nothing
                    ' gets no dbResults entry.
                    If dtTemp IsNot Nothing Then
                        If dbResults.ContainsKey(dbName) = False Then
                            dbResults.Add(dbName, New Dictionary(Of String, DataTable))
                        End If
                        dbResults(dbName).Add(key, dtTemp)
                    End If
                Next
            End If

            ProgressBar1.Value += 1
        Next
    End Sub

    Private Sub UpdateStatus(ByVal msg As String)
        lblStatus.Text = msg
        lblStatus.Refresh()
        ' DoEvents lets the form repaint and handle input between queries.
        Application.DoEvents()
    End Sub

    Private Sub frmCollectData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
