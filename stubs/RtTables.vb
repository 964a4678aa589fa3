' Stand-in for the data layer's template tables (ESRtTable, its fields and attached fields),
' kept in the stand-in database (es_rttables, es_rtfields, es_attchfields).
Public Class ESRtField
    Public Property Name As String
    Public Property [Alias] As String
    ''' <summary>0 content, 1 row header, 2 cross item.</summary>
    Public Property HeadMark As Integer
End Class

Public Class ESRtFields
    Inherits List(Of ESRtField)

    Public Function FindByNameOrAlias(name As String) As ESRtField
        Return Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) OrElse
                                (Not String.IsNullOrEmpty(f.Alias) AndAlso String.Equals(f.Alias, name, StringComparison.OrdinalIgnoreCase)))
    End Function
End Class

Public Class ESRtTable
    Public Property Id As Integer
    Public Property RtId As Integer
    Public Property Name As String
    Public Property Fields As New ESRtFields
    Public Property AttchFields As New List(Of ESCore.ESAttchField)
End Class
