' Stand-in for the data layer's saved data filters, kept in the stand-in database (es_filters).
Public Class cDataFilterRepo
    Inherits ESRepoBase

    ''' <summary>The conditions of the saved filter with that id.</summary>
    Public Function GetFilters(filterId As Integer) As String
        ClearError()
        Try
            Using cn = EsDb.Open(m_Conn)
                Dim t = EsDb.Query(cn, "SELECT filter FROM es_filters WHERE dfid=@p0", filterId)
                If t.Rows.Count = 0 Then
                    Fail(-1, "Filter " & filterId & " not found.")
                    Return ""
                End If
                Return CStr(t.Rows(0)("filter"))
            End Using
        Catch ex As Exception
            Fail(-1, ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>Stores a filter: a new one (dfId 0) gets its id in dfId, a known one is updated.</summary>
    Public Function Save(ByRef dfId As Integer, rtId As String, tvType As Integer, userId As Integer, tId As Integer, dataType As Integer,
                         filter As String, filterDesc As String) As Boolean
        ClearError()
        Try
            Using cn = EsDb.Open(m_Conn)
                If dfId = 0 Then
                    EsDb.Exec(cn, "INSERT INTO es_filters(rtid, tvtype, userid, tid, datatype, filter, filterdesc) VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6)",
                              rtId, tvType, userId, tId, dataType, filter, filterDesc)
                    dfId = EsDb.LastId(cn)
                Else
                    EsDb.Exec(cn, "UPDATE es_filters SET filter=@p1, filterdesc=@p2 WHERE dfid=@p0", dfId, filter, filterDesc)
                End If
            End Using
            Return True
        Catch ex As Exception
            Return Fail(-1, ex.Message)
        End Try
    End Function

    ''' <summary>The saved filters of an owner: columns dfid, rtid, tvtype, userid, tid, datatype, filter, filterdesc.</summary>
    Public Function GetList(rtId As String, tvType As Integer, tId As Integer, userId As Integer) As DataTable
        ClearError()
        Using cn = EsDb.Open(m_Conn)
            Return EsDb.Query(cn, "SELECT * FROM es_filters WHERE rtid=@p0 AND tvtype=@p1 AND tid=@p2 AND userid=@p3 ORDER BY dfid", rtId, tvType, tId, userId)
        End Using
    End Function

    Public Function Delete(dfId As Integer) As Boolean
        ClearError()
        Try
            Using cn = EsDb.Open(m_Conn)
                EsDb.Exec(cn, "DELETE FROM es_filters WHERE dfid=@p0", dfId)
            End Using
            Return True
        Catch ex As Exception
            Return Fail(-1, ex.Message)
        End Try
    End Function
End Class
