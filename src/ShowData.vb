' Loads a recordset into a grid through an intermediate DataTable, and gives the page size, which
' is zero unless gx.sid.MultiPage is set.
Imports System.Windows.Forms
Imports CLDBCommon
Imports Ocx11
Public Class ShowData

    Friend Shared Sub FillGrid(ByVal MyGrid1 As Ocx11.MyGrid, ByVal rs As CLDBCommon.IESRecordset, Optional ByVal KeyFields As String = "", Optional ByVal UnionFields As String = "", Optional ByVal SortOrder1 As SortOrder = SortOrder.None)
        Dim tb As DataTable

        tb = TransData.TransRs(rs, "", Nothing, 0, 0)

        MyGrid1.SetDataSource(tb, KeyFields, UnionFields, SortOrder1, Nothing, True, Nothing)
        tb = Nothing

    End Sub

    Friend Shared Function GetPageSize() As Int32
        ' IIf evaluates both arguments, so PageSize is read even when MultiPage is False.
        Return CInt(IIf(gx.sid.MultiPage, gx.sid.PageSize, 0))
    End Function
End Class
