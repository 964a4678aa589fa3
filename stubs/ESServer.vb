' Stand-in for the server session: the connection to the stand-in database (EsDb) and a plain
' login as the user named in the settings.
Public Class LoginInfo
    Public Property userId As Integer
    Public Property userName As String
End Class

Public Class ESServer
    Public Property ConnectionString As String
    Public Property loginInfo As New LoginInfo

    ''' <summary>The session connected last; the CAX stand-in reads its data definition from it.</summary>
    Public Shared Property Current As ESServer

    Public Sub Connect(connectionString As String, userName As String)
        Me.ConnectionString = connectionString
        Using cn = EsDb.Open(connectionString)
            Dim id As Object = EsDb.Scalar(cn, "SELECT id FROM es_users WHERE name=@p0", userName)
            If id Is Nothing Then
                EsDb.Exec(cn, "INSERT INTO es_users(name) VALUES(@p0)", userName)
                id = EsDb.LastId(cn)
            End If
            loginInfo.userId = CInt(id)
            loginInfo.userName = userName
        End Using
        Current = Me
    End Sub

    ''' <summary>The data tables of the database.</summary>
    Public Function DataTables() As List(Of String)
        Using cn = EsDb.Open(Me)
            Return EsDb.DataTables(cn)
        End Using
    End Function

    ''' <summary>The columns of a data table as (name, declared type) pairs.</summary>
    Public Function Columns(table As String) As List(Of KeyValuePair(Of String, String))
        Using cn = EsDb.Open(Me)
            Return EsDb.Columns(cn, table)
        End Using
    End Function
End Class
