''' <summary>The start: reads the settings, connects the session and opens the screen named on the command line.</summary>
Public Module Program
    Public Function Main(args() As String) As Integer
        Application.EnableVisualStyles()
        Try
            GlobalMembers.Connect()
        Catch ex As Exception
            Console.Error.WriteLine("Cannot connect: " & ex.Message)
            Return 2
        End Try
        Dim screen As String = If(args.Length > 0, args(0).ToLowerInvariant(), "")
        Select Case screen
            Case Else
                Console.Error.WriteLine("Usage: ObtaTor.exe <screen> [arguments]")
                Return 1
        End Select
    End Function
End Module
