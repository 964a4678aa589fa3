' Maps integer tag codes of tree nodes to short marker strings, and any code without its own case
' falls through to "folder".
Imports System.Runtime.InteropServices
Public Class DesignKey
#Region "Const"
    '给思路树的 各个tag. 添加 特征标识
    '-----------------文件夹---------------
    Friend Shared Function ftl(b As Integer) As String

        Dim str As String
        Select Case b
            Case 14
                str = "db" '数据库
            ' Codes 15 through 18 all give "table", so ftl(16) returns "table", while an unlisted
            ' code such as 2 returns "folder".
            Case 15, 16, _
              17, 18
                str = "table" ' 数据表
            Case 19
                str = "view" 'View
            Case 20, 21
                str = "ds"
            Case 22
                str = "nav" 'navBar
            Case 23
                str = "banner"
            Case 24
                str = "caxwriter"
            Case 1
                str = "tmp"
            Case 3 ' 标准映射.
                str = "std"
            Case 31
                str = "api"
            Case Else
                str = "folder"
        End Select
        Return str
    End Function
#End Region

End Class
