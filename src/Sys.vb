Imports System.Text.RegularExpressions

''' <summary>Checks and trims the names the designers enter.</summary>
Public Class Sys
    ''' <summary>The text without leading and trailing white space (line breaks too) and the characters of extra.</summary>
    Public Shared Function TrimStr(s As String, extra As String) As String
        Return If(s, "").Trim((" " & vbTab & vbCr & vbLf & ChrW(&H3000) & If(extra, "")).ToCharArray())
    End Function

    ''' <summary>A name of a stored object (view, model): not empty, at most 64 characters, none of \ / : * ? " ' &lt; &gt; | [ ] or control characters.</summary>
    Public Shared Function isAvlbStdName(name As String, ByRef errStr As String) As Boolean
        If String.IsNullOrEmpty(name) Then
            errStr = Lang.Sug("R37017", "请输入视图名称")
        ElseIf name.Length > 64 Then
            errStr = Lang.Format(Lang.Sug("R37054", "名称 @ 过长，最多 64 个字符。"), name)
        ElseIf Regex.IsMatch(name, "[\\/:*?""'<>|\[\]\p{Cc}]") Then
            errStr = Lang.Format(Lang.Sug("R37055", "名称 @ 不能包含 \ / : * ? "" ' < > | [ ] 等字符。"), name)
        Else
            errStr = ""
            Return True
        End If
        Return False
    End Function

    ''' <summary>A result field name follows the rules of field names (NameUtil).</summary>
    Public Shared Function isAvlbFldName(name As String, ByRef errStr As String) As Boolean
        Return NameUtil.IsValidRtFieldName(name, errStr)
    End Function
End Class
