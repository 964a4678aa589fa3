Imports System.Configuration

''' <summary>The program's settings, read from the exe's .config (appSettings); each may be set in code.</summary>
Public Class AppConfig
    Private Shared Function Setting(key As String, defaultValue As String) As String
        Dim v As String = ConfigurationManager.AppSettings(key)
        Return If(String.IsNullOrEmpty(v), defaultValue, v)
    End Function

    ''' <summary>The stand-in database, e.g. "Data Source=obtator.db".</summary>
    Public Shared Property ConnectionString As String = Setting("ConnectionString", "")
    Public Shared Property UserName As String = Setting("UserName", Environment.UserName)
    Public Shared Property DirectSql As Boolean = CBool(Setting("DirectSql", "False"))
    Public Shared Property MultiPage As Boolean = CBool(Setting("MultiPage", "False"))
    Public Shared Property PageSize As Integer = CInt(Setting("PageSize", "0"))
End Class
