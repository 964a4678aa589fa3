' Turns data-view tree node keys into display and query state. GetDataTypeImgKey maps a node type
' to an image key. GetDataTvKey and GetDataFilterVal split a '|'-separated key, pass its segments
' to TvNodeKey.ParseKey, and write the view type and key into a dataStateSet. They also store
' either an XML condition list in filterCond or a stored filter string in filterValue. Option
' Compare Text makes InStr and the other string comparisons here case-insensitive.
Option Compare Text

''' <summary>
''' 数据视图关键常量
''' </summary>
''' <remarks></remarks>
Public Class DataKey
    
#Region "获取数据视图的图片KEY"

    ''' <summary>
    ''' 获取不同类型节点的图片KEY
    ''' </summary>
    ''' <param name="ipType"></param>
    ''' <returns>返回不同节点对应的图片KEY</returns>
    ''' <remarks></remarks>
    Friend Shared Function GetDataTypeImgKey(ipType As CESEnum_DataTvType) As String
        Dim rImgKey As String
        Select Case ipType
            Case CESEnum_DataTvType.TodoRoot : rImgKey = "todo"
            Case CESEnum_DataTvType.Todo : rImgKey = "mail"
            Case CESEnum_DataTvType.DoneRoot : rImgKey = "done"
            Case CESEnum_DataTvType.Done : rImgKey = "mail"
            Case CESEnum_DataTvType.Hanging : rImgKey = "folder"
            Case CESEnum_DataTvType.Folder : rImgKey = "folder"
            Case CESEnum_DataTvType.TmpRW : rImgKey = "tmp"
            Case CESEnum_DataTvType.TmpRWC : rImgKey = "tmp"
            Case CESEnum_DataTvType.TmpRO : rImgKey = "table"
            Case CESEnum_DataTvType.TmpWO : rImgKey = "tmp"
            Case CESEnum_DataTvType.Qry : rImgKey = "qry"
            Case CESEnum_DataTvType.View : rImgKey = "view"
            Case CESEnum_DataTvType.RecentUse : rImgKey = "tmp"
            Case CESEnum_DataTvType.Navagition : rImgKey = "nav"
            Case CESEnum_DataTvType.NoticeRoot, _
            CESEnum_DataTvType.Notice, _
            CESEnum_DataTvType.TmpNotice, _
            CESEnum_DataTvType.ValidNotice, _
            CESEnum_DataTvType.ExpiredNotice : rImgKey = "folder"
            Case CESEnum_DataTvType.Tmp : rImgKey = "tmp"
            Case CESEnum_DataTvType.TmpWord : rImgKey = "word"
            Case CESEnum_DataTvType.DashBoard : rImgKey = "dashboard"
            Case Else : rImgKey = "folder"
        End Select
        Return rImgKey
    End Function
#End Region

#Region "根据节点获取 数据视图节点的关键信息"

    ''' <summary>
    ''' 根据节点获取 数据视图节点的关键信息
    ''' </summary>
    ''' <param name="sNodeKey"></param>
    ''' <param name="nType">节点类型,不指定时，会自己分析上</param>
    ''' <param name="oDS">数据视图集合信息对象</param>
    ''' <remarks></remarks>
    Friend Shared Sub GetDataTvKey(sNodeKey As String, nType As CESEnum_DataTvType, _
                                     ByRef oDS As dataStateSet)
        Dim saryValue() As String, saryFilterCond() As String
        Dim n As Integer, p As Integer
        Dim vType As CESEnum_DataTvType
        Dim vLen As Integer
        Dim oSubNode As System.Xml.XmlElement
        Dim val As String, sVi As String, sF As String
        Dim sValue As String = String.Empty

        ' The segment after the last '|' identifies the view, and everything before it carries the
        ' conditions; a key without '|' makes Left below get length -1 and raise an error.
        p = InStrRev(sNodeKey, "|", , vbTextCompare)

        sF = Right(sNodeKey, Len(sNodeKey) - p)
        TvNodeKey.ParseKey(sF, vType, sValue)
        oDS.viewType = vType '视图类型
        oDS.viewKey = sValue '视图关键数据
        '处理数据节点的实际条件
        Dim oXmlDoc As New System.Xml.XmlDocument
        Dim oXmlConditions As System.Xml.XmlElement
        oXmlConditions = oXmlDoc.CreateElement("conds")
        Dim sFilter As String
        val = ""
        sF = Left(sNodeKey, p - 1)
        If nType = CESEnum_DataTvType.DataFolder Then
            TvNodeKey.ParseKey(sF, vType, sValue)
            ' sValue is read as 'names:values', with a comma list before the first ':' and a
            ' treeNodeConst.cstSplit list after it.
            p = InStr(1, sValue, ":")
            sVi = Mid(sValue, 1, p - 1)
            sFilter = Mid(sValue, p + 1)
            saryValue = Split(sVi, ",")
            saryFilterCond = Split(sFilter, treeNodeConst.cstSplit)
            vLen = UBound(saryValue) + 1
            ' The comma list sets the loop count and fills each cond's f attribute, while the
            ' matching cstSplit item fills v. For example, 'a,b:1' & cstSplit & '2' yields f=a v=1
            ' and f=b v=2, both with op '='.
            For n = 0 To vLen - 1
                sF = saryFilterCond(n) '条件
                val = saryValue(n)     '条件值
                oSubNode = oXmlDoc.CreateElement("cond")
                oXmlConditions.appendChild(oSubNode)
                With oSubNode
                    .SetAttribute("f", val)
                    .SetAttribute("op", "=")
                    .SetAttribute("v", sF)
                End With
            Next
        Else
            saryValue = Split(sNodeKey, "|") '节点主键分析
            vLen = UBound(saryValue)
            Dim valSub As String
            ' Starting next to the view segment, which UBound leaves out, and walking backwards,
            ' each segment's text before ':' is joined with ':'. Segments month|year|view thus
            ' give 'year:month', the order GetDateRange reads.
            For n = vLen - 1 To 0 Step -1
                valSub = saryValue(n) '解析子节点
                TvNodeKey.ParseKey(valSub, vType, sValue)
                p = InStr(1, sValue, ":")
                sF = Mid(sValue, 1, p - 1)
                val = val & IIf(val = "", "", ":") & sF
            Next
            Dim dt1 As Date, dt2 As Date
            ' The arguments are swapped against GetDateRange's names, so the period start returns
            ' in dt2 and the end in dt1; the >= bounds below therefore use dt2.
            GetDateRange(val, dt2, dt1)
            ' Done nodes filter on wi.comDate and all others on rep.filldate, with both bounds
            ' inclusive and CStr formatting dates in the current culture.
            If nType = CESEnum_DataTvType.Done Then
                oSubNode = oXmlDoc.CreateElement("cond")
                oXmlConditions.appendChild(oSubNode)
                With oSubNode
                    .SetAttribute("f", "wi.comDate")
                    .SetAttribute("op", ">=")
                    .SetAttribute("v", CStr(dt2))
                End With
                oSubNode = oXmlDoc.CreateElement("cond")
                oXmlConditions.appendChild(oSubNode)
                With oSubNode
                    .SetAttribute("f", "wi.comDate")
                    .SetAttribute("op", "<=")
                    .SetAttribute("v", CStr(dt1))
                End With
            Else '待办和在办
                oSubNode = oXmlDoc.CreateElement("cond")
                oXmlConditions.appendChild(oSubNode)
                With oSubNode
                    .SetAttribute("f", "rep.filldate")
                    .SetAttribute("op", ">=")
                    .SetAttribute("v", CStr(dt2))
                End With
                oSubNode = oXmlDoc.CreateElement("cond")
                oXmlConditions.appendChild(oSubNode)
                With oSubNode
                    .SetAttribute("f", "rep.filldate")
                    .SetAttribute("op", "<=")
                    .SetAttribute("v", CStr(dt1))
                End With
            End If
        End If
        ' filterCond receives the serialized <conds> element, or "" when no cond was appended.
        If oXmlConditions.HasChildNodes Then
            oDS.filterCond = oXmlConditions.OuterXml
        Else
            oDS.filterCond = ""
        End If
    End Sub
    ''' <summary>
    ''' 从格式串中获取时间范围
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="dt1"></param>
    ''' <param name="dt2"></param>
    ''' <remarks></remarks>
    Private Shared Sub GetDateRange(sValue As String, ByRef dt1 As Date, ByRef dt2 As Date)
        Dim y As Integer, m As Integer
        ' 'y:m' spans from the first moment of month m to one second before the next month, and a
        ' plain 'y' spans the whole year the same way. The Mid results convert implicitly to
        ' Integer, so non-numeric text raises an error.
        If InStr(sValue, ":") > 0 Then
            y = Mid(sValue, 1, InStr(sValue, ":") - 1)
            m = Mid(sValue, InStr(sValue, ":") + 1)
            dt1 = DateSerial(y, m, 1) '月初
            dt2 = DateAdd("s", -1, DateAdd("m", 1, dt1))
        Else
            y = CInt(sValue)
            dt1 = DateSerial(y, 1, 1) '年初
            dt2 = DateAdd("s", -1, DateAdd("yyyy", 1, dt1))
        End If
    End Sub
    ''' <summary>
    ''' 获取附加过滤器的格式串
    ''' </summary>
    ''' <param name="sNodeKey">数据过滤节点的KEY</param>
    ''' <param name="oStateSet">集合状态信息</param>
    ''' <remarks></remarks>
    Friend Shared Sub GetDataFilterVal(sNodeKey As String, oStateSet As dataStateSet)
        '数据(过滤器)|过滤器节点
        Dim p As Integer
        Dim nFilterId As Integer
        Dim vType As CESEnum_DataTvType
        Dim okey As String, sFilterValue As String

        ' The split is at the first '|': the part after it becomes viewKey and viewType, and the
        ' part before it carries the filter id after its ':'.
        p = InStr(1, sNodeKey, "|") '节点主键分析
        Dim sN As String = Mid(sNodeKey, p + 1)
        okey = Mid(sNodeKey, 1, p - 1)
        Dim vValue As String = String.Empty
        TvNodeKey.ParseKey(sN, vType, vValue)
        oStateSet.viewKey = vValue  '用户过滤方案的相关信息
        oStateSet.viewType = vType

        Dim oFltRepo As cDataFilterRepo
        p = InStr(1, okey, ":")
        ' This conversion runs before On Error is set, so a bad id raises to the caller instead of
        ' reaching ErrH.
        nFilterId = CLng(Mid(okey, p + 1))
        oFltRepo = New cDataFilterRepo
        ' From here on, any error, including a nonzero repository ErrNumber re-raised below,
        ' clears filterValue, is reported through EchoError and resumes at ErrExit.
        On Error GoTo ErrH
        oFltRepo.Connect(gcn, "", "")
        '【获取过滤器的设置】
        sFilterValue = oFltRepo.GetFilters(nFilterId)
        If oFltRepo.ErrNumber <> 0 Then
            Err.Raise(oFltRepo.ErrNumber, , oFltRepo.ErrDescription)
        End If
        oStateSet.filterValue = sFilterValue
' Both success and ErrH end here, so the repository reference is released on either path.
ErrExit:
        oFltRepo = Nothing
        Exit Sub
ErrH:
        oStateSet.filterValue = ""
        EchoError(Err.Number, Err.Description, "", True, 0)
        Resume ErrExit
    End Sub

#End Region

End Class
