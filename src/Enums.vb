''' <summary>Kinds of data-tree node; the number is written into node keys ("N&lt;type&gt;_&lt;value&gt;").</summary>
Public Enum CESEnum_DataTvType
    Folder = 0
    TodoRoot = 1
    Todo = 2
    DoneRoot = 3
    Done = 4
    Hanging = 5
    TmpRW = 6
    TmpRWC = 7
    TmpRO = 8
    TmpWO = 9
    Qry = 10
    View = 11
    RecentUse = 12
    Navagition = 13
    NoticeRoot = 14
    Notice = 15
    TmpNotice = 16
    ValidNotice = 17
    ExpiredNotice = 18
    Tmp = 19
    TmpWord = 20
    DashBoard = 21
    DataFolder = 22
    FilterFolder = 23
End Enum

Public Enum CesEnum_FilterType
    CesTmp = 0
    CesTodo = 1
    CesDone = 2
    CesView = 3
    CesPopList = 4
End Enum

Public Enum ESEnum_Error
    err_FilterNoCriteria = vbObjectError + 1001
End Enum

Public Enum CESEnum_StdType
    e2dBarcode = 5
End Enum

''' <summary>The barcode symbologies of a 2D-barcode model (ESStd2dBarCode.CodeType).</summary>
Public Enum CESEnum_CodeType
    eQRCode = 1
    ePDF417 = 2
    eDataMatrix = 3
    eCode128 = 4
    eCode39 = 5
    eITF = 6
    eEan13 = 7
    eCode39Extended = 8
End Enum
