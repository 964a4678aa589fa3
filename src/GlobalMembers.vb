Public Class SidInfo
    Public Property MultiPage As Boolean
    Public Property PageSize As Integer
End Class

Public Class SibInfo
    ''' <summary>The current user's id.</summary>
    Public Property Id As Integer
End Class

Public Class GlobalContext
    Public sid As New SidInfo
    Public sib As New SibInfo
    ''' <summary>The server session.</summary>
    Public shy As ESServer
End Class

Public Class ESConf
    Public Property DirectSql As Boolean
End Class

''' <summary>The program's global state, filled by Connect.</summary>
Public Module GlobalMembers
    Public gx As New GlobalContext
    Public gESServer As ESServer
    Public gESConf As New ESConf
    Public gcn As Object

    ''' <summary>Connects the server session named by the settings and fills the globals.</summary>
    Public Sub Connect()
        Dim s As New ESServer
        s.Connect(AppConfig.ConnectionString, AppConfig.UserName)
        gx.shy = s
        gx.sib.Id = s.loginInfo.userId
        gx.sid.MultiPage = AppConfig.MultiPage
        gx.sid.PageSize = AppConfig.PageSize
        gESServer = s
        gESConf.DirectSql = AppConfig.DirectSql
        gcn = s
    End Sub

    ''' <summary>The same lookup as Lang.Sug.</summary>
    Public Function R(key As String, Optional defaultText As String = "") As String
        Return Lang.Sug(key, defaultText)
    End Function
End Module

Partial Public Module GlobalMembers
    ''' <summary>Opens the expression editor (as CMControl.FormulaEditor); the expression comes back on OK.</summary>
    Public Sub ShowExpEditor(ByRef expr As String, multi As Boolean, dataType As Enum_ExpDataType, useFor As Enum_esExpUseFor,
                             resultType As Enum_ExpDataType, tables As String, a7 As String, a8 As String, a9 As Boolean,
                             a10 As Integer, a11 As String, a12 As String)
        CMControl.FormulaEditor(expr, multi, dataType, useFor, resultType, tables, a7, a8, a9, a10, a11, a12, "", False)
    End Sub
End Module
