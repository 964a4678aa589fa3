' Stand-in for the data layer's class trees (view classes and standard classes), kept in the
' stand-in database (es_classes; kind "view" or "std<type>").
Public Class ESClassItem
    Public Property Id As Integer
    Public Property ParentId As Integer
    Public Property Name As String
    ''' <summary>The names from the root down, joined by "/".</summary>
    Public Property FullName As String
End Class

Public Class ESViewClassItem
    Inherits ESClassItem
End Class

Public Class ESStdClassItem
    Inherits ESClassItem
End Class

''' <summary>The classes of one kind.</summary>
Public Class ESClassRepo(Of T As {ESClassItem, New})
    Inherits ESRepoBase

    Public Property Kind As String

    Public Sub New(kind As String)
        Me.Kind = kind
    End Sub

    ''' <summary>Every class of the kind with its full name.</summary>
    Public Function GetAll() As List(Of T)
        Return GetAll(Kind)
    End Function

    Private Function GetAll(ofKind As String) As List(Of T)
        ClearError()
        Dim all As New List(Of T)
        Using cn = EsDb.Open(m_Conn)
            For Each r As DataRow In EsDb.Query(cn, "SELECT id, parent_id, name FROM es_classes WHERE kind=@p0 ORDER BY parent_id, name", ofKind).Rows
                all.Add(New T With {.Id = CInt(r("id")), .ParentId = CInt(r("parent_id")), .Name = CStr(r("name"))})
            Next
        End Using
        Dim byId = all.ToDictionary(Function(c) c.Id)
        For Each c In all
            Dim path = c.Name, p = c.ParentId
            While p <> 0 AndAlso byId.ContainsKey(p)
                path = byId(p).Name & "/" & path
                p = byId(p).ParentId
            End While
            c.FullName = path
        Next
        Return all
    End Function

    ''' <summary>The class with that id, whatever its kind.</summary>
    Public Function GetOne(id As Integer) As T
        Dim ofKind As Object
        Using cn = EsDb.Open(m_Conn)
            ofKind = EsDb.Scalar(cn, "SELECT kind FROM es_classes WHERE id=@p0", id)
        End Using
        Dim c = If(ofKind Is Nothing, Nothing, GetAll(CStr(ofKind)).Find(Function(x) x.Id = id))
        If c Is Nothing Then Fail(-1, "Class " & id & " not found.")
        Return c
    End Function

    ''' <summary>Adds a class under parentId (0: at the root) and returns its id.</summary>
    Public Function Add(parentId As Integer, name As String) As Integer
        ClearError()
        Using cn = EsDb.Open(m_Conn)
            EsDb.Exec(cn, "INSERT INTO es_classes(kind, parent_id, name) VALUES(@p0, @p1, @p2)", Kind, parentId, name)
            Return EsDb.LastId(cn)
        End Using
    End Function
End Class

Public Class ESViewClassRepo
    Inherits ESClassRepo(Of ESViewClassItem)

    Public Sub New()
        MyBase.New("view")
    End Sub
End Class

Public Class ESStdClassRepo
    Inherits ESClassRepo(Of ESStdClassItem)

    ''' <summary>The standard classes of one standard type (kind "std&lt;type&gt;").</summary>
    Public Sub New(Optional stdType As Integer = 0)
        MyBase.New("std" & stdType)
    End Sub
End Class
