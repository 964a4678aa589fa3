' Stand-in for the office add-in host (CAX interface library, its error type and controller
' factory). The host is not rebuilt: this keeps the app versions given to SetAppVer in memory
' and answers the data definition from the stand-in database of the connected session.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace CoCesCaxInterfaceLib_x64

    Public Enum CESEnum_CaxDocType
        Word = 1
        Excel = 2
        PowerPoint = 3
    End Enum

    Public Class cCesCaxEntry
        Friend Shared ReadOnly Versions As New Dictionary(Of CESEnum_CaxDocType, List(Of String))

        Public Property errNumber As Integer
        Public Property errDescription As String = ""

        ''' <summary>appName is a CESEnum_CaxDocType name.</summary>
        Public Sub SetAppVer(appName As String, appVer As String)
            Dim t As CESEnum_CaxDocType = CType([Enum].Parse(GetType(CESEnum_CaxDocType), appName, True), CESEnum_CaxDocType)
            SyncLock Versions
                If Not Versions.ContainsKey(t) Then Versions(t) = New List(Of String)
                If Not Versions(t).Contains(appVer) Then Versions(t).Add(appVer)
            End SyncLock
        End Sub

        ''' <summary>The version set last for that application, or "" with an error.</summary>
        Public Sub GetAppVer(docType As CESEnum_CaxDocType, ByRef version As String)
            SyncLock Versions
                If Versions.ContainsKey(docType) AndAlso Versions(docType).Count > 0 Then
                    version = Versions(docType).Last()
                    errNumber = 0
                    errDescription = ""
                Else
                    version = ""
                    errNumber = -1
                    errDescription = docType.ToString() & " is not installed."
                End If
            End SyncLock
        End Sub

        ''' <summary>The data tables and their fields as XML with a utf-16 declaration.</summary>
        Public Function GetDD(docType As CESEnum_CaxDocType) As String
            If ESServer.Current Is Nothing Then
                errNumber = -1
                errDescription = "No session is connected."
                Return ""
            End If
            errNumber = 0
            errDescription = ""
            Using sw As New StringWriter, xw As XmlWriter = XmlWriter.Create(sw), cn = EsDb.Open(ESServer.Current)
                xw.WriteStartDocument()
                xw.WriteStartElement("dd")
                xw.WriteAttributeString("docType", CInt(docType).ToString())
                For Each t As String In EsDb.DataTables(cn)
                    xw.WriteStartElement("table")
                    xw.WriteAttributeString("name", t)
                    For Each c In EsDb.Columns(cn, t)
                        xw.WriteStartElement("field")
                        xw.WriteAttributeString("name", c.Key)
                        xw.WriteAttributeString("type", c.Value)
                        xw.WriteEndElement()
                    Next
                    xw.WriteEndElement()
                Next
                xw.WriteEndElement()
                xw.WriteEndDocument()
                xw.Flush()
                Return sw.ToString()
            End Using
        End Function
    End Class
End Namespace

Namespace ESCore3_x64

    Public Class CesError
        Public Const por_OtherApplicationsError As Integer = -137

        Public Property ErrNumber As Integer
        Public Property ErrDescription As String = ""

        Public Sub SetError(errNumber As Integer, errDescription As String)
            Me.ErrNumber = errNumber
            Me.ErrDescription = errDescription
        End Sub

        Public Sub SetError(ex As COMException)
            SetError(ex.ErrorCode, ex.Message)
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & ErrNumber & ") " & ErrDescription
        End Function
    End Class
End Namespace

Namespace ESCaxController

    Public Class CaxControllerFactory
        ''' <summary>The installed applications: an app element (type = the doc type's number) with a ver child per version.</summary>
        Public Shared Function GetVers() As String
            Dim xd As New XmlDocument
            Dim root As XmlElement = xd.CreateElement("apps")
            xd.AppendChild(root)
            SyncLock CoCesCaxInterfaceLib_x64.cCesCaxEntry.Versions
                For Each kv In CoCesCaxInterfaceLib_x64.cCesCaxEntry.Versions
                    Dim app As XmlElement = xd.CreateElement("app")
                    app.SetAttribute("type", CInt(kv.Key).ToString())
                    app.SetAttribute("name", kv.Key.ToString())
                    For Each v As String In kv.Value
                        app.AppendChild(xd.CreateElement("ver")).InnerText = v
                    Next
                    root.AppendChild(app)
                Next
            End SyncLock
            Return xd.OuterXml
        End Function
    End Class
End Namespace
