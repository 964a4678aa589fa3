' Stand-in for the data layer's 2D-barcode models (standards of the e2dBarcode type), kept in the
' stand-in database: the model in es_2dbarcodes, its parts in es_2dbarcodeparts.

''' <summary>One part (one meaning) of a barcode model's content.</summary>
Public Class CESType_2dBarCodePart
    Public No As Integer
    ''' <summary>The part's id; 0 for a part not saved yet.</summary>
    Public PartId As Integer
    Public PartName As String
End Class

Public Class ESStd2dBarCode
    Public Property Id As Integer
    Public Property Name As String = ""
    ''' <summary>A CESEnum_CodeType value.</summary>
    Public Property CodeType As Integer = 1
    Public Property PartNum As Integer
    ''' <summary>The separator as typed: literal characters and {symbol} tokens.</summary>
    Public Property SplitChars As String = ""
    Public Property LogoName As String = ""
    Public Property LogoPath As String = ""
    Public Property OtherCanDesign As Boolean
    Public Property PureBarcode As Boolean
    ''' <summary>The data text's font: &lt;root&gt;&lt;font fontName fontSize/&gt;&lt;/root&gt;, or empty.</summary>
    Public Property TextStyle As String = ""
    ''' <summary>1-4: high, medium, low, lowest.</summary>
    Public Property ErrorCorrectionLevel As Integer = 1
    Public Property ProtectiveStrip As Boolean
    Public Property BuiltIn As Boolean
    Public Property WebUrl As String = ""
    Public Property ClassId As Integer
    Public Property CreUid As Integer
    Public Property CreUName As String = ""
    Public Property UpdUid As Integer
    Public Property UpdUName As String = ""

    Friend ReadOnly Parts As New List(Of CESType_2dBarCodePart)

    ''' <summary>The symbols a separator may name as {name}, with the characters they stand for.</summary>
    Public Shared ReadOnly Property Symbols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"CRLF", vbCrLf}, {"CR", vbCr}, {"LF", vbLf}, {"Tab", vbTab}, {"Space", " "},
        {"FS", ChrW(28)}, {"GS", ChrW(29)}, {"RS", ChrW(30)}, {"US", ChrW(31)}}

    Public ReadOnly Property HasLogo As Boolean
        Get
            Return Not String.IsNullOrEmpty(LogoPath)
        End Get
    End Property

    ''' <summary>The separator as shown to the user: characters that have a symbol are written as {name}.</summary>
    Public ReadOnly Property MakeSplitCharsDesc As String
        Get
            Dim s = If(SplitChars, "")
            For Each kv In Symbols
                If kv.Value <> " " Then s = s.Replace(kv.Value, "{" & kv.Key & "}")
            Next
            Return s
        End Get
    End Property

    ''' <summary>The separator's characters: each {name} token of a known symbol is replaced by its characters.</summary>
    Public Function MakeSplitCharsSpec(splitChars As String) As String
        Return Text.RegularExpressions.Regex.Replace(If(splitChars, ""), "\{([^{}]+)\}",
            Function(m) If(Symbols.ContainsKey(m.Groups(1).Value), Symbols(m.Groups(1).Value), m.Value))
    End Function

    ''' <summary>Keeps the first count parts and adds empty ones up to count.</summary>
    Public Sub SetPartNumber(count As Integer)
        If Parts.Count > count Then Parts.RemoveRange(count, Parts.Count - count)
        While Parts.Count < count
            Parts.Add(New CESType_2dBarCodePart With {.No = Parts.Count, .PartName = ""})
        End While
    End Sub

    Public Function Getpart(index As Integer) As CESType_2dBarCodePart
        Return Parts(index)
    End Function

    Public Sub SetPart(part As CESType_2dBarCodePart, index As Integer)
        Parts(index) = part
    End Sub
End Class

Public Class ESStd2dBarCodeRepo
    Inherits ESRepoBase

    Private Const Cols As String = "name, codetype, partnum, splitchars, logoname, logopath, othercandesign, purebarcode, textstyle, eclevel, protectivestrip, builtin, weburl, classid, creuid, creuname, upduid, upduname"

    Public Function GetOne(id As Integer) As ESStd2dBarCode
        Return Run(Function(cn)
                       Dim t = EsDb.Query(cn, "SELECT id, " & Cols & " FROM es_2dbarcodes WHERE id=@p0", id)
                       If t.Rows.Count = 0 Then
                           Fail(-1, "Barcode model " & id & " not found.")
                           Return Nothing
                       End If
                       Dim r = t.Rows(0)
                       Dim s = Function(c As String) If(IsDBNull(r(c)), "", CStr(r(c)))
                       Dim item As New ESStd2dBarCode With {
                           .Id = id, .Name = s("name"), .CodeType = CInt(r("codetype")), .PartNum = CInt(r("partnum")), .SplitChars = s("splitchars"),
                           .LogoName = s("logoname"), .LogoPath = s("logopath"), .OtherCanDesign = CBool(r("othercandesign")), .PureBarcode = CBool(r("purebarcode")),
                           .TextStyle = s("textstyle"), .ErrorCorrectionLevel = CInt(r("eclevel")), .ProtectiveStrip = CBool(r("protectivestrip")),
                           .BuiltIn = CBool(r("builtin")), .WebUrl = s("weburl"), .ClassId = CInt(r("classid")),
                           .CreUid = CInt(r("creuid")), .CreUName = s("creuname"), .UpdUid = CInt(r("upduid")), .UpdUName = s("upduname")}
                       For Each p As DataRow In EsDb.Query(cn, "SELECT id, no, name FROM es_2dbarcodeparts WHERE modelid=@p0 ORDER BY no", id).Rows
                           item.Parts.Add(New CESType_2dBarCodePart With {.PartId = CInt(p("id")), .No = CInt(p("no")), .PartName = CStr(p("name"))})
                       Next
                       Return item
                   End Function, Nothing)
    End Function

    ''' <summary>A new model (Id 0) is inserted and gets its Id; parts keep their ids, new ones get one, dropped ones are deleted.</summary>
    Public Function Save(item As ESStd2dBarCode) As Boolean
        Return Run(Function(cn)
                       Using tr = cn.BeginTransaction()
                           Dim v() As Object = {item.Name, item.CodeType, item.PartNum, item.SplitChars, item.LogoName, item.LogoPath, item.OtherCanDesign,
                                                item.PureBarcode, item.TextStyle, item.ErrorCorrectionLevel, item.ProtectiveStrip, item.BuiltIn, item.WebUrl,
                                                item.ClassId, item.CreUid, item.CreUName, item.UpdUid, item.UpdUName, item.Id}
                           If item.Id = 0 Then
                               EsDb.Exec(cn, "INSERT INTO es_2dbarcodes(" & Cols & ") VALUES(" & String.Join(",", Enumerable.Range(0, 18).Select(Function(i) "@p" & i)) & ")", v)
                               item.Id = EsDb.LastId(cn)
                           Else
                               Dim sets = String.Join(",", Cols.Split(","c).Select(Function(c, i) c.Trim() & "=@p" & i))
                               If EsDb.Exec(cn, "UPDATE es_2dbarcodes SET " & sets & " WHERE id=@p18", v) = 0 Then Return Fail(-1, "Barcode model " & item.Id & " not found.")
                           End If
                           Dim kept As New List(Of String)
                           For Each p In item.Parts
                               If p.PartId = 0 OrElse EsDb.Exec(cn, "UPDATE es_2dbarcodeparts SET no=@p1, name=@p2 WHERE id=@p0 AND modelid=@p3", p.PartId, p.No, p.PartName, item.Id) = 0 Then
                                   EsDb.Exec(cn, "INSERT INTO es_2dbarcodeparts(modelid, no, name) VALUES(@p0,@p1,@p2)", item.Id, p.No, p.PartName)
                                   p.PartId = EsDb.LastId(cn)
                               End If
                               kept.Add(CStr(p.PartId))
                           Next
                           EsDb.Exec(cn, "DELETE FROM es_2dbarcodeparts WHERE modelid=@p0 AND ','||@p1||',' NOT LIKE '%,'||id||',%'", item.Id, String.Join(",", kept))
                           tr.Commit()
                           Return True
                       End Using
                   End Function, False)
    End Function
End Class
