' Stand-in for the data layer's saved data filters, kept in the stand-in database (es_filters).
Public Class cDataFilterRepo
    Inherits ESRepoBase

    ''' <summary>The conditions of the saved filter with that id.</summary>
    Public Function GetFilters(filterId As Integer) As String
        Return Run(Function(cn)
                       Dim t = EsDb.Query(cn, "SELECT filter FROM es_filters WHERE dfid=@p0", filterId)
                       If t.Rows.Count = 0 Then
                           Fail(-1, "Filter " & filterId & " not found.")
                           Return ""
                       End If
                       Return CStr(t.Rows(0)("filter"))
                   End Function, "")
    End Function

    ''' <summary>Stores a filter: a new one (dfId 0) gets its id in dfId, a known one is updated; one that is gone fails.</summary>
    Public Function Save(ByRef dfId As Integer, rtId As String, tvType As Integer, userId As Integer, tId As Integer, dataType As Integer,
                         filter As String, filterDesc As String) As Boolean
        Dim id As Integer = dfId
        Save = Run(Function(cn)
                       If id = 0 Then
                           EsDb.Exec(cn, "INSERT INTO es_filters(rtid, tvtype, userid, tid, datatype, filter, filterdesc) VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6)",
                                     rtId, tvType, userId, tId, dataType, filter, filterDesc)
                           id = EsDb.LastId(cn)
                       ElseIf EsDb.Exec(cn, "UPDATE es_filters SET filter=@p1, filterdesc=@p2 WHERE dfid=@p0", id, filter, filterDesc) = 0 Then
                           Return Fail(-1, "Filter " & id & " not found.")
                       End If
                       Return True
                   End Function, False)
        dfId = id
    End Function

    ''' <summary>The saved filters of an owner: columns dfid, rtid, tvtype, userid, tid, datatype, filter, filterdesc.</summary>
    Public Function GetList(rtId As String, tvType As Integer, tId As Integer, userId As Integer) As DataTable
        ClearError()
        Using cn = EsDb.Open(m_Conn)
            Return EsDb.Query(cn, "SELECT * FROM es_filters WHERE rtid=@p0 AND tvtype=@p1 AND tid=@p2 AND userid=@p3 ORDER BY dfid", rtId, tvType, tId, userId)
        End Using
    End Function

    Public Function Delete(dfId As Integer) As Boolean
        Return Run(Function(cn)
                       EsDb.Exec(cn, "DELETE FROM es_filters WHERE dfid=@p0", dfId)
                       Return True
                   End Function, False)
    End Function
End Class
