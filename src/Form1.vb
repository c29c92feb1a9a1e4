''' <summary>
''' Connects from the form's boxes, then opens the database picker: builds a master connection
''' string (Windows authentication for a blank user name, SQL login otherwise), opens the shared
''' con, runs PopulateSql and GetInstanceData, and shows frmPickDatabases only when all of these
''' succeed.
''' </summary>
Public Class Form1

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        If txtServer.Text.Trim = "" Then
            MsgBox("Please enter Server name.", MsgBoxStyle.Critical, "Missing Server")
            Exit Sub
        End If

        Dim csb As New SqlClient.SqlConnectionStringBuilder()
        csb.DataSource = txtServer.Text.Trim
        csb.InitialCatalog = "master"
        ' An empty User name means Windows authentication.
        If txtUserName.Text.Trim = "" Then
            csb.IntegratedSecurity = True
        Else
            csb.UserID = txtUserName.Text.Trim
            csb.Password = txtPassword.Text
        End If

        Try
            MouseBusy()
            con = New SqlClient.SqlConnection(csb.ConnectionString)
            con.Open()
            PopulateSql()
            GetInstanceData()
            MouseNormal()
        Catch ex As Exception
            HandleException(ex)
            Exit Sub
        End Try

        Dim f As New frmPickDatabases
        f.ShowDialog()
        ' ShowDialog leaves a closed form undisposed, so it is disposed here.
        f.Dispose()
    End Sub
End Class
