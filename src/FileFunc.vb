''' <summary>Choosing a file to upload, and the kinds of file that may not be uploaded.</summary>
Public Module FileFunc
    ''' <summary>Executable and script files.</summary>
    Private ReadOnly s_Forbidden As String() = {"exe", "com", "bat", "cmd", "msi", "msp", "scr", "pif", "cpl", "dll", "sys", "jar", "hta", "lnk", "reg",
        "vb", "vbs", "vbe", "js", "jse", "wsf", "wsh", "ps1", "psm1", "sh", "py", "pl", "php", "asp", "aspx"}

    ''' <summary>Opens a file dialog on the extensions (comma-separated, "*" for all files) in the folder of path; "" on cancel.</summary>
    Public Function SelectFileDlg(extensions As String, path As String) As String
        Dim exts = extensions.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim()).ToList()
        Dim named = String.Join(";", exts.Where(Function(x) x <> "*").Select(Function(x) "*." & x))
        Dim filter = If(named = "", "", named & "|" & named)
        If exts.Contains("*") Then filter &= If(filter = "", "", "|") & "*.*|*.*"
        Using dlg As New OpenFileDialog With {.Filter = filter, .Multiselect = False}
            If Not String.IsNullOrEmpty(path) Then
                dlg.InitialDirectory = IO.Path.GetDirectoryName(path)
                dlg.FileName = IO.Path.GetFileName(path)
            End If
            Return If(dlg.ShowDialog() = DialogResult.OK, dlg.FileName, "")
        End Using
    End Function

    ''' <summary>Whether the file is an executable or a script, which may not be uploaded.</summary>
    Public Function IsForbiddonUploadFile(path As String) As Boolean
        Return s_Forbidden.Contains(IO.Path.GetExtension(path).TrimStart("."c).ToLowerInvariant())
    End Function
End Module
