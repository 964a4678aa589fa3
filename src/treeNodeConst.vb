''' <summary>
''' GetDataTvKey splits DataFolder filter values on cstSplit.
''' </summary>
Public Class treeNodeConst

    ''' <summary>
    ''' 节点KEY值的分隔符
    ''' </summary>
    ''' <remarks></remarks>
    Public Const cstSplit = "*#$%\\@"

    ''' <summary>
    ''' 加载中节点
    ''' </summary>
    ''' <remarks></remarks>
    Public Const cstNodeLoading = "..."
End Class
