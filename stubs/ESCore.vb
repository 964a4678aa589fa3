' Stand-in for the data layer's attached (computed) fields of a template table, kept in the
' stand-in database (es_attchfields).
Namespace ESCore

    Public Enum CESEnum_AttchFldType
        AFT_Compute_Field = 1
    End Enum

    Public Class ESAttchField
        Public Property Id As Integer
        Public Property RtId As Integer
        Public Property RttId As Integer
        Public Property No As Integer
        Public Property Name As String
        Public Property AttchExpr As String
        Public Property AttchType As CESEnum_AttchFldType
    End Class

    Public Class ESAttchFieldRepo
        Inherits ESRepoBase

        ''' <summary>A new field (Id 0) is inserted and gets its Id; an existing one is updated.</summary>
        Public Function Save(field As ESAttchField) As Boolean
            Return Run(Function(cn)
                           If field.Id = 0 Then
                               EsDb.Exec(cn, "INSERT INTO es_attchfields(rtid, rttid, no, name, expr, atype) VALUES(@p0,@p1,@p2,@p3,@p4,@p5)",
                                         field.RtId, field.RttId, field.No, field.Name, field.AttchExpr, CInt(field.AttchType))
                               field.Id = EsDb.LastId(cn)
                           Else
                               EsDb.Exec(cn, "UPDATE es_attchfields SET name=@p1, expr=@p2, no=@p3 WHERE id=@p0",
                                         field.Id, field.Name, field.AttchExpr, field.No)
                           End If
                           Return True
                       End Function, False)
        End Function
    End Class
End Namespace

''' <summary>Loads a template table with its fields and attached fields.</summary>
Public Class ESRtTableRepo
    Inherits ESRepoBase

    ''' <summary>The template tables of one template.</summary>
    Public Function GetTables(rtId As Integer) As ESRtTables
        Dim tabs As New ESRtTables
        ClearError()
        Using cn = EsDb.Open(m_Conn)
            For Each r As DataRow In EsDb.Query(cn, "SELECT id FROM es_rttables WHERE rtid=@p0 ORDER BY id", rtId).Rows
                tabs.Add(GetOne(CInt(r("id"))))
            Next
        End Using
        Return tabs
    End Function

    Public Function GetOne(id As Integer) As ESRtTable
        Return Run(Function(cn)
                       Dim t = EsDb.Query(cn, "SELECT id, rtid, name FROM es_rttables WHERE id=@p0", id)
                       If t.Rows.Count = 0 Then
                           Fail(-1, "Template table " & id & " not found.")
                           Return Nothing
                       End If
                       Dim tab As New ESRtTable With {.Id = CInt(t.Rows(0)("id")), .RtId = CInt(t.Rows(0)("rtid")), .Name = CStr(t.Rows(0)("name"))}
                       For Each r As DataRow In EsDb.Query(cn, "SELECT name, alias, headmark FROM es_rtfields WHERE rttid=@p0 ORDER BY no", id).Rows
                           tab.Fields.Add(New ESRtField With {.Name = CStr(r("name")), .Alias = If(IsDBNull(r("alias")), "", CStr(r("alias"))), .HeadMark = CInt(r("headmark"))})
                       Next
                       For Each r As DataRow In EsDb.Query(cn, "SELECT id, rtid, rttid, no, name, expr, atype FROM es_attchfields WHERE rttid=@p0 ORDER BY no", id).Rows
                           tab.AttchFields.Add(New ESCore.ESAttchField With {.Id = CInt(r("id")), .RtId = CInt(r("rtid")), .RttId = CInt(r("rttid")), .No = CInt(r("no")),
                                               .Name = CStr(r("name")), .AttchExpr = CStr(r("expr")), .AttchType = CType(CInt(r("atype")), ESCore.CESEnum_AttchFldType)})
                       Next
                       Return tab
                   End Function, Nothing)
    End Function
End Class
