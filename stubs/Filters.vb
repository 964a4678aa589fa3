' Stand-in for the data layer's filter side: the query of a view (cESQry), the template tables of a
' template (ESRtTables) and the saved filters (cDataFilterRepo), on the stand-in database.

''' <summary>The tables and result fields of a view's query.</summary>
Public Class cESQry
    ''' <summary>The view's tables, comma separated.</summary>
    Public Property Tables As String = ""
    ''' <summary>The view's fields: name and the "Table.Field" expression it shows.</summary>
    Public Property Fields As New List(Of KeyValuePair(Of String, String))

    Public Sub New()
    End Sub

    ''' <summary>The query of a view: its tables (a compound view's from its definition) and fields.</summary>
    Public Sub New(view As ESDBView)
        Tables = If(view.DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union, view.UnionDefine.TableNames, view.BaseTables)
        For Each f As ESDBField In view.Fields
            Fields.Add(New KeyValuePair(Of String, String)(f.Name, f.Expr))
        Next
    End Sub

    ''' <summary>A condition on a view field's name is put on the expression it shows.</summary>
    Public Function ReplaceFilterFlds(filter As String) As String
        Return FilterXml.MapFields(filter, Function(f)
                                               Dim hit = Fields.FirstOrDefault(Function(kv) String.Equals(kv.Key, f, StringComparison.OrdinalIgnoreCase))
                                               Return If(hit.Key Is Nothing, f, hit.Value)
                                           End Function)
    End Function
End Class

''' <summary>The template tables of one template.</summary>
Public Class ESRtTables
    Inherits List(Of ESRtTable)

    ''' <summary>
    ''' Maps each condition's "Table.Field": with toName a field's alias becomes its name, else a
    ''' name becomes its alias.
    ''' </summary>
    Public Function ReplaceFilterFlds(filter As String, toName As Boolean) As String
        Return FilterXml.MapFields(filter,
            Function(f)
                Dim p = f.IndexOf("."c)
                If p < 0 Then Return f
                Dim tab = Find(Function(t) String.Equals(t.Name, f.Substring(0, p), StringComparison.OrdinalIgnoreCase))
                If tab Is Nothing Then Return f
                Dim fldName = f.Substring(p + 1)
                Dim fld = tab.Fields.Find(Function(x) String.Equals(If(toName, x.Alias, x.Name), fldName, StringComparison.OrdinalIgnoreCase))
                If fld Is Nothing OrElse String.IsNullOrEmpty(If(toName, fld.Name, fld.Alias)) Then Return f
                Return tab.Name & "." & If(toName, fld.Name, fld.Alias)
            End Function)
    End Function
End Class

Friend Module FilterXml
    ''' <summary>Applies map to the f attribute of every cond of a &lt;conds&gt; filter.</summary>
    Function MapFields(filter As String, map As Func(Of String, String)) As String
        If String.IsNullOrEmpty(filter) Then Return filter
        Dim xd As New XmlDocument
        xd.LoadXml(filter)
        For Each c As XmlElement In xd.DocumentElement.SelectNodes("cond")
            c.SetAttribute("f", map(c.GetAttribute("f")))
        Next
        Return xd.DocumentElement.OuterXml
    End Function
End Module
