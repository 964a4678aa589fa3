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
End Class
