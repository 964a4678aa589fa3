' Stand-in for the CLDBCommon data-access library: the recordset interface and one recordset
' over a query result of the stand-in database (EsDb).
Imports System.Text.RegularExpressions

Namespace CLDBCommon

    Public Enum ESDataTypes
        TP_VARCHAR = 0
        TP_INT = 1
        TP_NUMERIC = 2
        TP_DATETIME = 3
    End Enum

    Public Interface IESRecordset
        ReadOnly Property fieldCount As Integer
        ReadOnly Property fieldName(index As Integer) As String
        ReadOnly Property fieldType(index As Integer) As ESDataTypes
        ReadOnly Property fieldScale(index As Integer) As Integer
        ReadOnly Property eof As Boolean
        ReadOnly Property fields(index As Integer) As Object
        Function fieldsText(name As String, defaultValue As Object) As String
        Function fieldsInt(name As String, defaultValue As Integer) As Integer
        Sub MoveNext()
        Sub MoveFirst()
    End Interface

    ''' <summary>
    ''' The rows of one query. Field types and scales come from the declared column types
    ''' (INT..., DATE/TIME..., NUMERIC(p,s)/DECIMAL/REAL...; anything else is text). MoveFirst
    ''' runs the query again.
    ''' </summary>
    Public Class ESRecordset
        Implements IESRecordset

        Private ReadOnly m_Conn As Object
        Private ReadOnly m_Sql As String
        Private ReadOnly m_Args() As Object
        Private m_Names As New List(Of String)
        Private m_Types As New List(Of ESDataTypes)
        Private m_Scales As New List(Of Integer)
        Private m_Rows As New List(Of Object())
        Private m_Pos As Integer

        Public Sub New(conn As Object, sql As String, ParamArray args() As Object)
            m_Conn = conn
            m_Sql = sql
            m_Args = args
            Read()
        End Sub

        Private Sub Read()
            m_Names.Clear() : m_Types.Clear() : m_Scales.Clear() : m_Rows.Clear()
            Using cn = EsDb.Open(m_Conn), cmd = EsDb.Command(cn, m_Sql, m_Args), rd = cmd.ExecuteReader()
                For i As Integer = 0 To rd.FieldCount - 1
                    m_Names.Add(rd.GetName(i))
                    Dim decl As String = If(rd.GetDataTypeName(i), "").ToUpperInvariant()
                    Dim scale As Integer = 0
                    Dim m As Match = Regex.Match(decl, "\(\s*\d+\s*,\s*(\d+)\s*\)")
                    If m.Success Then scale = CInt(m.Groups(1).Value)
                    If decl.Contains("INT") Then
                        m_Types.Add(ESDataTypes.TP_INT)
                    ElseIf decl.Contains("DATE") OrElse decl.Contains("TIME") Then
                        m_Types.Add(ESDataTypes.TP_DATETIME)
                    ElseIf decl.StartsWith("NUMERIC") OrElse decl.StartsWith("DECIMAL") OrElse decl.StartsWith("REAL") OrElse decl.StartsWith("DOUBLE") OrElse decl.StartsWith("FLOAT") Then
                        m_Types.Add(ESDataTypes.TP_NUMERIC)
                    Else
                        m_Types.Add(ESDataTypes.TP_VARCHAR)
                    End If
                    m_Scales.Add(scale)
                Next
                While rd.Read()
                    Dim vals(rd.FieldCount - 1) As Object
                    For i As Integer = 0 To rd.FieldCount - 1
                        ' A date column may hold text that is not a date: it is handed on as stored.
                        Try
                            vals(i) = rd.GetValue(i)
                        Catch ex As FormatException
                            vals(i) = rd.GetString(i)
                        End Try
                    Next
                    m_Rows.Add(vals)
                End While
            End Using
            m_Pos = 0
        End Sub

        Public ReadOnly Property fieldCount As Integer Implements IESRecordset.fieldCount
            Get
                Return m_Names.Count
            End Get
        End Property

        Public ReadOnly Property fieldName(index As Integer) As String Implements IESRecordset.fieldName
            Get
                Return m_Names(index)
            End Get
        End Property

        Public ReadOnly Property fieldType(index As Integer) As ESDataTypes Implements IESRecordset.fieldType
            Get
                Return m_Types(index)
            End Get
        End Property

        Public ReadOnly Property fieldScale(index As Integer) As Integer Implements IESRecordset.fieldScale
            Get
                Return m_Scales(index)
            End Get
        End Property

        Public ReadOnly Property eof As Boolean Implements IESRecordset.eof
            Get
                Return m_Pos >= m_Rows.Count
            End Get
        End Property

        Public ReadOnly Property fields(index As Integer) As Object Implements IESRecordset.fields
            Get
                Return m_Rows(m_Pos)(index)
            End Get
        End Property

        Private Function ValueOf(name As String) As Object
            Dim i As Integer = m_Names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 OrElse eof Then Return Nothing
            Dim v As Object = m_Rows(m_Pos)(i)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        Public Function fieldsText(name As String, defaultValue As Object) As String Implements IESRecordset.fieldsText
            Dim v As Object = ValueOf(name)
            Return CStr(If(v, defaultValue))
        End Function

        Public Function fieldsInt(name As String, defaultValue As Integer) As Integer Implements IESRecordset.fieldsInt
            Dim v As Object = ValueOf(name)
            Return If(v Is Nothing, defaultValue, CInt(v))
        End Function

        Public Sub MoveNext() Implements IESRecordset.MoveNext
            If m_Pos < m_Rows.Count Then m_Pos += 1
        End Sub

        Public Sub MoveFirst() Implements IESRecordset.MoveFirst
            Read()
        End Sub
    End Class
End Namespace
