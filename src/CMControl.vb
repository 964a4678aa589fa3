Public Class CMControl
    ''' <summary>Opens the expression editor on the expression; True (and the new expression) on OK.</summary>
    Public Shared Function FormulaEditor(ByRef expr As String, multi As Boolean, dataType As Enum_ExpDataType, useFor As Enum_esExpUseFor,
                                         resultType As Enum_ExpDataType, tableName As String, a7 As String, a8 As String, a9 As Boolean,
                                         a10 As Integer, a11 As String, a12 As String, a13 As String, a14 As Boolean) As Boolean
        Using frm As New frmDgn_Exp
            Return frm.ShowAndReturn(expr, multi, dataType, useFor, resultType, tableName, a7, a8, a9, a10, a11, a12, a13, "", a14) = DialogResult.OK
        End Using
    End Function

    ''' <summary>Opens the class picker on the classes of a standard type; True (and the class) when one is chosen.</summary>
    Public Shared Function has(stdType As CESEnum_StdType, ByRef classId As Integer, ByRef classFullName As String, a4 As String,
                               canAdd As Boolean, ByRef addNew As Boolean) As Boolean
        Using frm As New frmDgn_SelectViewClass With {.Kind = "std" & CInt(stdType)}
            Dim setACL As Boolean
            has = frm.ShowAndReturn(classId, classFullName, a4, canAdd, setACL)
            addNew = frm.AddedNew
        End Using
    End Function

    ''' <summary>Stores a filter for reuse; a new one gets its DfId.</summary>
    Public Shared Function SaveFilter(ByRef filter As CESType_DataFilter) As Boolean
        Dim repo As New cDataFilterRepo
        repo.Connect(gESServer, "", "")
        With filter
            If repo.Save(.DfId, .RtId, .TvType, .UserId, .TId, .DataType, .DataFilter, .FilterDesc) Then Return True
        End With
        ErrorControl.EchoError(repo, 0)
        Return False
    End Function
End Class
