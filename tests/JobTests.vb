Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ConnectTests
    ''' <summary>
    ''' Fills Form1 with user collector and clicks Connect through ClickThrough, so each modal
    ''' window the click opens goes to look and is closed; returns their titles in order.
    ''' </summary>
    Private Function ConnectWith(ByVal server As String, ByVal password As String, ByVal look As Action(Of Form)) As List(Of String)
        Dim f As New Form1
        f.Show()
        f.txtServer.Text = server
        f.txtUserName.Text = "collector"
        f.txtPassword.Text = password
        Dim titles As List(Of String) = ClickThrough(AddressOf f.btnConnect.PerformClick, look)
        f.Close()
        Return titles
    End Function

    <Fact>
    Public Sub ConnectOpensPickerWithOnlineUserDatabases()
        ' Cleared so the count checked below comes from this connect alone.
        dbResults = Nothing
        Dim listed As New List(Of String)
        Dim titles As List(Of String) = ConnectWith(ServerName(), "Collect#2026",
            Sub(w)
                For Each li As ListViewItem In CType(w, frmPickDatabases).lvDatabases.Items
                    listed.Add(li.Text)
                Next
            End Sub)

        Assert.Equal({"Pick Databases to Analyze"}, titles)
        Assert.Equal({"Sales", "Inventory"}, listed)
        ' Connect's GetInstanceData is expected to store twelve results under the (instance) key.
        Assert.Equal(12, dbResults("(instance)").Count)
    End Sub

    <Fact>
    Public Sub ConnectRefusesMissingServerAndWrongPassword()
        ' Two spaces trim to an empty server name, so Form1 shows Missing Server and returns
        ' before any connection is tried.
        Assert.Equal({"Missing Server"}, ConnectWith("  ", "Collect#2026", Nothing))

        Dim message As String = ""
        ' The server's Login answers a wrong password with error 18456 and this text, which Open
        ' raises; the single window that follows is the message box carrying it.
        Dim titles As List(Of String) = ConnectWith(ServerName(), "wrong", Sub(w) message = MessageText(w))
        Assert.Equal(1, titles.Count)
        Assert.Contains("Login failed for user 'collector'.", message)
    End Sub
End Class

Public Class PickDatabasesTests
    <Fact>
    Public Sub SelectAllThenOkChecksEveryDatabaseAndOpensCollectData()
        ' Opens Module1.con and gathers instance data, as the Connect button does before the
        ' picker appears.
        Connect()
        checkedDatabases = Nothing
        Dim f As New frmPickDatabases
        f.Show()
        ClickLink(f.llSelectAll)
        ' OK with a box checked opens Collect Data modally; ClickThrough closes it so PerformClick
        ' returns.
        Dim titles As List(Of String) = ClickThrough(AddressOf f.btnOk.PerformClick)
        f.Close()

        Assert.Equal({"Collect Data"}, titles)
        Assert.Equal({"Sales", "Inventory"}, checkedDatabases)
    End Sub

    <Fact>
    Public Sub OkAfterSelectNoneIsRefusedAndCancelCloses()
        Connect()
        checkedDatabases = Nothing
        Dim f As New frmPickDatabases
        f.Show()
        ClickLink(f.llSelectAll)
        ' Select None after Select All leaves every box unchecked.
        ClickLink(f.llSelectNone)
        Dim titles As List(Of String) = ClickThrough(AddressOf f.btnOk.PerformClick)
        f.btnCancel.PerformClick()

        Assert.Equal({"No Databases Checked"}, titles)
        ' A refused OK stores nothing, so the list stays as cleared above.
        Assert.Null(checkedDatabases)
        Assert.False(f.Visible)
    End Sub
End Class

Public Class CollectDataTests
    ''' <summary>
    ''' Deletes earlier Order_*.bin files in My Documents first, so any file found afterwards was
    ''' written by this click.
    ''' </summary>
    Private Function Start(ByVal orderId As String, Optional ByVal look As Action(Of Form) = Nothing) As List(Of String)
        For Each old As String In Directory.GetFiles(FileIO.SpecialDirectories.MyDocuments, "Order_*.bin")
            File.Delete(old)
        Next
        Dim f As New frmCollectData
        f.Show()
        f.txtOrderId.Text = orderId
        Dim titles As List(Of String) = ClickThrough(AddressOf f.btnStartDataCollection.PerformClick, look)
        f.Close()
        Return titles
    End Function

    ''' <summary>
    ''' Reads an order file back with BinaryFormatter as database key, then result name, then
    ''' DataTable.
    ''' </summary>
    Private Function Saved(ByVal orderId As String) As Dictionary(Of String, Dictionary(Of String, DataTable))
        Using stream As FileStream = File.OpenRead(Path.Combine(FileIO.SpecialDirectories.MyDocuments, "Order_" & orderId & ".bin"))
            Return New BinaryFormatter().Deserialize(stream)
        End Using
    End Function

    <Fact>
    Public Sub StartSavesCheckedDatabasesToOrderFile()
        Connect()
        checkedDatabases = New List(Of String) From {"Sales"}
        Dim shown As String = ""
        ' The asserts expect the id ' #abc ' to end up as ABC: trimmed, the # dropped and
        ' upper-cased, giving Order_ABC.bin.
        Dim titles As List(Of String) = Start(" #abc ", Sub(w) shown = CType(w, frmSendResults).txtFileName.Text)

        Assert.Equal({"Data Collection Successful!"}, titles)
        Assert.EndsWith("Order_ABC.bin", shown)
        Dim results As Dictionary(Of String, Dictionary(Of String, DataTable)) = Saved("ABC")
        ' Only the instance results and the one checked database are saved, in that order.
        Assert.Equal({"(instance)", "Sales"}, results.Keys)
        Assert.Equal(12, results("(instance)").Count)
        Assert.Equal({"indexes", "index_columns", "columns", "tables"}, results("Sales").Keys)
        Assert.Equal(2, results("Sales")("tables").Rows.Count)
    End Sub

    <Fact>
    Public Sub StartAgainSavesOnlyTheDatabasesCheckedThen()
        Connect()
        checkedDatabases = New List(Of String) From {"Sales", "Inventory"}
        ' A first run saves both databases, so the second run must overwrite the file rather than
        ' add to it.
        Start("abc")
        checkedDatabases = New List(Of String) From {"Inventory"}

        Assert.Equal({"Data Collection Successful!"}, Start("abc"))
        Assert.Equal({"(instance)", "Inventory"}, Saved("ABC").Keys)
    End Sub

    <Fact>
    Public Sub StartWithoutOrderIdIsRefused()
        ' Blank ids are refused, and since Start removed older files, an empty folder shows none
        ' was written.
        Assert.Equal({"Missing Order Id"}, Start("   "))
        Assert.Empty(Directory.GetFiles(FileIO.SpecialDirectories.MyDocuments, "Order_*.bin"))
    End Sub
End Class

Public Class SendResultsTests
    <Fact>
    Public Sub ViewInWindowsExplorerRunsExplorerOnTheFile()
        ' A wrapper named explorer.exe, first on PATH, runs the Explorer stand-in and keeps what it
        ' writes.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim output As String = Path.Combine(folder, "explorer.out")
        Dim wrapper As String = Path.Combine(folder, "explorer.exe")
        ' Writing to .part and renaming at the end means the polling below never reads
        ' half-written output.
        File.WriteAllText(wrapper, "#!/bin/sh" & vbLf & "mono '" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "explorer.exe") & "' ""$@"" > '" & output & ".part' && mv '" & output & ".part' '" & output & "'" & vbLf)
        Process.Start("chmod", "+x " & wrapper).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))

        Dim f As New frmSendResults
        ' Backslash mixed in: the Explorer program turns it into the separator, so the folder is
        ' /tmp/Documents.
        f.fileName = "/tmp/Documents\Order_ABC.bin"
        f.Show()
        ClickLink(f.llViewInWindowsExplorer)
        ' Waits up to 100 tries of 100 ms, about ten seconds, for the process the link started.
        For i As Integer = 1 To 100
            If File.Exists(output) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        f.Close()

        Assert.Equal(f.fileName, f.txtFileName.Text)
        Assert.Equal({"Folder: /tmp/Documents", "Selected: /tmp/Documents/Order_ABC.bin"}, File.ReadAllLines(output))
    End Sub
End Class
