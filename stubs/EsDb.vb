' Stand-in for the enterprise data server: one SQLite database file through Mono.Data.Sqlite.
' The server's own tables carry the es_ prefix and are made on the first connect; every other
' table of the file is a data table that views, filters and templates work on.
Imports Mono.Data.Sqlite

Public Module EsDb
    Private ReadOnly s_Ready As New HashSet(Of String)

    Private Const Schema As String =
        "CREATE TABLE IF NOT EXISTS es_users(id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT NOT NULL UNIQUE);" &
        "CREATE TABLE IF NOT EXISTS es_classes(id INTEGER PRIMARY KEY AUTOINCREMENT, kind TEXT NOT NULL, parent_id INTEGER NOT NULL DEFAULT 0, name TEXT NOT NULL);" &
        "CREATE TABLE IF NOT EXISTS es_filters(dfid INTEGER PRIMARY KEY AUTOINCREMENT, rtid TEXT, tvtype INTEGER, userid INTEGER, tid INTEGER, datatype INTEGER, filter TEXT, filterdesc TEXT);" &
        "CREATE TABLE IF NOT EXISTS es_rttables(id INTEGER PRIMARY KEY AUTOINCREMENT, rtid INTEGER NOT NULL, name TEXT NOT NULL);" &
        "CREATE TABLE IF NOT EXISTS es_rtfields(rttid INTEGER NOT NULL, no INTEGER, name TEXT NOT NULL, alias TEXT, headmark INTEGER NOT NULL DEFAULT 0);" &
        "CREATE TABLE IF NOT EXISTS es_attchfields(id INTEGER PRIMARY KEY AUTOINCREMENT, rtid INTEGER, rttid INTEGER, no INTEGER, name TEXT, expr TEXT, atype INTEGER);" &
        "CREATE TABLE IF NOT EXISTS es_views(id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT NOT NULL UNIQUE COLLATE NOCASE, classid INTEGER NOT NULL DEFAULT 0, definetype INTEGER NOT NULL DEFAULT 0, basetables TEXT, filter TEXT, joincond TEXT, description TEXT, selectstmt TEXT, remark TEXT, authdesigners TEXT, useisnull INTEGER NOT NULL DEFAULT 0, isdistinct INTEGER NOT NULL DEFAULT 0, notaddrcidrel INTEGER NOT NULL DEFAULT 0);" &
        "CREATE TABLE IF NOT EXISTS es_viewfields(viewid INTEGER NOT NULL, no INTEGER, name TEXT, realname TEXT, expr TEXT, basetype INTEGER NOT NULL DEFAULT 0);" &
        "CREATE TABLE IF NOT EXISTS es_viewtabs(viewid INTEGER NOT NULL, tabno INTEGER, name TEXT, filter TEXT);" &
        "CREATE TABLE IF NOT EXISTS es_viewtabflds(viewid INTEGER NOT NULL, tabno INTEGER, no INTEGER, alias TEXT, exp TEXT, basetype INTEGER NOT NULL DEFAULT 0);" &
        "CREATE TABLE IF NOT EXISTS es_2dbarcodes(id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT NOT NULL, codetype INTEGER, partnum INTEGER, splitchars TEXT, logoname TEXT, logopath TEXT, othercandesign INTEGER, purebarcode INTEGER, textstyle TEXT, eclevel INTEGER, protectivestrip INTEGER, builtin INTEGER NOT NULL DEFAULT 0, weburl TEXT, classid INTEGER, creuid INTEGER, creuname TEXT, upduid INTEGER, upduname TEXT);" &
        "CREATE TABLE IF NOT EXISTS es_2dbarcodeparts(id INTEGER PRIMARY KEY AUTOINCREMENT, modelid INTEGER NOT NULL, no INTEGER, name TEXT NOT NULL);"

    ''' <summary>Opens the database named by a connection string or by a connected ESServer session.</summary>
    Public Function Open(conn As Object) As SqliteConnection
        Dim cs As String
        If TypeOf conn Is ESServer Then
            cs = DirectCast(conn, ESServer).ConnectionString
        Else
            cs = CStr(conn)
        End If
        If String.IsNullOrEmpty(cs) Then Throw New InvalidOperationException("No database is connected.")
        Dim cn As New SqliteConnection(cs)
        cn.Open()
        SyncLock s_Ready
            If Not s_Ready.Contains(cs) Then
                Exec(cn, Schema)
                s_Ready.Add(cs)
            End If
        End SyncLock
        Return cn
    End Function

    Public Function Command(cn As SqliteConnection, sql As String, ParamArray args() As Object) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, cn)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
        Return cmd
    End Function

    Public Function Exec(cn As SqliteConnection, sql As String, ParamArray args() As Object) As Integer
        Using cmd = Command(cn, sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Scalar(cn As SqliteConnection, sql As String, ParamArray args() As Object) As Object
        Using cmd = Command(cn, sql, args)
            Dim v As Object = cmd.ExecuteScalar()
            Return If(IsDBNull(v), Nothing, v)
        End Using
    End Function

    Public Function Query(cn As SqliteConnection, sql As String, ParamArray args() As Object) As DataTable
        Dim dt As New DataTable
        Using cmd = Command(cn, sql, args), rd = cmd.ExecuteReader()
            dt.Load(rd)
        End Using
        Return dt
    End Function

    ''' <summary>The data tables: every table of the file but the server's own (es_) and SQLite's.</summary>
    Public Function DataTables(cn As SqliteConnection) As List(Of String)
        Dim names As New List(Of String)
        For Each r As DataRow In Query(cn, "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'es\_%' ESCAPE '\' AND name NOT LIKE 'sqlite\_%' ESCAPE '\' ORDER BY name").Rows
            names.Add(CStr(r("name")))
        Next
        Return names
    End Function

    ''' <summary>The columns of a table as (name, declared type) pairs.</summary>
    Public Function Columns(cn As SqliteConnection, table As String) As List(Of KeyValuePair(Of String, String))
        Dim cols As New List(Of KeyValuePair(Of String, String))
        For Each r As DataRow In Query(cn, "PRAGMA table_info(""" & table.Replace("""", """""") & """)").Rows
            cols.Add(New KeyValuePair(Of String, String)(CStr(r("name")), CStr(r("type"))))
        Next
        Return cols
    End Function

    Public Function LastId(cn As SqliteConnection) As Integer
        Return CInt(Scalar(cn, "SELECT last_insert_rowid()"))
    End Function
End Module

''' <summary>Base of the stand-in repositories: they report failure through ErrNumber/ErrDescription.</summary>
Public MustInherit Class ESRepoBase
    Protected m_Conn As Object
    Public Property ErrNumber As Integer
    Public Property ErrDescription As String = ""

    Public Sub Connect(conn As Object, user As String, password As String)
        m_Conn = conn
        ClearError()
    End Sub

    Protected Sub ClearError()
        ErrNumber = 0
        ErrDescription = ""
    End Sub

    ''' <summary>
    ''' Runs work on an open connection of the connected database; a failure is recorded in
    ''' ErrNumber/ErrDescription and gives failValue.
    ''' </summary>
    Protected Function Run(Of T)(work As Func(Of SqliteConnection, T), failValue As T) As T
        ClearError()
        Try
            Using cn = Open(m_Conn)
                Return work(cn)
            End Using
        Catch ex As Exception
            Fail(-1, ex.Message.Replace(vbCrLf, " "))
            Return failValue
        End Try
    End Function

    Protected Function Fail(number As Integer, description As String) As Boolean
        ErrNumber = number
        ErrDescription = description
        Return False
    End Function
End Class
