' Stand-in for the data layer's views: the view entity with its fields, tables and compound
' (union) definition, the users, and the repositories that keep views in the stand-in database
' (es_views, es_viewfields, es_viewtabs, es_viewtabflds) and check a view's SQL through SQLite.

''' <summary>How a view is defined; the designer's combo index has the same values.</summary>
Public Enum CESEnum_ViewDefineType
    CESEnum_ViewDefineType_Easy = 0
    CESEnum_ViewDefineType_Union = 1
    CESEnum_ViewDefineType_DirectSql = 2
End Enum

Public Class ESDBField
    Public Property Name As String
    Public Property Expr As String
    Public Property RealName As String
    Public Property BaseType As CESEnum_BaseType
    Public Property No As Integer
End Class

''' <summary>Fields in order; a field is also found by its name (ignoring case).</summary>
Public Class ESDBFields
    Inherits List(Of ESDBField)

    Default Public Overloads ReadOnly Property Item(name As String) As ESDBField
        Get
            Return Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Public Function ContainsKey(name As String) As Boolean
        Return Item(name) IsNot Nothing
    End Function
End Class

Public Class ESDBTable
    Public Property Id As Integer
    Public Property Name As String
    Public Property Fields As New ESDBFields
End Class

''' <summary>Tables keyed by name (ignoring case); Item is Nothing for a name not there.</summary>
Public Class ESDBTables
    Implements IEnumerable(Of ESDBTable)
    Private ReadOnly m_Items As New List(Of ESDBTable)

    Public ReadOnly Property Count As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    Public Sub Add(name As String, table As ESDBTable, id As Integer)
        table.Name = name
        table.Id = id
        m_Items.Add(table)
    End Sub

    Default Public ReadOnly Property Item(name As String) As ESDBTable
        Get
            Return m_Items.Find(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Public Function ContainsKey(name As String) As Boolean
        Return Item(name) IsNot Nothing
    End Function

    Public Function GetEnumerator() As IEnumerator(Of ESDBTable) Implements IEnumerable(Of ESDBTable).GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary>A compound view: one SELECT per table, united row by row.</summary>
Public Class UnionDefine
    Public Property Tables As New List(Of UnionDefineTab)

    Public ReadOnly Property TableNames As String
        Get
            Return String.Join(",", Tables.Select(Function(t) t.Name))
        End Get
    End Property
End Class

Public Class UnionDefineTab
    Public Property Name As String
    Public Property Filter As String
    ''' <summary>One entry per result field, in field order.</summary>
    Public Property Flds As New List(Of UnionDefineFld)
End Class

Public Class UnionDefineFld
    Public Property [Alias] As String
    Public Property Exp As String
    Public Property BaseType As CESEnum_BaseType
End Class

Public Class ESDBView
    Public Property Id As Integer
    Public Property Name As String
    Public Property ClassId As Integer
    Public Property DefineType As CESEnum_ViewDefineType
    Public Property BaseTables As String = ""
    Public Property Filter As String = ""
    ''' <summary>A root element whose children carry left, op and right attributes.</summary>
    Public Property JoinCond As String = ""
    Public Property Description As String = ""
    Public Property SelectStmt As String = ""
    Public Property Remark As String = ""
    ''' <summary>Comma list of user ids, the creator first.</summary>
    Public Property AuthDesigners As String = ""
    Public Property UseIsNull As Boolean
    Public Property IsDistinct As Boolean
    Public Property NotAddRcIdRel As Boolean
    Public Property Fields As New ESDBFields
    Public Property UnionDefine As New UnionDefine
End Class

Public Class ESUser
    Public Property Id As Integer
    Public Property Name As String
End Class

Public Class ESUsers
    Inherits List(Of ESUser)

    ''' <summary>Every user of the database (es_users) by name.</summary>
    Public Shared Function GetAll(conn As Object) As ESUsers
        Dim all As New ESUsers
        Using cn = EsDb.Open(conn)
            For Each r As DataRow In EsDb.Query(cn, "SELECT id, name FROM es_users ORDER BY name").Rows
                all.Add(New ESUser With {.Id = CInt(r("id")), .Name = CStr(r("name"))})
            Next
        End Using
        Return all
    End Function
End Class

''' <summary>Reads and writes views with their fields and union tables.</summary>
Friend Module ESViewStore
    Private Function Str(v As Object) As String
        Return If(IsDBNull(v), "", CStr(v))
    End Function

    Public Function Read(cn As Mono.Data.Sqlite.SqliteConnection, id As Integer) As ESDBView
        Dim t = EsDb.Query(cn, "SELECT * FROM es_views WHERE id=@p0", id)
        If t.Rows.Count = 0 Then Return Nothing
        Dim r = t.Rows(0)
        Dim v As New ESDBView With {.Id = id, .Name = Str(r("name")), .ClassId = CInt(r("classid")), .DefineType = CInt(r("definetype")),
            .BaseTables = Str(r("basetables")), .Filter = Str(r("filter")), .JoinCond = Str(r("joincond")), .Description = Str(r("description")),
            .SelectStmt = Str(r("selectstmt")), .Remark = Str(r("remark")), .AuthDesigners = Str(r("authdesigners")),
            .UseIsNull = CBool(r("useisnull")), .IsDistinct = CBool(r("isdistinct")), .NotAddRcIdRel = CBool(r("notaddrcidrel"))}
        For Each f As DataRow In EsDb.Query(cn, "SELECT * FROM es_viewfields WHERE viewid=@p0 ORDER BY no", id).Rows
            v.Fields.Add(New ESDBField With {.No = CInt(f("no")), .Name = Str(f("name")), .RealName = Str(f("realname")), .Expr = Str(f("expr")), .BaseType = CInt(f("basetype"))})
        Next
        For Each tr As DataRow In EsDb.Query(cn, "SELECT * FROM es_viewtabs WHERE viewid=@p0 ORDER BY tabno", id).Rows
            Dim tab As New UnionDefineTab With {.Name = Str(tr("name")), .Filter = Str(tr("filter"))}
            For Each fr As DataRow In EsDb.Query(cn, "SELECT * FROM es_viewtabflds WHERE viewid=@p0 AND tabno=@p1 ORDER BY no", id, tr("tabno")).Rows
                ' A cell that held no field is kept as Nothing, so the entries stay one per row.
                tab.Flds.Add(If(IsDBNull(fr("exp")), Nothing, New UnionDefineFld With {.Alias = Str(fr("alias")), .Exp = Str(fr("exp")), .BaseType = CInt(fr("basetype"))}))
            Next
            v.UnionDefine.Tables.Add(tab)
        Next
        Return v
    End Function

    ''' <summary>Writes the view under the name into row id (0: a new row) and returns the row's id.</summary>
    Public Function Write(cn As Mono.Data.Sqlite.SqliteConnection, v As ESDBView, id As Integer, name As String) As Integer
        Dim vals As New List(Of Object) From {name, v.ClassId, CInt(v.DefineType), v.BaseTables, v.Filter, v.JoinCond, v.Description,
            v.SelectStmt, v.Remark, v.AuthDesigners, v.UseIsNull, v.IsDistinct, v.NotAddRcIdRel}
        Using tr = cn.BeginTransaction()
            If id = 0 Then
                EsDb.Exec(cn, "INSERT INTO es_views(name, classid, definetype, basetables, filter, joincond, description, selectstmt, remark, authdesigners, useisnull, isdistinct, notaddrcidrel) " &
                              "VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12)", vals.ToArray())
                id = EsDb.LastId(cn)
            Else
                vals.Add(id)
                EsDb.Exec(cn, "UPDATE es_views SET name=@p0, classid=@p1, definetype=@p2, basetables=@p3, filter=@p4, joincond=@p5, description=@p6, " &
                              "selectstmt=@p7, remark=@p8, authdesigners=@p9, useisnull=@p10, isdistinct=@p11, notaddrcidrel=@p12 WHERE id=@p13", vals.ToArray())
                For Each t In {"es_viewfields", "es_viewtabs", "es_viewtabflds"}
                    EsDb.Exec(cn, "DELETE FROM " & t & " WHERE viewid=@p0", id)
                Next
            End If
            For i As Integer = 0 To v.Fields.Count - 1
                Dim f = v.Fields(i)
                EsDb.Exec(cn, "INSERT INTO es_viewfields(viewid, no, name, realname, expr, basetype) VALUES(@p0,@p1,@p2,@p3,@p4,@p5)", id, i, f.Name, f.RealName, f.Expr, CInt(f.BaseType))
            Next
            If v.DefineType = CESEnum_ViewDefineType.CESEnum_ViewDefineType_Union Then
                For k As Integer = 0 To v.UnionDefine.Tables.Count - 1
                    Dim tab = v.UnionDefine.Tables(k)
                    EsDb.Exec(cn, "INSERT INTO es_viewtabs(viewid, tabno, name, filter) VALUES(@p0,@p1,@p2,@p3)", id, k, tab.Name, tab.Filter)
                    For n As Integer = 0 To tab.Flds.Count - 1
                        Dim f = tab.Flds(n)
                        EsDb.Exec(cn, "INSERT INTO es_viewtabflds(viewid, tabno, no, alias, exp, basetype) VALUES(@p0,@p1,@p2,@p3,@p4,@p5)",
                                  id, k, n, f?.Alias, f?.Exp, If(f Is Nothing, 0, CInt(f.BaseType)))
                    Next
                Next
            End If
            tr.Commit()
        End Using
        Return id
    End Function
End Module

Public Class ESDBViewRepo
    Inherits ESRepoBase

    Public Function GetOne(id As Integer) As ESDBView
        Return Run(Function(cn)
                       Dim v = ESViewStore.Read(cn, id)
                       If v Is Nothing Then Fail(-1, "View " & id & " not found.")
                       Return v
                   End Function, Nothing)
    End Function

    ''' <summary>The id of the view with that name (ignoring case), 0 when there is none.</summary>
    Public Function GetIdByName(name As String) As Integer
        ClearError()
        Using cn = EsDb.Open(m_Conn)
            Return CInt(If(EsDb.Scalar(cn, "SELECT id FROM es_views WHERE name=@p0 COLLATE NOCASE", name), 0))
        End Using
    End Function

    ''' <summary>Whether SQLite accepts the text as one SELECT statement over the database's tables.</summary>
    Public Function VerifySelectSql(sql As String) As Boolean
        ClearError()
        sql = Trim(sql).TrimEnd(";"c)
        If sql.Contains(";") Then Return Fail(-1, "Only one statement is allowed.")
        Try
            Using cn = EsDb.Open(m_Conn), cmd = EsDb.Command(cn, "SELECT * FROM (" & sql & ") LIMIT 0"), rd = cmd.ExecuteReader()
            End Using
            Return True
        Catch ex As Exception
            Return Fail(-1, ex.Message.Replace(vbCrLf, " "))
        End Try
    End Function

    ''' <summary>Stores a copy of the view under a new name; the view itself is left as it is.</summary>
    Public Function CopyNew(view As ESDBView, newName As String) As Boolean
        Return Run(Function(cn)
                       ESViewStore.Write(cn, view, 0, newName)
                       Return True
                   End Function, False)
    End Function
End Class

''' <summary>The server's model service: saves views.</summary>
Public Class cESM
    Inherits ESRepoBase

    ''' <summary>A new view (Id 0) is inserted and gets its Id; an existing one is replaced.</summary>
    Public Function SaveView(view As ESDBView) As Boolean
        Return Run(Function(cn)
                       view.Id = ESViewStore.Write(cn, view, view.Id, view.Name)
                       Return True
                   End Function, False)
    End Function
End Class
