Imports System.Reflection

''' <summary>
''' Drives the program's forms as a user would: the SQL Server stand-in on a free port, clicks, and
''' the modal windows (forms and message boxes) that a click opens.
''' </summary>
Friend Module Dialogs
    Private standInPort As Integer = 0

    Function ServerName() As String
        If standInPort = 0 Then standInPort = SqlServerStandIn.SqlServerStandIn.Start(0)
        Return "127.0.0.1," & standInPort
    End Function

    ''' <summary>
    ''' Opens Module1.con with the stand-in's login and gathers the instance results, as Connect does.
    ''' </summary>
    Sub Connect()
        Module1.con = New SqlClient.SqlConnection("Data Source=" & ServerName() & ";Initial Catalog=master;User ID=collector;Password=Collect#2026")
        Module1.con.Open()
        PopulateSql()
        GetInstanceData()
    End Sub

    ''' <summary>
    ''' Runs click; each window that it opens is handed to look, then closed so that the blocked
    ''' ShowDialog or MsgBox returns. Returns the titles of those windows, in order.
    ''' </summary>
    Function ClickThrough(ByVal click As Action, Optional ByVal look As Action(Of Form) = Nothing) As List(Of String)
        Dim titles As New List(Of String)
        ' Forms open before the click, and those already handled, are passed over.
        Dim seen As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New Timer()
        timer.Interval = 100
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) Not seen.Contains(o))
                                   If f Is Nothing Then Return
                                   seen.Add(f)
                                   titles.Add(f.Text)
                                   Try
                                       If look IsNot Nothing Then look(f)
                                   Finally
                                       f.Close()
                                   End Try
                               End Sub
        timer.Start()
        click()
        timer.Dispose()
        Return titles
    End Function

    ''' <summary>
    ''' The text of a message box, from the field that Mono's message box form keeps it in.
    ''' </summary>
    Function MessageText(ByVal box As Form) As String
        Return box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
    End Function

    Sub ClickLink(ByVal link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub
End Module
