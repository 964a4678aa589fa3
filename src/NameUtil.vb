Imports System.Text.RegularExpressions

''' <summary>Rules for the names of template-table fields.</summary>
Public Class NameUtil
    ''' <summary>The name trimmed, with each white-space run replaced by the alternative text.</summary>
    Public Shared Function Alternative(name As String, alternativeText As String) As String
        Return Regex.Replace(Trim(name), "\s+", alternativeText)
    End Function

    ''' <summary>
    ''' A field name starts with a letter (or a CJK character) and holds only letters, digits and
    ''' "_"; names starting with "_" are the system columns'.
    ''' </summary>
    Public Shared Function IsValidRtFieldName(name As String, ByRef msg As String) As Boolean
        If String.IsNullOrEmpty(name) Then
            msg = Lang.Sug("R87204", "请输入字段名")
            Return False
        End If
        If Not Regex.IsMatch(name, "^[\p{L}][\p{L}\p{Nd}_]*$") Then
            msg = Lang.Format(Lang.Sug("R87206", "字段名 @ 无效：须以字母开头，只能包含字母、数字和下划线。"), name)
            Return False
        End If
        If name.Length > 64 Then
            msg = Lang.Format(Lang.Sug("R87207", "字段名 @ 过长，最多 64 个字符。"), name)
            Return False
        End If
        msg = ""
        Return True
    End Function
End Class
