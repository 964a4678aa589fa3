' Stand-in for the EsBarcode library: encodes, decodes and saves barcode images through ZXing.Net.
Imports ZXing
Imports ZXing.Client.Result
Imports ZXing.Common
Imports ZXing.Rendering

Namespace EsBarcode

    Public Class BarcodeHelper
        Private m_Result As Result
        Private m_Parsed As ParsedResult
        ' The last Encode's settings, which an SVG file is drawn with too.
        Private m_TextStyle As String = ""
        Private m_Level As Integer = 1
        Private m_Logo As String = ""
        Private m_Strip As Boolean

        ''' <summary>ZXing's format of a code type: 1 QR, 2 PDF-417, 3 Data Matrix, 4 Code 128, 5 Code 39, 6 ITF, 7 EAN-13, 8 Code 39 Extended.</summary>
        Private Shared Function Format(codeType As Integer) As BarcodeFormat
            Select Case codeType
                Case 1 : Return BarcodeFormat.QR_CODE
                Case 2 : Return BarcodeFormat.PDF_417
                Case 3 : Return BarcodeFormat.DATA_MATRIX
                Case 4 : Return BarcodeFormat.CODE_128
                Case 5, 8 : Return BarcodeFormat.CODE_39
                Case 6 : Return BarcodeFormat.ITF
                Case 7 : Return BarcodeFormat.EAN_13
            End Select
            Throw New ArgumentException("Unknown code type " & codeType & ".")
        End Function

        Private Shared Function Options(codeType As Integer, width As Integer, height As Integer, pureBarcode As Boolean, level As Integer) As EncodingOptions
            Dim o As EncodingOptions
            Select Case codeType
                Case 1
                    Dim levels = {QrCode.Internal.ErrorCorrectionLevel.H, QrCode.Internal.ErrorCorrectionLevel.Q,
                                  QrCode.Internal.ErrorCorrectionLevel.M, QrCode.Internal.ErrorCorrectionLevel.L}
                    o = New QrCode.QrCodeEncodingOptions With {.CharacterSet = "UTF-8", .ErrorCorrection = levels(Math.Max(0, Math.Min(3, level - 1)))}
                Case 2
                    o = New PDF417.PDF417EncodingOptions With {.CharacterSet = "UTF-8"}
                Case Else
                    o = New EncodingOptions
            End Select
            o.Width = width
            o.Height = height
            ' Linear codes keep ZXing's quiet zone; the 2D codes get a narrow one, the picture's edge adding to it.
            If codeType <= 3 Then o.Margin = 1
            o.PureBarcode = pureBarcode
            Return o
        End Function

        ''' <summary>The font of a text style (&lt;root&gt;&lt;font fontName fontSize/&gt;&lt;/root&gt;), or Arial 9.</summary>
        Private Shared Function StyleFont(textStyle As String) As KeyValuePair(Of String, Integer)
            Dim name = "Arial", size = 9
            If Not String.IsNullOrEmpty(textStyle) Then
                Dim doc As New XmlDocument With {.XmlResolver = Nothing}
                doc.LoadXml(textStyle)
                Dim f = TryCast(doc.SelectSingleNode("root/font"), XmlElement)
                If f IsNot Nothing AndAlso f.GetAttribute("fontName") <> "" Then name = f.GetAttribute("fontName")
                If f IsNot Nothing AndAlso IsNumeric(f.GetAttribute("fontSize")) Then size = CInt(f.GetAttribute("fontSize"))
            End If
            Return New KeyValuePair(Of String, Integer)(name, size)
        End Function

        ''' <summary>The text Code 39 Extended writes: each character outside Code 39's own set as its full-ASCII pair.</summary>
        Private Shared Function Code39Extended(value As String) As String
            Dim sb As New Text.StringBuilder
            For Each ch As Char In value
                Dim c = AscW(ch)
                If c > 127 Then Throw New ArgumentException("Code 39 Extended carries ASCII characters only.")
                If c = 0 Then
                    sb.Append("%U")
                ElseIf c <= 26 Then
                    sb.Append("$"c).Append(ChrW(64 + c))
                ElseIf c <= 31 Then
                    sb.Append("%"c).Append(ChrW(65 + c - 27))
                ElseIf c = 32 OrElse c = 45 OrElse c = 46 OrElse (c >= 48 AndAlso c <= 57) OrElse (c >= 65 AndAlso c <= 90) Then
                    sb.Append(ch)
                ElseIf c <= 47 Then
                    sb.Append("/"c).Append(ChrW(65 + c - 33))
                ElseIf c = 58 Then
                    sb.Append("/Z")
                ElseIf c <= 63 Then
                    sb.Append("%"c).Append(ChrW(70 + c - 59))
                ElseIf c = 64 Then
                    sb.Append("%V")
                ElseIf c <= 95 Then
                    sb.Append("%"c).Append(ChrW(75 + c - 91))
                ElseIf c = 96 Then
                    sb.Append("%W")
                ElseIf c <= 122 Then
                    sb.Append("+"c).Append(ChrW(c - 32))
                Else
                    sb.Append("%"c).Append(ChrW(80 + c - 123))
                End If
            Next
            Return sb.ToString()
        End Function

        Private Shared Function Matrix(value As String, codeType As Integer, o As EncodingOptions) As BitMatrix
            Dim w As New BarcodeWriterGeneric With {.Format = Format(codeType), .Options = o}
            Return w.Encode(If(codeType = 8, Code39Extended(value), value))
        End Function

        ''' <summary>
        ''' The barcode image of a value: a logo in the middle of a QR code, the value under linear codes
        ''' in the text style's font unless pureBarcode, error level 1-4 (H, Q, M, L) for QR, and for EAN-13 a
        ''' protective strip (a black bar along the top and the bottom edge, clear of the code).
        ''' </summary>
        Public Function Encode(value As String, codeType As Integer, width As Integer, height As Integer, withLogo As Boolean, logoPath As String,
                               pureBarcode As Boolean, textStyle As String, errorCorrectionLevel As Integer, protectiveStrip As Boolean) As Image
            m_TextStyle = textStyle
            m_Level = errorCorrectionLevel
            m_Logo = If(withLogo AndAlso codeType = 1, logoPath, "")
            m_Strip = protectiveStrip AndAlso codeType = 7
            Dim t = If(m_Strip, StripWidth(height), 0)
            Dim o = Options(codeType, width, height - 4 * t, pureBarcode, m_Level)
            Dim f = StyleFont(textStyle)
            Dim r As New BitmapRenderer With {.TextFont = New Font(f.Key, f.Value)}
            Dim code = r.Render(Matrix(value, codeType, o), Format(codeType), value, o)
            If Not m_Strip AndAlso m_Logo = "" Then Return code
            Dim bmp As New Bitmap(code.Width, code.Height + 4 * t)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawImageUnscaled(code, 0, 2 * t)
                g.FillRectangle(Brushes.Black, 0, 0, bmp.Width, t)
                g.FillRectangle(Brushes.Black, 0, bmp.Height - t, bmp.Width, t)
                If m_Logo <> "" Then
                    Using logo = Image.FromFile(m_Logo)
                        Dim rc = LogoRect(bmp.Width, bmp.Height)
                        g.FillRectangle(Brushes.White, Rectangle.Inflate(rc, 2, 2))
                        g.DrawImage(logo, rc)
                    End Using
                End If
            End Using
            code.Dispose()
            Return bmp
        End Function

        Private Shared Function StripWidth(height As Integer) As Integer
            Return Math.Max(3, height \ 24)
        End Function

        Private Shared Function LogoRect(width As Integer, height As Integer) As Rectangle
            Dim s = Math.Min(width, height) \ 5
            Return New Rectangle((width - s) \ 2, (height - s) \ 2, s, s)
        End Function

        ''' <summary>Saves the barcode by the file's extension: png, bmp, tif, jpg from the image; svg drawn anew by ZXing's SVG writer.</summary>
        Public Sub saveBarcodeFile(image As Image, value As String, codeType As Integer, width As Integer, height As Integer, filePath As String, pureBarcode As Boolean)
            Select Case IO.Path.GetExtension(filePath).ToLowerInvariant()
                Case ".png" : image.Save(filePath, Imaging.ImageFormat.Png)
                Case ".bmp" : image.Save(filePath, Imaging.ImageFormat.Bmp)
                Case ".tif", ".tiff" : image.Save(filePath, Imaging.ImageFormat.Tiff)
                Case ".jpg", ".jpeg" : image.Save(filePath, Imaging.ImageFormat.Jpeg)
                Case ".svg" : IO.File.WriteAllText(filePath, Svg(value, codeType, width, height, pureBarcode))
                Case Else : Throw New NotSupportedException("A barcode is saved as png, svg, bmp, tif or jpg: " & filePath)
            End Select
        End Sub

        ''' <summary>The SVG of the barcode, with the last Encode's error level, font, strip and logo.</summary>
        Private Function Svg(value As String, codeType As Integer, width As Integer, height As Integer, pureBarcode As Boolean) As String
            Dim t = If(m_Strip AndAlso codeType = 7, StripWidth(height), 0)
            Dim o = Options(codeType, width, height - 4 * t, pureBarcode, m_Level)
            Dim f = StyleFont(m_TextStyle)
            Dim r As New SvgRenderer With {.FontName = f.Key, .FontSize = f.Value}
            Dim img = r.Render(Matrix(value, codeType, o), Format(codeType), value, o)
            Dim content = img.Content, h = img.Height + 4 * t
            Dim open = content.IndexOf(">"c, content.IndexOf("<svg", StringComparison.Ordinal)) + 1, close = content.LastIndexOf("</svg>", StringComparison.Ordinal)
            Dim head = Text.RegularExpressions.Regex.Replace(content.Substring(0, open), "viewBox=""[^""]*""", "viewBox=""0 0 " & img.Width & " " & h & """")
            Dim sb As New Text.StringBuilder(head)
            sb.AppendFormat("<g transform=""translate(0,{0})"">", 2 * t).Append(content, open, close - open).Append("</g>")
            If t > 0 Then
                sb.AppendFormat("<rect x=""0"" y=""0"" width=""{0}"" height=""{1}"" fill=""#000000""/>", img.Width, t)
                sb.AppendFormat("<rect x=""0"" y=""{0}"" width=""{1}"" height=""{2}"" fill=""#000000""/>", h - t, img.Width, t)
            End If
            If m_Logo <> "" AndAlso codeType = 1 Then
                Dim rc = LogoRect(img.Width, h)
                Dim png As New IO.MemoryStream
                Using logo = Image.FromFile(m_Logo)
                    logo.Save(png, Imaging.ImageFormat.Png)
                End Using
                sb.AppendFormat("<rect x=""{0}"" y=""{1}"" width=""{2}"" height=""{3}"" fill=""#FFFFFF""/>", rc.X - 2, rc.Y - 2, rc.Width + 4, rc.Height + 4)
                sb.AppendFormat("<image xmlns:xlink=""http://www.w3.org/1999/xlink"" x=""{0}"" y=""{1}"" width=""{2}"" height=""{3}"" xlink:href=""data:image/png;base64,{4}""/>",
                                rc.X, rc.Y, rc.Width, rc.Height, Convert.ToBase64String(png.ToArray()))
            End If
            Return sb.Append(content.Substring(close)).ToString()
        End Function

        ''' <summary>The text of the barcode found in the image, or "" when none is found.</summary>
        Public Function Decode(bitmap As Bitmap) As String
            Dim reader As New BarcodeReader With {.AutoRotate = True}
            reader.Options.TryHarder = True
            reader.Options.CharacterSet = "UTF-8"
            reader.Options.UseCode39ExtendedMode = True
            reader.Options.UseCode39RelaxedExtendedMode = True
            reader.Options.PossibleFormats = {BarcodeFormat.QR_CODE, BarcodeFormat.PDF_417, BarcodeFormat.DATA_MATRIX, BarcodeFormat.CODE_128,
                                              BarcodeFormat.CODE_39, BarcodeFormat.ITF, BarcodeFormat.EAN_13}
            m_Result = reader.Decode(bitmap)
            m_Parsed = If(m_Result Is Nothing, Nothing, ResultParser.parseResult(m_Result))
            Return If(m_Result Is Nothing, "", m_Result.Text)
        End Function

        ''' <summary>The last decoded barcode's type and text, and whether it has a parsed result beyond plain text.</summary>
        Public Sub GetResultFound(ByRef typeStr As String, ByRef dataStr As String, ByRef found As Boolean)
            typeStr = If(m_Result Is Nothing, "", m_Result.BarcodeFormat.ToString())
            dataStr = If(m_Result Is Nothing, "", m_Result.Text)
            found = m_Parsed IsNot Nothing AndAlso m_Parsed.Type <> ParsedResultType.TEXT
        End Sub

        ''' <summary>ZXing's parsed result (ParsedResult) of the last decoded barcode.</summary>
        Public Function LastParsedResult() As Object
            Return m_Parsed
        End Function
    End Class
End Namespace
