' Windows Explorer stand-in: a plain replacement for explorer.exe, which would open a folder with
' a file selected. It writes the folder and the file that its /select,<path> argument names.
Module Explorer
    Sub Main(ByVal args As String())
        Dim argument As String = String.Join(" ", args)
        If Not argument.StartsWith("/select,", StringComparison.OrdinalIgnoreCase) Then Exit Sub
        ' A Windows path: its backslashes separate folders here too.
        Dim file As String = argument.Substring(8).Trim(""""c).Replace("\"c, IO.Path.DirectorySeparatorChar)
        Console.WriteLine("Folder: " & IO.Path.GetDirectoryName(file))
        Console.WriteLine("Selected: " & file)
    End Sub
End Module
