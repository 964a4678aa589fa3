Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A fresh stand-in database in a temp folder, connected as the program connects; messages are collected.</summary>
Public Class TestDb
    Implements IDisposable

    Public ReadOnly File As String
    Public ReadOnly ConnectionString As String
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Captured when the instance is made, before the constructor changes the thread culture, so
    ''' Dispose can put back what the test thread had.
    ''' </summary>
    Private ReadOnly m_Culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly m_UICulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentUICulture

    ''' <summary>
    ''' The default culture is the one under which the tests compare messages with Chinese text.
    ''' Each instance gets its own database file, named with a Guid in its 32-digit form without
    ''' hyphens.
    ''' </summary>
    Public Sub New(Optional culture As String = "zh-CN")
        File = IO.Path.Combine(IO.Path.GetTempPath(), "obtator-" & Guid.NewGuid().ToString("N") & ".db")
        ConnectionString = "Data Source=" & File
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
        ObtaTor.AppConfig.ConnectionString = ConnectionString
        ObtaTor.AppConfig.UserName = "tester"
        ObtaTor.GlobalMembers.Connect()
        ' Every message the program would show lands in Messages instead, so tests can assert on
        ' it or on its absence.
        ObtaTor.ErrorControl.Show = Sub(m) Messages.Add(m)
    End Sub

    Public Sub Exec(sql As String, ParamArray args() As Object)
        Using cn = EsDb.Open(ConnectionString)
            EsDb.Exec(cn, sql, args)
        End Using
    End Sub

    Public Function Scalar(sql As String, ParamArray args() As Object) As Object
        Using cn = EsDb.Open(ConnectionString)
            Return EsDb.Scalar(cn, sql, args)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = m_Culture
        Thread.CurrentThread.CurrentUICulture = m_UICulture
        Try
            ' Any failure to delete is swallowed, so disposal never throws here.
            IO.File.Delete(File)
        Catch
        End Try
    End Sub
End Class
