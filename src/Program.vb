''' <summary>The start: reads the settings, connects the session and opens the screen named on the command line.</summary>
Public Module Program
    Public Function Main(args() As String) As Integer
        ' An error a dialog's handler does not catch is shown, and the dialog stays open.
        AddHandler Application.ThreadException, Sub(s, e) ErrorControl.EchoError(e.Exception, -1, "", 0)
        Try
            GlobalMembers.Connect()
        Catch ex As Exception
            Console.Error.WriteLine("Cannot connect: " & ex.Message)
            Return 2
        End Try
        Dim screen As String = If(args.Length > 0, args(0).ToLowerInvariant(), "")
        Select Case screen
            Case "field"
                Return ShowField(args)
            Case "barcode"
                Return ShowBarcode(args)
            Case Else
                Console.Error.WriteLine("Usage: ObtaTor.exe <screen> [arguments]")
                Return 1
        End Select
    End Function

    ''' <summary>field &lt;rtTableId&gt; [fieldId]: the computed-field dialog on a template table.</summary>
    Private Function ShowField(args() As String) As Integer
        Dim repo As New ESRtTableRepo
        repo.Connect(gESServer, "", "")
        Dim tab As ESRtTable = repo.GetOne(CInt(args(1)))
        If tab Is Nothing Then
            Console.Error.WriteLine(repo.ErrDescription)
            Return 1
        End If
        Dim fld As ESCore.ESAttchField = Nothing
        If args.Length > 2 Then fld = tab.AttchFields.Find(Function(f) f.Id = CInt(args(2)))
        Using frm As New frmDgn_AttchFldCompute
            Dim ret = frm.ShowAndReturn(tab, fld)
            Dim saved = If(fld, tab.AttchFields.LastOrDefault())
            Console.WriteLine(If(ret = DialogResult.OK, "OK " & saved.Id & " " & saved.Name & " = " & saved.AttchExpr, ret.ToString()))
        End Using
        Return 0
    End Function

    ''' <summary>barcode [id] [classId]: the 2D-barcode model dialog, a new model (in that class) or the model with that id.</summary>
    Private Function ShowBarcode(args() As String) As Integer
        Dim id = If(args.Length > 1, CInt(args(1)), 0), classId = If(args.Length > 2, CInt(args(2)), 0)
        If id <> 0 AndAlso args.Length < 3 Then
            ' The dialog saves the class it is given: without one, a model stays in its own class.
            Dim repo As New ESStd2dBarCodeRepo
            repo.Connect(gESServer, "", "")
            Dim model = repo.GetOne(id)
            If model IsNot Nothing Then classId = model.ClassId
        End If
        Using frm As New frmAdm_Std2dBarcode
            Dim addNew As Boolean, name As String = ""
            Dim ok = frm.ShowAndReturn(id, classId, addNew, name)
            Console.WriteLine(If(ok, "OK " & name, DialogResult.Cancel.ToString()))
        End Using
        Return 0
    End Function
End Module
