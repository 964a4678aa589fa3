Option Compare Text

''' <summary>
''' Holds the 1-based column positions of known system columns in a result set; 0 means the column
''' was not found. As a Structure it is copied on assignment, so calling setMe or getMe on a copy
''' leaves the original unchanged.
''' </summary>
Public Structure dataGridHeader
    ''' <summary>
    ''' Position of the "_rcId" column, filled only by getMe with xSl True; a field is read back as
    ''' a column index by subtracting 1.
    ''' </summary>
    Public rcId As Integer
    Public lstFiller As Integer
    Public wiId As Integer
    Public lockState As Integer
    ''' <summary>
    ''' Set from the "_dlDate" column; like every position field here it stores where the column
    ''' sits, not the column's value.
    ''' </summary>
    Public dlDate As Integer
    Public state1 As Integer
    Public canUpdate As Integer
    ''' <summary>
    ''' Field names and column names differ for several members: canUpdate, CanDelete, canExport and
    ''' canPrint come from "_upd", "_del", "_exp" and "_prt".
    ''' </summary>
    Public CanDelete As Integer
    Public canExport As Integer
    Public canPrint As Integer
    ''表名称相同标记为1，第一个不同的表为2
    Public isFirst As Integer
    Public noticeState As Integer
    ''' <summary>
    ''' canLock and canUnlock come from "_lock" and "_unlock"; the two names are separate Case
    ''' labels, so "_unlock" never sets canLock.
    ''' </summary>
    Public canLock As Integer
    Public canUnlock As Integer
    ''' <summary>
    ''' Declared after canUnlock but reset early in setMe; order in either list has no effect.
    ''' </summary>
    Public lockDeleteState As Integer
    ''' <summary>
    ''' Rn and Cn come from "_rn" and "_cn"; "_rowNum" is a separate column that counts as key but
    ''' sets neither.
    ''' </summary>
    Public Rn As Integer
    Public Cn As Integer
    ''' <summary>
    ''' Set only by "_canWatchWfProc"; a "_canWatchWfProc1" column is listed as key but leaves this
    ''' at its previous value.
    ''' </summary>
    Public canWatchWfProc As Integer
    ''' <summary>
    ''' canPrintDeal and canPrintRead come from "_dealPrt" and "_readPrt".
    ''' </summary>
    Public canPrintDeal As Integer
    Public canPrintRead As Integer
    Public read As Integer
    Public tId As Integer '表ID
    Public canReturn As Integer '是否可以打回
    Public saveRetData As Integer ''是否保存打回数据
    Public todoUserCanDel As Integer ''待办人可以删除待办记录

    Public procState As Integer ' 发起的流程的状态
    ''' <summary>
    ''' getMe only writes positions for the columns it finds. Call this first when reusing an
    ''' instance, or positions from an earlier result remain.
    ''' </summary>
    Friend Sub setMe()
        ' Each of the 26 position fields is zeroed here; a field added to the structure needs a
        ' line here as well as a Case in both getMe overloads, or a reused instance keeps its old
        ' position.
        rcId = 0
        lstFiller = 0
        wiId = 0
        lockState = 0
        lockDeleteState = 0
        dlDate = 0
        state1 = 0
        canUpdate = 0
        CanDelete = 0
        canExport = 0
        canPrint = 0
        isFirst = 0
        noticeState = 0
        canLock = 0
        canUnlock = 0
        Rn = 0
        Cn = 0
        canWatchWfProc = 0
        canPrintDeal = 0
        canPrintRead = 0
        read = 0
        tId = 0
        canReturn = 0
        saveRetData = 0
        todoUserCanDel = 0
        procState = 0

    End Sub
    ''' <summary>
    ''' 获取表头的主要信息,返回有效内容的字段个数
    ''' </summary>
    ''' <param name="rs"></param>
    ''' <param name="sVc"> </param>
    ''' <param name="xSl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getMe(ByRef rs As CLDBCommon.IESRecordset, _
                               Optional sVc As String = "", _
                               Optional xSl As Boolean = True) As String
        ' fn drives the Select Case; the Case Else branch reads rs.fieldName(n - 1) again instead
        ' of fn.
        Dim fn As String, fv As String
        Dim n As Integer, lc As Integer
        Dim isKeyCol As Boolean
        ' n is the 1-based position and n - 1 the field index. With no fields the loop is skipped
        ' and "" is returned.
        lc = rs.fieldCount
        fv = ""
        ' Example: columns "_rcId", "Name", "Age", "code" with sVc "Name,Code" set rcId to 1, and
        ' the returned list holds 1, 2 and 4, since "code" matches "Code" case-insensitively and
        ' "Age" is not listed.
        For n = 1 To lc
            ' Cleared for each column so a match on one field is not carried into the next.
            isKeyCol = False
            ''获取记录集的内容
            fn = rs.fieldName(n - 1)
            ' Option Compare Text makes these matches case-insensitive, so "_RCID" matches
            ' "_rcId". If a name repeats, the last position is stored, while every position goes
            ' into the list.
            Select Case fn
                Case "_rcId"
                    ' When xSl is False, only the returned list is built and no position field is
                    ' touched.
                    If xSl Then rcId = n
                    isKeyCol = True
                ' Columns that match no Case and are absent from sVc are left out of the list and
                ' set no field.
                Case "_lstFiller"
                    If xSl Then lstFiller = n
                    isKeyCol = True
                Case "_wiId"
                    If xSl Then wiId = n
                    isKeyCol = True
                Case "_lockState"
                    If xSl Then lockState = n
                    isKeyCol = True
                Case "_dlDate"
                    If xSl Then dlDate = n
                    isKeyCol = True
                Case "_state1"
                    If xSl Then state1 = n
                    isKeyCol = True
                Case "_upd"
                    If xSl Then canUpdate = n
                    isKeyCol = True
                Case "_del"
                    If xSl Then CanDelete = n
                    isKeyCol = True
                Case "_exp"
                    If xSl Then canExport = n
                    isKeyCol = True
                Case "_prt"
                    If xSl Then canPrint = n
                    isKeyCol = True
                Case "_First"
                    If xSl Then isFirst = n
                    isKeyCol = True
                Case "_noticeState"
                    If xSl Then noticeState = n
                    isKeyCol = True
                Case "_lock"
                    If xSl Then canLock = n
                    isKeyCol = True
                Case "_unlock"
                    If xSl Then canUnlock = n
                    isKeyCol = True
                ' These columns count as key columns but have no position field.
                Case "_rowNum" '行号
                    ' "_rowNum", "_creDate" and "_comDate" are put in the list whether or not xSl
                    ' is True, since only the list depends on them.
                    isKeyCol = True
                Case "_creDate"
                    isKeyCol = True
                Case "_comDate"
                    isKeyCol = True
                Case "_rn"
                    If xSl Then Rn = n
                    isKeyCol = True
                Case "_cn"
                    If xSl Then Cn = n
                    isKeyCol = True
                Case "_lockDeleteState"
                    If xSl Then lockDeleteState = n
                    isKeyCol = True
                Case "_canWatchWfProc"
                    If xSl Then canWatchWfProc = n
                    isKeyCol = True
                ' The trailing "1" makes this a different label from "_canWatchWfProc", and Option
                ' Compare Text does not ignore digits.
                Case "_canWatchWfProc1"
                    isKeyCol = True
                Case "_dealPrt"
                    If xSl Then canPrintDeal = n
                    isKeyCol = True
                Case "_readPrt"
                    If xSl Then canPrintRead = n
                    isKeyCol = True
                Case "_read"
                    If xSl Then read = n
                    isKeyCol = True
                Case "_tId"
                    If xSl Then tId = n
                    isKeyCol = True
                Case "_canReturn"
                    If xSl Then canReturn = n
                    isKeyCol = True
                Case "_saveRetData"
                    If xSl Then saveRetData = n
                    isKeyCol = True
                Case "_procState"
                    If xSl Then procState = n
                    isKeyCol = True
                ' FillDate, LstFillDate and PrintTime lack the leading underscore yet are always
                ' key columns, so callers need not add them to sVc.
                Case "FillDate"
                    isKeyCol = True
                Case "LstFillDate"
                    isKeyCol = True
                Case "PrintTime"
                    isKeyCol = True
                Case "_todoUserCanDel"
                    If xSl Then todoUserCanDel = n
                    isKeyCol = True
                ' Names handled by an earlier Case never reach this branch, so repeating them in
                ' sVc has no effect.
                Case Else
                    ' sVc is a comma-separated list of extra key column names. Wrapping both sides
                    ' in commas matches whole entries only, so "Name" does not match "FullName". A
                    ' space after a comma stops the next name from matching.
                    If InStr(1, "," & sVc & ",", "," & rs.fieldName(n - 1) & ",", vbTextCompare) > 0 Then
                        isKeyCol = True
                    End If
            End Select
            ' Positions are added in column order, so the list is ascending and follows the field
            ' order of rs.
            If isKeyCol Then
                ' Each key column's position is added to fv through AppItemToList with "," as
                ' separator.
                AppItemToList(CStr(n), fv, ",", False)
            End If
        Next
        ' The result is a list of positions, not names; callers map them back with
        ' fieldName(position - 1).
        getMe = fv
    End Function
    ''' <summary>
    ''' Same mapping as the recordset overload, applied to a DataTable's columns; positions are
    ''' still 1-based, so tbl.Columns(rcId - 1) is the "_rcId" column. The two Case lists must be
    ''' kept identical, or the same data yields different positions depending on its source.
    ''' </summary>
    Friend Function getMe(tbl As System.Data.DataTable,
                               Optional sVc As String = "",
                               Optional xSl As Boolean = True) As String
        Dim fn As String, fv As String
        Dim n As Integer, lc As Integer
        Dim isKeyCol As Boolean
        ' A table with no columns skips the loop and returns "", leaving every field as it was.
        lc = tbl.Columns.Count
        fv = ""
        For n = 1 To lc
            isKeyCol = False
            ''获取记录集的内容
            fn = tbl.Columns(n - 1).ColumnName
            ' Option Compare Text covers the whole file, so these matches ignore case here too,
            ' and a DataTable column named "_RCID" sets rcId.
            Select Case fn
                Case "_rcId"
                    If xSl Then rcId = n
                    isKeyCol = True
                Case "_lstFiller"
                    If xSl Then lstFiller = n
                    isKeyCol = True
                Case "_wiId"
                    If xSl Then wiId = n
                    isKeyCol = True
                Case "_lockState"
                    If xSl Then lockState = n
                    isKeyCol = True
                Case "_dlDate"
                    If xSl Then dlDate = n
                    isKeyCol = True
                Case "_state1"
                    If xSl Then state1 = n
                    isKeyCol = True
                Case "_upd"
                    If xSl Then canUpdate = n
                    isKeyCol = True
                Case "_del"
                    If xSl Then CanDelete = n
                    isKeyCol = True
                Case "_exp"
                    If xSl Then canExport = n
                    isKeyCol = True
                Case "_prt"
                    If xSl Then canPrint = n
                    isKeyCol = True
                Case "_First"
                    If xSl Then isFirst = n
                    isKeyCol = True
                Case "_noticeState"
                    If xSl Then noticeState = n
                    isKeyCol = True
                Case "_lock"
                    If xSl Then canLock = n
                    isKeyCol = True
                Case "_unlock"
                    If xSl Then canUnlock = n
                    isKeyCol = True
                ' As in the recordset overload, these three columns go into the list without a
                ' position field.
                Case "_rowNum" '行号
                    isKeyCol = True
                Case "_creDate"
                    isKeyCol = True
                Case "_comDate"
                    isKeyCol = True
                Case "_rn"
                    If xSl Then Rn = n
                    isKeyCol = True
                Case "_cn"
                    If xSl Then Cn = n
                    isKeyCol = True
                Case "_lockDeleteState"
                    If xSl Then lockDeleteState = n
                    isKeyCol = True
                Case "_canWatchWfProc"
                    If xSl Then canWatchWfProc = n
                    isKeyCol = True
                Case "_canWatchWfProc1"
                    isKeyCol = True
                Case "_dealPrt"
                    If xSl Then canPrintDeal = n
                    isKeyCol = True
                Case "_readPrt"
                    If xSl Then canPrintRead = n
                    isKeyCol = True
                Case "_read"
                    If xSl Then read = n
                    isKeyCol = True
                Case "_tId"
                    If xSl Then tId = n
                    isKeyCol = True
                Case "_canReturn"
                    If xSl Then canReturn = n
                    isKeyCol = True
                Case "_saveRetData"
                    If xSl Then saveRetData = n
                    isKeyCol = True
                Case "_procState"
                    If xSl Then procState = n
                    isKeyCol = True
                Case "FillDate"
                    isKeyCol = True
                Case "LstFillDate"
                    isKeyCol = True
                Case "PrintTime"
                    isKeyCol = True
                Case "_todoUserCanDel"
                    If xSl Then todoUserCanDel = n
                    isKeyCol = True
                ' The sVc check matches whole comma-delimited entries, case-insensitively, and
                ' looks only at ColumnName, not at column captions.
                Case Else
                    If InStr(1, "," & sVc & ",", "," & tbl.Columns(n - 1).ColumnName & ",", vbTextCompare) > 0 Then
                        isKeyCol = True
                    End If
            End Select
            ' With xSl False this is the only effect of a match, so the structure's fields stay as
            ' they were.
            If isKeyCol Then
                AppItemToList(CStr(n), fv, ",", False)
            End If
        Next
        ' Both overloads return the same kind of list, so a caller can switch data source without
        ' changing how it reads the result.
        getMe = fv
    End Function
End Structure
