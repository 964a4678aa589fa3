' Wraps a COM entry object for CAX document data and version queries. Each method creates its own
' cCesCaxEntry and records its errNumber and errDescription, or any caught exception, in a local
' CesError. On an exception the method returns an empty string. HaveCax parses the XML from
' GetVers and looks for an app element whose type attribute equals the document type's integer
' value.
Imports System.Runtime.InteropServices
Imports CoCesCaxInterfaceLib_x64
Imports ESCore3_x64
Imports ESCaxController
Public Class CaxEntryWrapper
    Public Shared Function GetDDCax(docType As CESEnum_CaxDocType, Optional ByRef errMsg As String = "") As String
        Dim err As New CesError
        Try

            Dim MyCcx As New cCesCaxEntry
            Dim str As String = MyCcx.GetDD(docType)
            err.SetError(MyCcx.errNumber, MyCcx.errDescription)
            ' Replaces every occurrence of utf-16 in the returned text with utf-8, not only the
            ' one in an encoding declaration.
            str = str.Replace("utf-16", "utf-8")
            Return str
        Catch c As COMException
            err.SetError(c)
        Catch ex2 As Exception
            err.SetError(CesError.por_OtherApplicationsError, ex2.Message)
        Finally
            ' Finally also runs after Return str, so an error reported through errNumber still
            ' reaches errMsg; with no error the caller's errMsg is left unchanged.
            If err.ErrNumber <> 0 Then
                errMsg = err.ToString
            End If
        End Try
        ' Reached only after one of the Catch blocks has run.
        Return ""
    End Function


    Public Shared Sub SetVer(appName As String, appVer As String)
        Dim err As New CesError
        Try

            Dim MyCcx As New cCesCaxEntry
            MyCcx.SetAppVer(appName, appVer)
        Catch c As COMException
            err.SetError(c)
        Catch ex2 As Exception
            err.SetError(CesError.por_OtherApplicationsError, ex2.Message)
        End Try
    End Sub
    Public Shared Function GetAppVer(docType As CESEnum_CaxDocType) As String
        Dim err As New CesError
        Try

            Dim MyCcx As New cCesCaxEntry
            Dim retVal As String = ""
            MyCcx.GetAppVer(docType, retVal)
            err.SetError(MyCcx.errNumber, MyCcx.errDescription)
            Return retVal
        Catch c As COMException
            err.SetError(c)
        Catch ex2 As Exception
            err.SetError(CesError.por_OtherApplicationsError, ex2.Message)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' 获取版本信息
    ''' </summary>
    ''' <param name="errMsg"></param>
    ''' <returns></returns>
    Public Shared Function GetVers(Optional ByRef errMsg As String = "") As String
        Return CaxControllerFactory.GetVers
    End Function
    Friend Shared Function HaveCax(docType As CESEnum_CaxDocType, Optional ByRef errMsg As String = "") As Boolean
        Dim vers As String = GetVers(errMsg)
        If String.IsNullOrEmpty(vers) Then
            Return False
        End If
        Dim xd As New Xml.XmlDocument
        xd.LoadXml(vers)
        ' For a docType whose value is 3 the XPath is .//app[@type=3], which matches the first
        ' such app element at any depth.
        Dim app As Xml.XmlElement = CType(xd.SelectSingleNode(".//app[@type=" & CInt(docType) & "]"), Xml.XmlElement)
        If app Is Nothing Then
            Return False
        End If

        ' An app element with no child nodes counts the same as a missing one.
        If app.ChildNodes.Count = 0 Then
            Return False
        End If
        Return True
    End Function
End Class
