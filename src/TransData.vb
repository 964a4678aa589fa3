' Copies an IESRecordset into a DataTable, either as one table row per record (TransRs) or as a
' cross table (TransRs_Cross). In the cross table, cell positions come from the _rcId, _rn and _cn
' fields and from the HeadMark of each matching ESRtField. Both functions build the columns first
' from the recordset's field names and types, mapped through cldTp, and store each numeric scale
' as a format in the column caption. They then read every record, turning date values into text.
' TransRs_Cross reads the recordset twice, so the recordset must support MoveFirst, and it leaves
' the cursor back on the first record. Option Compare Text makes the field-name tests below ignore
' case.
Option Compare Text

Imports CLDBCommon

Public Class TransData
    ''' <summary>
    ''' 转换Recordset,到datatable.
    ''' </summary>
    ''' <param name="rs"></param>
    ''' <param name="linkCols">多数情况下是主键，reference_f,用,分隔。</param>
    ''' <param name="linkNos">连接关系的行号数组。用linkCols的多个值,放到linkNos[0] </param>
    Public Shared Function TransRs(rs As CLDBCommon.IESRecordset, Optional linkCols As String = "" _
                     , Optional ByVal linkNos(,) As String = Nothing _
                     , Optional ByRef rcIdColIdx As Int32 = 0 _
                     , Optional ByRef rnColIdx As Int32 = 0 _
                     ) As DataTable
        ' A null recordset yields Nothing rather than an empty table, so callers must check the
        ' result.
        If rs Is Nothing Then Return Nothing

        Dim row() As Object
        Dim fieldType As CLDBCommon.ESDataTypes
        Dim fldCnt As Int32
        Dim dt As DataTable
        Dim col As DataColumn

        Dim i As Int32

        fldCnt = rs.fieldCount

        ' create columns:
        dt = New DataTable

        Dim maxDigit As Int32
        Dim strDigitFmt As String

        Dim vP As Object
        Dim vgColIdx As Generic.List(Of Int32)

        strDigitFmt = ""
        vgColIdx = New Generic.List(Of Int32)

        For i = 0 To fldCnt - 1
            col = New DataColumn()

            col.ColumnName = rs.fieldName(i)

            fieldType = rs.fieldType(i)

            ' DateTime fields become String columns unless the current UI culture name is found by
            ' PubFunc.ItemExists in the listed culture names.
            If (fieldType = CLDBCommon.ESDataTypes.TP_DATETIME) AndAlso Not (PubFunc.ItemExists(System.Threading.Thread.CurrentThread.CurrentUICulture.Name, "zh-CN,zh-TW,en,ja,sv", ",")) Then
                col.DataType = GetType(System.String)
            Else
                col.DataType = cldTp(fieldType)
            End If

            ' rcIdColIdx and rnColIdx are reported one-based, so field 0 gives 1. They keep the
            ' caller's value when no field has that name, and under Option Compare Text "_RCID"
            ' matches as well.
            If rs.fieldName(i) = "_rcId" Then
                rcIdColIdx = i + 1
            End If
            If rs.fieldName(i) = "_rn" Then
                rnColIdx = i + 1
            End If

            ' The scale is kept as a display format in the caption: scale 2 gives "0.##", and
            ' scale 0 makes StrDup return "", which leaves an empty caption.
            If fieldType = CLDBCommon.ESDataTypes.TP_NUMERIC Then
                maxDigit = rs.fieldScale(i)

                strDigitFmt = StrDup(maxDigit, "#")

                If String.IsNullOrEmpty(strDigitFmt) Then
                    col.Caption = ""
                Else
                    col.Caption = "0." & strDigitFmt
                End If
            End If

            ' Indexes of date fields are collected so that each value in them can be reformatted
            ' while rows are read.
            If fieldType = CLDBCommon.ESDataTypes.TP_DATETIME Then
                vgColIdx.Add(i)
            End If

            col.AllowDBNull = True
            dt.Columns.Add(col)
        Next

        ' add rows

        ReDim row(fldCnt - 1)

        Do While Not rs.eof
            For i = 0 To fldCnt - 1
                vP = rs.fields(i)
                ' A missing field value is stored as DBNull, so every absent cell reads the same
                ' way.
                If vP Is Nothing Then
                    vP = DBNull.Value
                End If

                If IsDBNull(vP) Then
                Else
                    ' Dates are stored as "General Date" text, with a trailing midnight time
                    ' cut off in either the " 0:00:00" or the "00.00.00" form. A non-date
                    ' value in a date column becomes "", or DBNull where the column is DateTime.
                    If vgColIdx.Contains(i) Then
                        If IsDate(vP) Then
                            vP = Format(vP, "General Date")
                            If vP.ToString.EndsWith(" 0:00:00") Then
                                vP = vP.ToString.Replace(" 0:00:00", "")
                            ElseIf vP.ToString.EndsWith("00.00.00") Then
                                vP = vP.ToString.Replace("00.00.00", "")
                            End If
                        ElseIf dt.Columns(i).DataType Is GetType(System.String) Then
                            vP = ""
                        Else
                            vP = DBNull.Value
                        End If
                    End If
                End If
                row(i) = vP
            Next
            ' One buffer array is reused for every record; Rows.Add copies its values into a new
            ' DataRow, so overwriting the buffer for the next record leaves earlier rows intact.
            dt.Rows.Add(row)

            rs.MoveNext()
        Loop 'end of loop enum

        TransRs = dt
    End Function

    ''' <summary>
    ''' 转换:交叉表风格 rs==>DataTable.
    ''' 仍按行加载, 增加更多计算内容.
    ''' 需要rs排序,按照rcid,cn,rn.
    ''' </summary>
    ''' <param name="tab"></param>
    ''' <param name="rs"></param>
    ''' <remarks></remarks>
    Public Shared Function TransRs_Cross(tab As ESRtTable, rs As CLDBCommon.IESRecordset) As DataTable
        If rs Is Nothing Then Return Nothing

        Dim values() As String
        Dim row() As Object
        Dim data(,) As Object
        Dim rce As Boolean
        Dim fieldName As String
        Dim fldVaue As Object
        Dim x As Int32, xStart As Int32
        Dim y As Int32
        Dim cnt As Int32
        Dim fieldType As CLDBCommon.ESDataTypes
        Dim rs_fldCnt As Int32
        Dim dt As DataTable
        Dim col As DataColumn
        Dim rn As Int32
        Dim rcIdV As String
        Dim rcei As Int32
        Dim fi As ESRtField

        rs_fldCnt = rs.fieldCount

        ' rcHH maps each _rcId to the largest _rn seen for it, and cnt ends as the largest _cn;
        ' together they size the grid that is filled later.
        Dim rcHH As New Dictionary(Of String, Int32)

        '计算最大行数:
        While Not rs.eof
            rcIdV = rs.fieldsText("_rcId", Nothing)
            rn = rs.fieldsInt("_rn", 0)
            If Not rcHH.ContainsKey(rcIdV) Then
                rcHH.Add(rcIdV, rn)
            End If

            If rcHH(rcIdV) < rn Then
                rcHH(rcIdV) = rn
            End If

            If cnt < rs.fieldsInt("_cn", 0) Then
                cnt = rs.fieldsInt("_cn", 0)
            End If

            rs.MoveNext()
        End While

        ' The cursor is rewound so the fill pass further down can read the records again from the
        ' start.
        rs.MoveFirst()

        ' rcei is the sum of each group's largest _rn, which is the number of data rows needed;
        ' groups with largest _rn 3 and 2 give 5.
        For Each rcIdV In rcHH.Keys
            rcei = rcei + rcHH(rcIdV)
        Next

        ' create columns:
        dt = New DataTable

        Dim maxDigit As Int32
        Dim strDigitFmt As String

        strDigitFmt = ""

        Dim hmDic As Dictionary(Of String, String)
        Dim hm As Int32

        Dim vgColIdx As Generic.List(Of Int32)

        vgColIdx = New Generic.List(Of Int32)

        Dim rowCntForColSum As Int32
        rowCntForColSum = 0

        rce = False
        ' hmDic maps a field name to "columnIndex:headMark", for example "3:1". Fields unknown to
        ' tab get mark -1, while HeadMark 0 and 2 fields get no entry and later fall back to the
        ' "hm0" entry.
        hmDic = New Dictionary(Of String, String)

        For i As Int32 = 0 To rs_fldCnt - 1
            fieldName = rs.fieldName(i)

            fi = tab.Fields.FindByNameOrAlias(fieldName)

            ' Fields unknown to tab become plain columns, built as in TransRs but without the
            ' culture check.
            If fi Is Nothing Then
                hmDic.Add(fieldName, dt.Columns.Count & ":-1")

                col = New DataColumn()
                col.ColumnName = fieldName
                fieldType = rs.fieldType(i)
                col.DataType = cldTp(fieldType)

                If fieldType = CLDBCommon.ESDataTypes.TP_NUMERIC Then
                    maxDigit = rs.fieldScale(i)

                    strDigitFmt = StrDup(maxDigit, "#")

                    If String.IsNullOrEmpty(strDigitFmt) Then
                        col.Caption = ""
                    Else
                        col.Caption = "0." & strDigitFmt
                    End If
                End If

                If fieldType = CLDBCommon.ESDataTypes.TP_DATETIME Then
                    vgColIdx.Add(i)
                End If

                col.AllowDBNull = True
                dt.Columns.Add(col)

            Else
                ' 列头
                ' 行头
                ' cross项
                ' 内容data

                If fi.HeadMark = 0 Then
                    ' A HeadMark 0 field takes no column of its own; its values fill the shared
                    ' cross columns added after this loop.
                    rce = True
                ElseIf fi.HeadMark = 1 Then
                    ' A HeadMark 1 field gets its own column, whose values are written only into
                    ' data rows.
                    hmDic.Add(fieldName, dt.Columns.Count & ":" & fi.HeadMark)
                    col = New DataColumn()
                    col.ColumnName = fieldName
                    fieldType = rs.fieldType(i)
                    col.DataType = cldTp(fieldType)

                    If fieldType = CLDBCommon.ESDataTypes.TP_NUMERIC Then
                        maxDigit = rs.fieldScale(i)

                        strDigitFmt = StrDup(maxDigit, "#")

                        If String.IsNullOrEmpty(strDigitFmt) Then
                            col.Caption = ""
                        Else
                            col.Caption = "0." & strDigitFmt
                        End If
                    End If

                    If fieldType = CLDBCommon.ESDataTypes.TP_DATETIME Then
                        vgColIdx.Add(i)
                    End If

                    col.AllowDBNull = True
                    dt.Columns.Add(col)

                ElseIf fi.HeadMark = 2 Then
                    ' cross项目:不占用列数.
                    rowCntForColSum = rowCntForColSum + 1

                End If

            End If
        Next

        ' One cross column is added for each _cn value up to cnt, starting at the index stored
        ' under "hm0", so _cn 1 maps to nonShowColName1.
        If rce OrElse (rowCntForColSum > 0) Then
            hmDic.Add("hm0", dt.Columns.Count & ":0")

            For c As Int32 = 0 To cnt - 1
                col = New DataColumn()
                col.ColumnName = "nonShowColName" & (c + 1)
                col.DataType = cldTp(CLDBCommon.ESDataTypes.TP_VARCHAR)
                col.AllowDBNull = True
                dt.Columns.Add(col)
            Next
        End If

        ' An empty recordset returns the table with its columns but no rows.
        If rs.eof Then Return dt

        ' add Rows

        Dim restColIdx As Int32
        xStart = -1

        restColIdx = 0

        Dim dtCnt As Int32

        ' add rows
        dtCnt = rcei + rowCntForColSum * rcHH.Count
        ' Each _rcId group gets rowCntForColSum header rows followed by that group's largest-_rn
        ' data rows. Two groups with largest _rn 3 and 2 and one HeadMark 2 field give 5 + 1*2 = 7
        ' grid rows.
        ReDim data(dtCnt - 1, dt.Columns.Count - 1)

        Dim rwi As Int32
        rwi = 0

        Dim rcIdV2 As String
        rcIdV2 = ""

        Dim cn As Int32

        Do While Not rs.eof
            restColIdx = 0

            rcIdV = rs.fieldsText("_rcId", Nothing)
            rn = rs.fieldsInt("_rn", 0)

            ' rwi is the group's first grid row, and it skips past the previous group's header and
            ' data rows when _rcId changes. With one header row and a first group of largest _rn
            ' 3, the second group starts at row 4. Because rwi only moves on a change, rows of one
            ' _rcId must be contiguous.
            If (rcIdV2 <> "") AndAlso (rcIdV <> rcIdV2) Then
                rwi = rwi + (rcHH(rcIdV2) + rowCntForColSum)
            End If

            cn = rs.fieldsInt("_cn", 0)
            xStart = -1
            ' add row:
            For i As Int32 = 0 To rs_fldCnt - 1
                fieldName = rs.fieldName(i)

                ' _cn only selects the cross column and is not copied, so any column made for it
                ' stays empty.
                If (fieldName = "_cn") Then
                    Continue For
                End If

                fldVaue = rs.fields(i)

                If fldVaue Is Nothing Then
                    fldVaue = DBNull.Value
                End If

                If IsDBNull(fldVaue) Then
                    'Nothing
                Else
                    ' Unlike TransRs, here a non-date value always becomes DBNull and the time part
                    ' is kept.
                    If vgColIdx.Contains(i) Then
                        If IsDate(fldVaue) Then
                            fldVaue = Format(fldVaue, "General Date")
                        Else
                            fldVaue = DBNull.Value
                        End If
                    End If
                End If

                If hmDic.ContainsKey(fieldName) Then
                    values = hmDic(fieldName).Split(":"c)
                    hm = CInt(values(1))
                Else
                    ' HeadMark 0 and 2 fields have no entry, so their base column is the first
                    ' cross column. "hm0" exists whenever such a field exists, since each one sets
                    ' rce or raises rowCntForColSum.
                    values = hmDic("hm0").Split(":"c)

                    fi = tab.Fields.FindByNameOrAlias(fieldName)
                    hm = fi.HeadMark
                End If

                x = CInt(values(0))

                ' Mark -1 values go into the record's data row rn. The group's record with rn 1
                ' and cn 1 also copies them into every header row, except for _rn itself.
                If hm = -1 Then
                    If rn = 1 AndAlso (cn = 1) AndAlso (fieldName <> "_rn") Then
                        For c As Int32 = 0 To rowCntForColSum - 1
                            data(c + rwi, x) = fldVaue
                        Next
                    End If
                    data(rn + rwi - 1 + rowCntForColSum, x) = fldVaue
                ElseIf hm = 1 Then
                    data(rn + rwi - 1 + rowCntForColSum, x) = fldVaue
                ElseIf hm = 2 Then
                    ' HeadMark 2 values fill header rows. The n-th such field in a record goes to
                    ' header row n-1 of the group, in the cross column for that record's _cn; cn
                    ' 2, for example, uses the second cross column.
                    If xStart = -1 Then
                        xStart = x
                    End If
                    data(restColIdx + rwi, xStart + cn - 1) = fldVaue
                    restColIdx = restColIdx + 1
                ElseIf hm = 0 Then
                    ' A record with rn 2 and cn 3, in a group starting at row 4 with one header
                    ' row, fills grid row 4 + 2 - 1 + 1 = 6 in the third cross column.
                    data(rn + rwi - 1 + rowCntForColSum, x + cn - 1) = fldVaue
                End If
            Next

            rcIdV2 = rcIdV
            rs.MoveNext()
        Loop 'end of loop enum

        ' The cursor is left on the first record for the caller.
        rs.MoveFirst()

        ' Each grid row is copied into a fresh array before it is added; cells that were never
        ' written stay Nothing.
        For x = 0 To UBound(data, 1)
            row = New Object(UBound(data, 2)) {}
            For y = 0 To UBound(data, 2)
                row(y) = data(x, y)
            Next
            dt.Rows.Add(row)
        Next

        TransRs_Cross = dt
    End Function

    ''' <summary>
    ''' Any type other than integer, date and numeric, TP_VARCHAR included, becomes a String column.
    ''' </summary>
    Friend Shared Function cldTp(fieldType As CLDBCommon.ESDataTypes) As System.Type
        If fieldType = CLDBCommon.ESDataTypes.TP_INT Then
            cldTp = System.Type.GetType("System.Int32")
        ElseIf fieldType = CLDBCommon.ESDataTypes.TP_DATETIME Then
            cldTp = System.Type.GetType("System.DateTime")
        ElseIf fieldType = CLDBCommon.ESDataTypes.TP_NUMERIC Then
            cldTp = System.Type.GetType("System.Decimal")
        Else
            cldTp = System.Type.GetType("System.String")
        End If
    End Function

    Private Shared Function InList(item As String, list As String, Optional ByVal separator As String = ",") As Boolean

        If String.IsNullOrEmpty(list) Then
            Return False
        End If
        ' Wrapping both sides in separators matches whole items only. Item "en" in "zh-CN,en" is
        ' found as ",en," inside ",zh-CN,en,", but "e" is not. The match ignores case, and an
        ' empty list gives False.
        Return (separator + list + separator).IndexOf(separator + item + separator, StringComparison.OrdinalIgnoreCase) >= 0
    End Function
End Class
