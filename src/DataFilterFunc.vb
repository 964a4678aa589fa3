''' <summary>A saved data filter and its owner (template or view, filter type, task table, user).</summary>
Public Structure CESType_DataFilter
    Public DfId As Integer
    Public DataFilter As String
    Public FilterDesc As String
    Public RtId As String
    Public TvType As CesEnum_FilterType
    Public UserId As Integer
    Public TId As Integer
    Public DataType As Integer
End Structure

Public Class DataFilterFunc
    ''' <summary>
    ''' A query whose columns are the fields a filter may use, each named "Table.Field": the
    ''' columns of a view's tables (cESQry) or the fields of the template tables (ESRtTables).
    ''' </summary>
    Public Shared Function SelectTableArraysSql(tables As Object) As String
        Dim cols As New List(Of String), names As New List(Of String)
        If TypeOf tables Is cESQry Then
            For Each t In DirectCast(tables, cESQry).Tables.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim())
                names.Add(t)
                cols.AddRange(gESServer.Columns(t).Select(Function(c) Column(t, c.Key)))
            Next
        ElseIf TypeOf tables Is ESRtTables Then
            For Each t As ESRtTable In DirectCast(tables, ESRtTables)
                names.Add(t.Name)
                cols.AddRange(t.Fields.Select(Function(f) Column(t.Name, f.Name)))
            Next
        End If
        If cols.Count = 0 Then Return ""
        Return "SELECT " & String.Join(", ", cols) & " FROM " & String.Join(", ", names.Select(AddressOf Quote)) & " LIMIT 0"
    End Function

    Private Shared Function Column(table As String, field As String) As String
        Return Quote(table) & "." & Quote(field) & " AS " & Quote(table & "." & field)
    End Function

    Private Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function
End Class

''' <summary>The user's own settings, kept in an XML file per user.</summary>
Public Class SettingXmlHelper
    Public Shared Property FilePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ObtaTor", "settings.xml")

    Private Shared Function Load() As XmlDocument
        Dim xd As New XmlDocument
        If IO.File.Exists(FilePath) Then xd.Load(FilePath) Else xd.AppendChild(xd.CreateElement("settings"))
        Return xd
    End Function

    ''' <summary>Whether the data filter of rtId was last used with its advanced option.</summary>
    Public Shared Function GetDataFilterAdv(rtId As String) As Boolean
        Dim e = Load().DocumentElement.SelectNodes("dataFilterAdv").OfType(Of XmlElement)().FirstOrDefault(Function(x) x.GetAttribute("rtId") = rtId)
        Return e IsNot Nothing AndAlso e.GetAttribute("adv") = "1"
    End Function

    Public Shared Sub SaveDataFilterAdv(rtId As String, adv As Boolean)
        Dim xd = Load()
        Dim e = xd.DocumentElement.SelectNodes("dataFilterAdv").OfType(Of XmlElement)().FirstOrDefault(Function(x) x.GetAttribute("rtId") = rtId)
        If e Is Nothing Then
            e = xd.CreateElement("dataFilterAdv")
            e.SetAttribute("rtId", rtId)
            xd.DocumentElement.AppendChild(e)
        End If
        e.SetAttribute("adv", If(adv, "1", "0"))
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FilePath))
        xd.Save(FilePath)
    End Sub
End Class
