''' <summary>
''' 数据展现状态信息,不需要的可以通过接口来设置
''' </summary>
''' <remarks></remarks>
Public Class dataStateSet
    Inherits CurrentNodeBase
    ''' <summary>
    ''' Field initializers such as m_FilterCond = "" and the flag defaults run after MyBase.New
    ''' returns.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' GetDataTvKey and GetDataFilterVal fill this with the value ParseKey extracts from the view
    ''' segment of a node key.
    ''' </summary>
    Private m_ViewKey As String
    ''' <summary>
    ''' Holds the enum's zero value until a setter runs.
    ''' </summary>
    Private m_ViewType As CESEnum_DataTvType
    ''' <summary>
    ''' filterCond is stored in m_FilterCond, which starts as "". So filterCond reads "" before any
    ''' set, while viewKey starts as Nothing.
    ''' </summary>
    Private m_FilterCond As String = ""

    ''' <summary>
    ''' 设置或返回数据键，如果是分月，就是是年，月
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property viewKey() As String
        Get
            Return m_ViewKey
        End Get
        Set(ByVal Value As String)
            m_ViewKey = Value
        End Set
    End Property
    ''' <summary>
    ''' 设置或者获取当前的视图类型
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property viewType() As CESEnum_DataTvType
        Get
            Return m_ViewType
        End Get
        Set(ByVal Value As CESEnum_DataTvType)
            m_ViewType = Value
        End Set
    End Property

    ''' <summary>
    ''' 设置，获取数据过滤条件字符串
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property filterCond() As String
        Get
            ' GetDataTvKey stores the serialized <conds> XML here, or "" when it built no
            ' conditions.
            Return m_FilterCond
        End Get
        Set(ByVal Value As String)
            m_FilterCond = Value
        End Set
    End Property

    ''' <summary>
    ''' GetDataFilterVal sets this to the string from cDataFilterRepo.GetFilters, or "" when that
    ''' fails; it starts as Nothing.
    ''' </summary>
    Friend Property filterValue() As String
    ''' <summary>
    ''' text1 and text2 start as Nothing while text3 starts as "". Flags without an initializer are
    ''' still False, and the num properties start at 0.
    ''' </summary>
    Friend Property text1() As String
    Friend Property text2() As String
    Friend Property flag1() As Boolean = False
    Friend Property flag2() As Boolean = False
    Friend Property flag3() As Boolean = False
    Friend Property flag4() As Boolean = False
    Friend Property num1() As Integer
    Friend Property num2() As Integer
    Friend Property num3() As Integer
    Friend Property num4() As Integer
    Friend Property num5() As Integer
    Friend Property flag5() As Boolean
    Friend Property dataNotPublic() As Boolean ''数据不是公开的
    Friend Property text3() As String = ""
    Friend Property flag6() As Boolean = False
    Friend Property flag7() As Boolean = False
    Friend Property flag8() As Boolean = False
    Friend Property flag9() As Boolean = False
    Friend Property flag10() As Boolean = False
    Friend Property flag11() As Boolean = False
    Friend Property num6() As Integer = 0
    Friend Property flag12() As Boolean
    Friend Property flag13() As Boolean
    Friend Property flag14 As Boolean = False
    Friend Property num7() As Integer

End Class
