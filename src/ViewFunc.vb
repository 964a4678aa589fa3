''' <summary>Which data tables GetDBTables reads: a comma list of names.</summary>
Public Structure CESType_FilterTable
    Public dtNames As String
End Structure

''' <summary>The helpers of the view designer.</summary>
Public Module ViewFunc
    ''' <summary>Whether a stored view has that name (ignoring case).</summary>
    Public Function ViewExists(viewName As String) As Boolean
        Dim repo As New ESDBViewRepo
        repo.Connect(gESServer, "", "")
        Return repo.GetIdByName(viewName) <> 0
    End Function

    ''' <summary>The users that may be made designers of a view.</summary>
    Public Function getSelableUsers() As ESUsers
        Return ESUsers.GetAll(gESServer)
    End Function

    ''' <summary>
    ''' The database's own tables named in fltr.dtNames, each with its columns and their base types.
    ''' A table's Id is its place in the database's table list (from 1).
    ''' </summary>
    Public Function GetDBTables(fltr As CESType_FilterTable, withFields As Boolean, a3 As Boolean) As ESDBTables
        Dim result As New ESDBTables
        Dim all = gESServer.DataTables()
        For Each name As String In If(fltr.dtNames, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim idx = all.FindIndex(Function(t) String.Equals(t, name.Trim(), StringComparison.OrdinalIgnoreCase))
            If idx < 0 OrElse result.ContainsKey(all(idx)) Then Continue For
            Dim tbl As New ESDBTable
            If withFields Then
                For Each c In gESServer.Columns(all(idx))
                    tbl.Fields.Add(New ESDBField With {.Name = c.Key, .RealName = c.Key, .Expr = all(idx) & "." & c.Key,
                                   .BaseType = cExpressionWrapper.BaseTypeOf(c.Value.ToUpperInvariant()), .No = tbl.Fields.Count})
                Next
            End If
            result.Add(all(idx), tbl, idx + 1)
        Next
        Return result
    End Function

    ''' <summary>Shows &lt;desc txt="..."&gt;&lt;rgb txt="..." r g b/&gt;...&lt;/desc&gt;: the text, each rgb run coloured where it stands (in order).</summary>
    Public Sub SetRichText(box As RichTextBox, xml As String)
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        box.Text = doc.DocumentElement.GetAttribute("txt")
        Dim from As Integer = 0
        For Each run As XmlElement In doc.DocumentElement.SelectNodes("rgb")
            Dim txt = run.GetAttribute("txt")
            Dim at = If(txt = "", -1, box.Text.IndexOf(txt, from, StringComparison.Ordinal))
            If at < 0 Then Continue For
            box.Select(at, txt.Length)
            box.SelectionColor = Color.FromArgb(CInt(run.GetAttribute("r")), CInt(run.GetAttribute("g")), CInt(run.GetAttribute("b")))
            from = at + txt.Length
        Next
        box.Select(0, 0)
    End Sub
End Module
