''' <summary>Shows messages and errors. Every message goes through Show, which a test may replace.</summary>
Public Module ErrorControl
    Public Show As Action(Of String) = Sub(msg) MessageBox.Show(msg, Application.ProductName)

    Public Sub EchoMsg(msg As String)
        Show(msg)
    End Sub

    Public Sub EchoError(errNumber As Integer, errDescription As String, errSource As String, flag As Boolean, mode As Integer)
        If errNumber = ESEnum_Error.err_FilterNoCriteria Then errDescription = Lang.Sug("R25420", "请设置查询条件")
        Show(If(String.IsNullOrEmpty(errSource), "", errSource & ": ") & errDescription & " (" & errNumber & ")")
    End Sub

    Public Sub EchoError(ex As Exception, errNumber As Integer, errSource As String, mode As Integer)
        EchoError(errNumber, ex.Message, errSource, True, mode)
    End Sub

    ''' <summary>Shows the error a repository recorded in its ErrNumber and ErrDescription.</summary>
    Public Sub EchoError(repo As Object, mode As Integer)
        EchoError(CInt(repo.ErrNumber), CStr(repo.ErrDescription), "", True, mode)
    End Sub

    ''' <summary>Fills each "@" of the template with the next value, in order.</summary>
    Public Function GetErrMsg(template As String, ParamArray args() As Object) As String
        Dim sb As New System.Text.StringBuilder
        Dim k As Integer = 0
        For Each ch As Char In template
            If ch = "@"c AndAlso k < args.Length Then
                sb.Append(CStr(args(k)))
                k += 1
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function
End Module
