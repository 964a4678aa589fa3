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
            Case "filter"
                Return ShowFilter(args)
            Case "view"
                Return ShowView(args)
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
        If args.Length > 2 Then
            fld = tab.AttchFields.Find(Function(f) f.Id = CInt(args(2)))
            If fld Is Nothing Then
                Console.Error.WriteLine("Field " & args(2) & " not found.")
                Return 1
            End If
        End If
        Using frm As New frmDgn_AttchFldCompute
            Dim ret = frm.ShowAndReturn(tab, fld)
            Dim saved = If(fld, tab.AttchFields.LastOrDefault())
            Console.WriteLine(If(ret = DialogResult.OK, "OK " & saved.Id & " " & saved.Name & " = " & saved.AttchExpr, ret.ToString()))
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' filter &lt;rtId&gt; &lt;type&gt;: the data-filter dialog on a template's tables (rtId "template/task
    ''' table" for Todo and Done), or for View on the view's query (rtId the view's id).
    ''' </summary>
    Private Function ShowFilter(args() As String) As Integer
        Dim tp = CType([Enum].Parse(GetType(CESEnum_DataTvType), args(2), True), CESEnum_DataTvType)
        Dim tabs As Object
        If tp = CESEnum_DataTvType.View Then
            Dim views As New ESDBViewRepo
            views.Connect(gESServer, "", "")
            Dim v = views.GetOne(CInt(args(1)))
            If v Is Nothing Then
                Console.Error.WriteLine(views.ErrDescription)
                Return 1
            End If
            tabs = New cESQry(v)
        Else
            Dim repo As New ESRtTableRepo
            repo.Connect(gESServer, "", "")
            tabs = repo.GetTables(CInt(args(1).Split("/"c)(0)))
        End If
        Dim filter As String = ""
        Using frm As New frmDat_DataFilter
            Dim ret = frm.ShowAndReturn(args(1), tp, tabs, filter)
            Console.WriteLine(If(ret = DialogResult.OK, "OK " & filter, ret.ToString()))
        End Using
        Return 0
    End Function

    ''' <summary>view [id]: the view designer on a new view, or on the stored view with that id.</summary>
    Private Function ShowView(args() As String) As Integer
        Dim id As Integer = If(args.Length > 1, CInt(args(1)), 0)
        Dim name As String = "", classId As Integer = 0
        If id <> 0 Then
            Dim repo As New ESDBViewRepo
            repo.Connect(gESServer, "", "")
            Dim v = repo.GetOne(id)
            If v Is Nothing Then
                Console.Error.WriteLine(repo.ErrDescription)
                Return 1
            End If
            name = v.Name
            classId = v.ClassId
        End If
        Using frm As New frmDgn_View
            Dim ret = frm.ShowAndReturn(id, name, True, classId)
            Console.WriteLine(If(ret = DialogResult.OK, "OK " & id & " " & name, ret.ToString()))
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
