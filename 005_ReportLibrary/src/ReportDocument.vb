' Acts as a PrintDocument for tabular reports. It holds the page design partly in its own fields
' and partly as keyed entries in the PDPropertys string, which many properties read and write one
' key at a time. Setters for grid content and field sets raise IsTableChange. Setters for paper
' layout, titles and most fonts raise IsPaperChange, and the line-width setters raise neither
' flag. The constructor sets default margins and adds five extra toolbar entries to its own
' preview dialog, routing their clicks to Button_Click. The print-control and print-static fields
' hold counters, per-column arrays and measured heights that the printing code of the class
' shares.
Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument

#Region " Windows 窗体设计器生成的代码 "

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Holds the images for the extra preview toolbar buttons. The constructor hands it to pdlg,
    ''' and the buttons' ImageIndex values 0 to 3 point into it.
    ''' </summary>
    Friend WithEvents AddedButtonsImageList As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

#End Region

    Private IsFooterStringMarginAdded As Boolean = False
    ''' <summary>
    ''' Created together with each instance, so every ReportDocument owns a separate preview dialog.
    ''' The constructor adds the extra toolbar buttons to this dialog and attaches Button_Click to
    ''' their click event.
    ''' </summary>
    Dim pdlg As New LordeVia.PrintPreviewDialogEx

    ''' <summary>
    ''' Plain paper and printer settings. Empty strings, zeros and False are their starting state.
    ''' </summary>
    Dim PaperKind As String = ""
    Dim PrinterName As String = ""
    Dim PaperName As String = ""
    Dim PaperWidth As Integer = 0
    Dim PaperHeight As Integer = 0
    Dim PaperIsLandscape As Boolean = False

    ''' <summary>
    ''' Integer margin values that start at zero. They are kept apart from
    ''' DefaultPageSettings.Margins, which the constructor sets to its own non-zero values.
    ''' </summary>
    Dim PaperMarginsLeft As Integer = 0
    Dim PaperMarginsRight As Integer = 0
    Dim PaperMarginsTop As Integer = 0
    Dim PaperMarginsBottom As Integer = 0

    Private Const cSngOptimizationRowPercent As Single = 0.85 '列宽度优化百分比
    Private Const cSngOutWidthRowPercent As Single = 0.5 '列长溢出百分比

    ''' <summary>
    ''' Holds the Chinese numerals for one to ten, one character each, so position n-1 gives the
    ''' numeral for n.
    ''' </summary>
    Private Const cstrChineseNumberName As String = "一二三四五六七八九十"
    ''' <summary>
    ''' Comma-separated lists of .NET type names, such as Int32 or Decimal, that group column data
    ''' types into categories. A type name has to be written exactly as it appears here to belong to
    ''' a list.
    ''' </summary>
    Private Const cstrDataTypeNameInteger As String = "Int16,Int32,Int64"
    Private Const cstrDataTypeNameNumber As String = "Int16,Int32,Int64,Single,Decimal"
    Private Const cstrDataTypeNameString As String = "String"
    Private Const cstrDataTypeNameDataTime As String = "DateTime"
    Private Const cstrDataTypeNamePrintOriginWidth As String = "Int32,Single,Decimal,DateTime,Boolean"
    ''' <summary>
    ''' Byte[] is the name .NET reports for the type of a byte array, so a column typed this way
    ''' falls in the not-printable group.
    ''' </summary>
    Private Const cstrDataTypeNameNoPrint As String = "Byte[]"    '不可打印类型
    ''' <summary>
    ''' Six comma-separated labels, each with a letter A to F in front of the Chinese text, for
    ''' example A小计 and then B合计.
    ''' </summary>
    Private Const cstrSumFieldName As String = "A小计,B合计,C总计,D共计,E全计,F累计"

#Region "报表主要信息"
    Dim _SystemID As Integer = 0     '系统号
    Dim _SystemName As String = ""
    Dim _ReportID As Integer = 0     '报表号
    Dim _ReportCode As String = ""
    Dim _ReportName As String = ""
    Dim _ReportType As String = ""
    Dim _ReportMemo As String = ""
    ''' <summary>
    ''' Has no initializer and stays Nothing until assigned, unlike _PageTable, which starts as an
    ''' empty table.
    ''' </summary>
    Dim _tabPaper As DataTable  '报表定义表
    '页标志
    Dim _PageTitle As String = ""
    Dim _PageSubTitle As String = ""
    Dim _PageHeader As String = ""
    Dim _PageFooter As String = ""
    ''' <summary>
    ''' Starts as an empty DataTable, so reading PageTable before any assignment returns a table
    ''' with no rows rather than Nothing. New(PageTable) replaces it.
    ''' </summary>
    Dim _PageTable As DataTable = New DataTable '取数表,
    '过滤条件
    Dim _GridPrintWhere As String = ""
    Dim _GridPrintFields As String = ""
    Dim _GridSelectStyle As String = ""
    '项目信息
    Dim _GridTotalFields As String = ""
    Dim _GridChineseField As String = ""
    Dim _GridSortFields As String = ""
    Dim _GridStatisticsFields As String = ""
    Dim _GridSumFields As String = ""
    Dim _GridPaginationFields As String = ""
    Dim _GridRowToColFields As String = ""
    Dim _PDPropertys As String = ""  '属性
    ''' <summary>
    ''' Has no initializer, so it starts as Nothing. VB string comparison treats Nothing as equal to
    ''' an empty string, so a first assignment of "" through GridSelectSql finds no difference and
    ''' raises no flag.
    ''' </summary>
    Dim _GridSelectSql As String
    Dim _PageImage As System.Drawing.Image
    Dim _PageParameterTable As DataTable    '条件表格（可调用取数参数）
    '包括自定义参数，命令串参数，主数据包参数
#End Region

#Region "自定义属性原始数据"
    Private mPageTitle As String = ""
    Private mPageSubTitle As String = ""
    Private mPageHeader As String = ""
    Private mPageFooter As String = ""
    ''' <summary>
    ''' Unlike the string fields around it, mPageTable has no initializer and is Nothing until
    ''' something assigns it.
    ''' </summary>
    Private mPageTable As DataTable
    Private mPaperCols As Integer = 0
    Private mPaperRows As Integer = 0

    '从取数
    Private mGridSelectFields As String = ""     '取数列表
    Private mGridSelectStyle As String = ""      '取数方式
    Private mGridAdjunctFields As String = ""    '附加字段，
    Private mGridPrintFields As String = ""      '打印数据列表
    Private mGridTotalFields As String = ""      '统计域集
    Private mGridChineseField As String = ""     '中文列名
    Private mGridSortFields As String = ""      '排序域集
    Private mGridStatisticsFields As String = ""     '分组统计域集
    Private mGridSumFields As String = ""        '小计域集
    Private mGridPaginationFields As String = ""        '分页域集
    Private mGridRowToColFields As String = ""        '行转列域集

    ''' <summary>
    ''' Public arrays that are also returned by the read-only HeaderFooterFieldCodeA, NameA and
    ''' ValueA properties. They have no initializer and stay Nothing until filled.
    ''' </summary>
    Public mstrHeaderFooterFieldCodeA() As String
    Public mstrHeaderFooterFieldNameA() As String
    Public mstrHeaderFooterFieldValueA() As String

#End Region

#Region "打印控制变量"
    Private IsPrintFieldGroup As Boolean = False    '打印时是个表号分组
    Private GridPrintRows As Integer = 0    '应打印行数
    ''' <summary>
    ''' Starts at -1, below the first row index 0. PageNumberCurrent starts the same way.
    ''' </summary>
    Private GridRowCurrent As Integer = -1   '打印表当前行号
    Private GridColCurrent As Integer = 0   '打印表当前列号
    Private PageNumberTotal As Integer = 0  '总页数
    Private PageNumberCurrent As Integer = -1    '当前页号
    Private PageNumberPagination As Integer = 0     '分页打印时的Grid页数
    Private PageNumberPaginationCurrent As Integer = 0  '分页打印时的Grid页号
    Private PageNumberPaginationBegain As Integer = 0   '分页打印时的Grid首页页号
    Private PaperNumberTotal As Integer = 0     '总幅数
    Private PaperNumberCurrent As Integer = 0   '当前幅号
    Private PaperNumberStart As Integer = 0     '当前幅开始页号
    Private PaperNumberEnd As Integer = 0     '当前幅结束页号
    Private PageNameCurrent As Integer = 0  '当前表号
    Private IsPreview As Boolean = False    '是否预览模式
    Private IsTableChange As Boolean = True '是否更改过表域,原来置成false，导致对象检测失败
    ''' <summary>
    ''' Both change flags start True, so a new document treats table and paper settings alike as
    ''' changed. The constructor sets them True again.
    ''' </summary>
    Private IsPaperChange As Boolean = True '是否更改过一般属性（除表域外）
    ''' <summary>
    ''' These two flags are exposed through IsPdChanged and IsPdNeedSave. None of the setters in
    ''' this class changes them, so only callers that set those properties move them.
    ''' </summary>
    Dim _IsPdChanged As Boolean = False     '是否更改过所有属性
    Dim _IsPdNeedSave As Boolean = False    '是否更改过所有属性,并且需要保存
    Private IsPrintToFile As Boolean
    Private lngBeginTickCount As Long
    Private lngLastTickCount As Long
#End Region

#Region "打印静态变量"
    ''' <summary>
    ''' Per-table and per-column arrays declared without a size. All of them are Nothing until they
    ''' are first dimensioned with ReDim.
    ''' </summary>
    Private GridPrintFieldA() As String    '打印表名称
    Private GridPrintFieldTitleA() As String    '打印表标题
    Private GridPrintFieldGroupA() As String    '打印分组条件
    Private PageNameA() As String   '打印设置表名称
    Private GridColumnHeaderWidth() As Integer   '各列的标题占宽
    Private GridColumnIsFormat() As Boolean   '各列数字是否要分位

    '以下决定打印表的基本外形
    Private GridColumnOptimizationWidth() As Integer    '优化宽度列
    '此宽度为 了优化字体的正常排列，一般影响不大
    Private GridColumnDataDec() As Integer   '小数点后文字数
    Private GridColumnContentWidth() As Integer   '内容的占宽
    Private GridColumnPrintWidth() As Integer   '各列的打印宽度
    Private GridColumnMaxLength() As Integer   '各列的最大长度
    '以上决定打印表的基本外形
    Private GridColumnDataType() As String   '各列数据类型,
    Private GridColumnAlign() As String     '对齐方式
    Private GridColumnIsNoRowLine() As Boolean  '连续重复数据不要求打印行线
    Private GridRowToColFieldA() As String     '行转列列名称
    Private GridSortFieldA() As String     '排序列表，可带有方向标记，如"NO Desc"
    Private GridStatisticsFieldA() As String     '分组统计列名称
    Private GridSumFieldA() As String     '小计列名称
    Private GridPaginationFieldA() As String     '分页列名称
    Private GridTotalFieldA() As String    '统计域列表
    Private GridSelectStyleA() As String     '取数方式

    ''' <summary>
    ''' In VB.NET a single As clause applies to every name in the declaration, so
    ''' GridPaginationFieldPosA and GridPaginationFieldLenA are both Integer arrays.
    ''' </summary>
    Private GridPaginationFieldPosA(), GridPaginationFieldLenA() As Integer     '分页列在整个字符串中的位置，
    Private GridPaginationFieldNameA() As String     '每张纸的分页列名及合计
    Private GridSumFieldPosA() As Integer     '小计列在分页列在整个字符串中的位置，
    Private GridSumFieldLenA() As Integer     '小计列长度
    Private GridTotalFieldNumberA() As Decimal    '统计域数据
    Private GridChineseFieldNumber As Decimal      '中文化列字符数量
    Private GridTotalFieldName As String   '统计域名称

    Private PageHeaderRowHeight As Integer '页头行高
    Private PageFooterRowHeight As Integer '页脚行高
    ''' <summary>
    ''' Two-dimensional string arrays, so each header or footer entry is addressed by a pair of
    ''' indexes rather than a single one.
    ''' </summary>
    Private PageHeaderA(,) As String   '页头表名称
    Private PageFooterA(,) As String     '页脚表标题

    ''' <summary>
    ''' Printable label size, margin bounds, and one font height and one row height for each page
    ''' region: title, subtitle, header, grid and footer. All are kept as whole-number Integers.
    ''' </summary>
    Private LabelPrintHeight As Integer
    Private LabelPrintWidth As Integer
    Private MarginBoundsBottom As Integer
    Private MarginBoundsLeft As Integer
    Private MarginBoundsRight As Integer
    Private MarginBoundsTop As Integer
    Private mFontHeightFooter As Integer
    Private mFontHeightGrid As Integer
    Private mFontHeightHeader As Integer
    Private mFontHeightSubTitle As Integer
    Private mFontHeightTitle As Integer
    Private mRowHeightFooter As Integer
    Private mRowHeightGrid As Integer
    Private mRowHeightHeader As Integer
    Private mRowHeightSubTitle As Integer
    Private mRowHeightTitle As Integer

#End Region

    ''' <summary>
    ''' Set only through SetPageFooterString and SetPageFooterFont. Those store and return the value
    ''' without touching any change flag, so altering them does not mark the paper as changed.
    ''' </summary>
    Private PageFooterString As String
    Private PageFooterFont As Font

    Public Property SetPageFooterString() As String
        Get
            Return PageFooterString
        End Get
        Set(ByVal Value As String)
            PageFooterString = Value
        End Set
    End Property
    Public Property SetPageFooterFont() As Font
        Get
            Return PageFooterFont
        End Get
        Set(ByVal Value As Font)
            PageFooterFont = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent runs before anything reads the ImageList fields. Those fields have no
    ''' initializers and would otherwise still be Nothing when AddedButtonsImageList is passed to
    ''' pdlg.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '这个调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化

        Dim tbs(4) As System.Windows.Forms.ToolBarButton

        ' Margins are given in hundredths of an inch, in the order left, right, top, bottom. Left
        ' 10, right 55, top 30 and bottom 130 mean 0.1, 0.55, 0.3 and 1.3 inches, so the bottom
        ' margin is the widest.
        Me.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(10, 55, 30, 130)

        ' tbs(4) holds five buttons, indexes 0 to 4. Index 3 is a separator with no image, so the
        ' image indexes run 0, 1 and 2 on the first three buttons and 3 on the fifth.
        tbs(0) = New System.Windows.Forms.ToolBarButton()
        tbs(0).ImageIndex = 0
        tbs(0).ToolTipText = "页面设置"

        tbs(1) = New System.Windows.Forms.ToolBarButton()
        tbs(1).ImageIndex = 1
        tbs(1).ToolTipText = "项目设置"

        tbs(2) = New System.Windows.Forms.ToolBarButton()
        tbs(2).ImageIndex = 2
        tbs(2).ToolTipText = "过滤条件"

        tbs(3) = New System.Windows.Forms.ToolBarButton()
        tbs(3).Style = System.Windows.Forms.ToolBarButtonStyle.Separator

        tbs(4) = New System.Windows.Forms.ToolBarButton()
        tbs(4).ImageIndex = 3
        tbs(4).ToolTipText = "输出到文件"

        ' pdlg receives the image list first and then the buttons. Every click on these added
        ' buttons reaches Button_Click.
        pdlg.AddedButtonsImageList = Me.AddedButtonsImageList
        pdlg.AddToolBarButtons(tbs)
        AddHandler pdlg.AddedButtonsClick, AddressOf Me.Button_Click

        ' Repeats the field initializers, so a freshly built document counts as fully changed no
        ' matter what InitializeComponent did.
        IsTableChange = True
        IsPaperChange = True

    End Sub
    ''' <summary>
    ''' Assigns the field directly instead of using the PageTable setter. IsTableChange is still
    ''' True here only because New() has just set it.
    ''' </summary>
    Public Sub New(ByVal PageTable As DataTable)
        Me.New()
        _PageTable = PageTable
    End Sub

#Region "属性：一般"
    '完整页面信息，包含表域，一般属性等，非梯度型大字符串
    Public Property PageTable() As DataTable
        Get
            Return _PageTable
        End Get
        Set(ByVal Value As DataTable)
            ' Stores the table without comparing it to the old one, so assigning the same table
            ' again still raises IsTableChange.
            _PageTable = Value
            IsTableChange = True

        End Set
    End Property
    '条件表格（可调用取数参数）
    Public Property PageParameterTable() As DataTable
        Get
            Return _PageParameterTable
        End Get
        Set(ByVal Value As DataTable)
            ' Only stores the table and raises no change flag, so swapping parameter tables alone
            ' does not mark the document as changed.
            _PageParameterTable = Value
        End Set
    End Property
    '是否更改过所有属性
    Public Property IsPdChanged() As Boolean
        Get
            Return _IsPdChanged
        End Get
        Set(ByVal Value As Boolean)
            _IsPdChanged = Value
        End Set
    End Property
    '是否更改过所有属性,并且需要保存
    Public Property IsPdNeedSave() As Boolean
        Get
            Return _IsPdNeedSave
        End Get
        Set(ByVal Value As Boolean)
            _IsPdNeedSave = Value
        End Set
    End Property
    '项目key值
    Public Property PageName() As String
        Get
            ' Reads the PageName key from the PDPropertys string, passing "" as the default
            ' argument. The setter writes the key only when the text differs, and then raises
            ' IsPaperChange.
            Return GetPDPropertys("PageName", PDPropertys, "")
        End Get
        Set(ByVal Value As String)
            Dim strPageName As String = GetPDPropertys("PageName", PDPropertys, "")
            If strPageName <> Value Then
                ' PutPDPropertys edits the local copy tstr1, and the whole string is then written
                ' back through PDPropertys. Every PDPropertys-backed setter below repeats the same
                ' sequence of read, compare, copy, put and assign.
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PageName", Value, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    Public Property PageImage() As System.Drawing.Image
        Get
            Return _PageImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            ' Like the PageTable setter, any assignment raises IsPaperChange, even one that passes
            ' the same image again.
            _PageImage = Value
            IsPaperChange = True
        End Set
    End Property
    '页标题，每行一个页标题，一般值取CommandText所属表名，可以Table.GridName.TableInfor
    Public Property PageTitle() As String
        Get
            Return _PageTitle
        End Get
        Set(ByVal Value As String)
            ' The flag is raised only when the text actually differs, so assigning the same title
            ' repeatedly leaves IsPaperChange as it was.
            If _PageTitle <> Value Then
                _PageTitle = Value
                IsPaperChange = True
            End If
        End Set
    End Property
    '页副标题，每行一个副标题，一般取Label.GridName.Label
    Public Property PageSubTitle() As String
        Get
            Return _PageSubTitle
        End Get
        Set(ByVal Value As String)
            If _PageSubTitle <> Value Then
                _PageSubTitle = Value
                IsPaperChange = True
            End If
        End Set
    End Property
    '页头，可有多行
    Public Property PageHeader() As String
        Get
            Return _PageHeader
        End Get
        Set(ByVal Value As String)
            If _PageHeader <> Value Then
                _PageHeader = Value
                IsPaperChange = True
            End If
        End Set
    End Property
    '页脚，可有多行
    Public Property PageFooter() As String
        Get
            Return _PageFooter
        End Get
        Set(ByVal Value As String)
            If _PageFooter <> Value Then
                _PageFooter = Value
                IsPaperChange = True
            End If
        End Set
    End Property
    '页头页脚域
    Public Property HeaderFooterField() As String
        Get
            Return GetPDPropertys("HeaderFooterField", PDPropertys, "")
        End Get
        Set(ByVal Value As String)
            ' This key raises IsTableChange, not IsPaperChange. GetHeaderFooterFieldA runs after
            ' every assignment, even when the value equals the stored one, so the header and
            ' footer field arrays are rebuilt each time.
            Dim HeaderFooterField As String = GetPDPropertys("HeaderFooterField", PDPropertys, "")
            If HeaderFooterField <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("HeaderFooterField", Value, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
            GetHeaderFooterFieldA()
        End Set
    End Property
    Public ReadOnly Property HeaderFooterFieldCodeA() As String()
        Get
            ' Returns the array object itself rather than a copy, so a caller can still change its
            ' elements despite ReadOnly.
            Return mstrHeaderFooterFieldCodeA
        End Get
    End Property
    Public ReadOnly Property HeaderFooterFieldNameA() As String()
        Get
            Return mstrHeaderFooterFieldNameA
        End Get
    End Property
    Public ReadOnly Property HeaderFooterFieldValueA() As String()
        Get
            Return mstrHeaderFooterFieldValueA
        End Get
    End Property
    '一张纸Grid的列数
    Public Property PaperCols() As Integer
        Get
            ' The stored text is converted to Integer on return, with "0" passed as the default
            ' text.
            Return GetPDPropertys("PaperCols", PDPropertys, "0")
        End Get
        Set(ByVal Value As Integer)
            ' This local variable hides the property name inside the setter, so the name refers to
            ' the stored value read just above and not to the property itself.
            Dim PaperCols As Integer = GetPDPropertys("PaperCols", PDPropertys, "0")
            If PaperCols <> Value Then
                Dim tstr1 As String = PDPropertys
                ' Stores the number as text, so 3 is kept as "3" and parsed back by the getter.
                PutPDPropertys("PaperCols", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '一张纸Grid的行数
    Public Property PaperRows() As Integer
        Get
            Return GetPDPropertys("PaperRows", PDPropertys, "0")
        End Get
        Set(ByVal Value As Integer)
            Dim PaperRows As Integer = GetPDPropertys("PaperRows", PDPropertys, "0")
            If PaperRows <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperRows", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '一张纸Grid的Col空间
    Public Property PaperColsSpace() As Integer
        Get
            ' Passes "30" as the default text, as PaperRowsSpace and GridMaxColCharNumber also do.
            Return GetPDPropertys("PaperColsSpace", PDPropertys, "30")
        End Get
        Set(ByVal Value As Integer)
            Dim PaperColsSpace As Integer = GetPDPropertys("PaperColsSpace", PDPropertys, "30")
            If PaperColsSpace <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperColsSpace", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '一张纸Grid的Row空间
    Public Property PaperRowsSpace() As Integer
        Get
            Return GetPDPropertys("PaperRowsSpace", PDPropertys, "30")
        End Get
        Set(ByVal Value As Integer)
            Dim PaperRowsSpace As Integer = GetPDPropertys("PaperRowsSpace", PDPropertys, "30")
            If PaperRowsSpace <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperRowsSpace", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '一个Grid一列中能容纳的最大中文字符数
    Public Property GridMaxColCharNumber() As Integer
        Get
            Return GetPDPropertys("GridMaxColCharNumber", PDPropertys, "30")
        End Get
        Set(ByVal Value As Integer)
            Dim GridMaxColCharNumber As Integer = GetPDPropertys("GridMaxColCharNumber", PDPropertys, "30")
            If GridMaxColCharNumber <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridMaxColCharNumber", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A read-only view of mGridSelectFields with no setter, so its value changes only when the
    ''' class assigns that field.
    ''' </summary>
    Public ReadOnly Property GridSelectFields() As String
        Get
            Return mGridSelectFields
        End Get
    End Property
    Public Property GridSelectSql() As String
        Get
            Return _GridSelectSql
        End Get
        Set(ByVal Value As String)
            If _GridSelectSql <> Value Then
                _GridSelectSql = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '过滤条件
    Public Property GridPrintWhere() As String
        Get
            Return _GridPrintWhere
        End Get
        Set(ByVal Value As String)
            If _GridPrintWhere <> Value Then
                _GridPrintWhere = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '取数方式，核心属性，取数的核心
    Public Property GridSelectStyle() As String
        Get
            Return _GridSelectStyle
        End Get
        Set(ByVal Value As String)
            If _GridSelectStyle <> Value Then
                _GridSelectStyle = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '附加字段，如床位号
    Public Property GridAdjunctFields() As String
        Get
            ' Unlike GridPrintFields and the other Grid*Fields sets, GridAdjunctFields and
            ' GridCanPrintFields live in PDPropertys rather than in fields of their own, but they
            ' still raise IsTableChange.
            Return GetPDPropertys("GridAdjunctFields", PDPropertys, "")
        End Get
        Set(ByVal Value As String)
            Dim GridAdjunctFields As String = GetPDPropertys("GridAdjunctFields", PDPropertys, "")
            If GridAdjunctFields <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridAdjunctFields", Value, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '可打印数据列表
    Public Property GridCanPrintFields() As String
        Get
            Return GetPDPropertys("GridCanPrintFields", PDPropertys, "")
        End Get
        Set(ByVal Value As String)
            Dim GridCanPrintFields As String = GetPDPropertys("GridCanPrintFields", PDPropertys, "")
            If GridCanPrintFields <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridCanPrintFields", Value, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '打印数据列表，核心属性，取数的核心
    Public Property GridPrintFields() As String
        Get
            Return _GridPrintFields
        End Get
        Set(ByVal Value As String)
            If _GridPrintFields <> Value Then
                _GridPrintFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '如果不打印汉字，只是字母代码，可以将汉字串起来，用特殊符号分隔，每个报表系统需要定义一对固定使用的特殊符号
    '汉字串起来的字段名，统称为中文化列名，该串对字段的约定是排列顺序，用特殊符号分隔
    Public Property GridChineseField() As String
        Get
            Return _GridChineseField
        End Get
        Set(ByVal Value As String)
            If _GridChineseField <> Value Then
                _GridChineseField = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '排序域集，核心属性，排序的核心,GridPrintFields的子集，或特殊字段如排序号,可多只含文本型，主要是掌握排序方向
    Public Property GridSortFields() As String
        Get
            Return _GridSortFields
        End Get
        Set(ByVal Value As String)
            If _GridSortFields <> Value Then
                _GridSortFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '分组统计域集，核心属性，排序的核心
    Public Property GridStatisticsFields() As String
        Get
            Return _GridStatisticsFields
        End Get
        Set(ByVal Value As String)
            If _GridStatisticsFields <> Value Then
                _GridStatisticsFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '小计域集，核心属性
    Public Property GridSumFields() As String
        Get
            Return _GridSumFields
        End Get
        Set(ByVal Value As String)
            If _GridSumFields <> Value Then
                _GridSumFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '分页域集，核心属性
    Public Property GridPaginationFields() As String
        Get
            Return _GridPaginationFields
        End Get
        Set(ByVal Value As String)
            If _GridPaginationFields <> Value Then
                _GridPaginationFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '行转列域集，核心属性
    Public Property GridRowToColFields() As String
        Get
            Return _GridRowToColFields
        End Get
        Set(ByVal Value As String)
            If _GridRowToColFields <> Value Then
                _GridRowToColFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '汇总域集（用于统计查询），定义等于冒号，每个“汇总域名”=“汇总域”
    Public Property GridTotalFields() As String
        Get
            Return _GridTotalFields
        End Get
        Set(ByVal Value As String)
            If _GridTotalFields <> Value Then
                _GridTotalFields = Value
                IsTableChange = True
            End If
        End Set
    End Property
    '是否在页尾含有小计
    Public Property GridIsSumTotal() As Boolean
        Get
            ' Booleans are stored as the text Value.ToString produces, "True" or "False", and
            ' converted back when read. GridIsSumTotal passes "True" as its default.
            Return GetPDPropertys("GridIsSumTotal", PDPropertys, "True")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsSumTotal As Boolean = GetPDPropertys("GridIsSumTotal", PDPropertys, "True")
            If GridIsSumTotal <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsSumTotal", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '是否在页尾含有总计
    Public Property GridIsPageTotal() As Boolean
        Get
            Return GetPDPropertys("GridIsPageTotal", PDPropertys, "False")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsPageTotal As Boolean = GetPDPropertys("GridIsPageTotal", PDPropertys, "False")
            If GridIsPageTotal <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsPageTotal", Value.ToString, tstr1)
                PDPropertys = tstr1
                ' The table phase reads this switch (the grand total level), so it raises
                ' IsTableChange rather than IsPaperChange.
                IsTableChange = True
            End If
        End Set
    End Property
    '是否自动行序号
    Public Property GridIsRowAutoNumber() As Boolean
        Get
            ' GridIsRowAutoNumber, GridIsDeleteRowNull and GridIsDeleteColNull all default to
            ' "False" and raise IsTableChange, as the grid field sets do.
            Return GetPDPropertys("GridIsRowAutoNumber", PDPropertys, "False")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsRowAutoNumber As Boolean = GetPDPropertys("GridIsRowAutoNumber", PDPropertys, "False")
            If GridIsRowAutoNumber <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsRowAutoNumber", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '是否删除行中信息为空的行
    Public Property GridIsDeleteRowNull() As Boolean
        Get
            Return GetPDPropertys("GridIsDeleteRowNull", PDPropertys, "False")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsDeleteRowNull As Boolean = GetPDPropertys("GridIsDeleteRowNull", PDPropertys, "False")
            If GridIsDeleteRowNull <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsDeleteRowNull", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '是否删除列中信息为空的列
    Public Property GridIsDeleteColNull() As Boolean
        Get
            Return GetPDPropertys("GridIsDeleteColNull", PDPropertys, "False")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsDeleteColNull As Boolean = GetPDPropertys("GridIsDeleteColNull", PDPropertys, "False")
            If GridIsDeleteColNull <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsDeleteColNull", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '是否自动计算小数点位数并参加补白
    Public Property GridIsFillblank() As Boolean
        Get
            ' Raises IsPaperChange, not IsTableChange, unlike the other Grid switches around it.
            Return GetPDPropertys("GridIsFillblank", PDPropertys, "True")
        End Get
        Set(ByVal Value As Boolean)
            Dim GridIsFillblank As Boolean = GetPDPropertys("GridIsFillblank", PDPropertys, "True")
            If GridIsFillblank <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("GridIsFillblank", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '是否等比例缩放，试用于图形缩放，如果只作一次水平缩放**的话，才有实际意义
    Public Property PaperIsZoomIn() As Boolean
        Get
            Return GetPDPropertys("PaperIsZoomIn", PDPropertys, "True")
        End Get
        Set(ByVal Value As Boolean)
            Dim PaperIsZoomIn As Boolean = GetPDPropertys("PaperIsZoomIn", PDPropertys, "True")
            If PaperIsZoomIn <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperIsZoomIn", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '是否页尾信息紧随表格，
    Public Property PaperFooterIsNearGrid() As Boolean
        Get
            ' Raises IsTableChange, although the PaperIsZoomIn and PageIsNumber switches around it
            ' raise IsPaperChange.
            Return GetPDPropertys("PaperFooterIsNearGrid", PDPropertys, "False")
        End Get
        Set(ByVal Value As Boolean)
            Dim PaperFooterIsNearGrid As Boolean = GetPDPropertys("PaperFooterIsNearGrid", PDPropertys, "False")
            If PaperFooterIsNearGrid <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperFooterIsNearGrid", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsTableChange = True
            End If
        End Set
    End Property
    '是否页号
    Public Property PageIsNumber() As Boolean
        Get
            Return GetPDPropertys("PageIsNumber", PDPropertys, "True")
        End Get
        Set(ByVal Value As Boolean)
            Dim PageIsNumber As Boolean = GetPDPropertys("PageIsNumber", PDPropertys, "True")
            If PageIsNumber <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PageIsNumber", Value.ToString, tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property

#End Region

#Region "属性：线宽类"
    '表格框线
    Public Property PaperGridBorderLineWidth() As Single
        Get
            ' The defaults are 1.5 for border, header and footer lines and 1.0 for inner grid
            ' lines. None of the four line-width setters touches IsTableChange or IsPaperChange.
            Return GetPDPropertys("PaperGridBorderLineWidth", PDPropertys, "1.5")
        End Get
        Set(ByVal Value As Single)
            Dim PaperGridBorderLineWidth As Single = GetPDPropertys("PaperGridBorderLineWidth", PDPropertys, "1.5")
            If PaperGridBorderLineWidth <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperGridBorderLineWidth", Value.ToString, tstr1)
                PDPropertys = tstr1
                '如只更改线宽，只需要页面重画
            End If
        End Set
    End Property
    '表格线
    Public Property PaperGridLineWidth() As Single
        Get
            Return GetPDPropertys("PaperGridLineWidth", PDPropertys, "1.0")
        End Get
        Set(ByVal Value As Single)
            Dim PaperGridLineWidth As Single = GetPDPropertys("PaperGridLineWidth", PDPropertys, "1.0")
            If PaperGridLineWidth <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperGridLineWidth", Value.ToString, tstr1)
                PDPropertys = tstr1
                '如只更改线宽，只需要页面重画
            End If
        End Set
    End Property
    '页头下划线
    Public Property PaperHeaderLineWidth() As Single
        Get
            Return GetPDPropertys("PaperHeaderLineWidth", PDPropertys, "1.5")
        End Get
        Set(ByVal Value As Single)
            Dim PaperHeaderLineWidth As Single = GetPDPropertys("PaperHeaderLineWidth", PDPropertys, "1.5")
            If PaperHeaderLineWidth <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperHeaderLineWidth", Value.ToString, tstr1)
                PDPropertys = tstr1
                '如只更改线宽，只需要页面重画
            End If
        End Set
    End Property
    '页脚上划线
    Public Property PaperFooterLineWidth() As Single
        Get
            Return GetPDPropertys("PaperFooterLineWidth", PDPropertys, "1.5")
        End Get
        Set(ByVal Value As Single)
            Dim PaperFooterLineWidth As Single = GetPDPropertys("PaperFooterLineWidth", PDPropertys, "1.5")
            If PaperFooterLineWidth <> Value Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("PaperFooterLineWidth", Value.ToString, tstr1)
                PDPropertys = tstr1
                '如只更改线宽，只需要页面重画
            End If
        End Set
    End Property

#End Region

#Region "属性：字号类"
    '标题字号
    Public Property FontTitle() As Font
        Get
            ' The stored text, a font name followed by a size with "黑体,15.75" as the default, is
            ' turned into a Font by KhStringToFont. Every font property here passes "宋体,10.5" as
            ' the second argument.
            Return KHPublicLibrary.PublicString.KhStringToFont(GetPDPropertys("FontTitle", PDPropertys, "黑体,15.75"), "宋体,10.5")
        End Get
        Set(ByVal Value As Font)
            Dim FontTitle As String = GetPDPropertys("FontTitle", PDPropertys, "黑体,15.75")
            ' Compares string forms: Value is converted with KhFontToString and checked against
            ' the stored text. Two Font objects that produce the same string therefore count as
            ' unchanged.
            If FontTitle <> KHPublicLibrary.PublicString.KhFontToString(Value) Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("FontTitle", KHPublicLibrary.PublicString.KhFontToString(Value), tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '小标题字号
    Public Property FontSubTitle() As Font
        Get
            Return KHPublicLibrary.PublicString.KhStringToFont(GetPDPropertys("FontSubTitle", PDPropertys, "宋体,12"), "宋体,10.5")
        End Get
        Set(ByVal Value As Font)
            Dim FontSubTitle As String = GetPDPropertys("FontSubTitle", PDPropertys, "宋体,12")
            If FontSubTitle <> KHPublicLibrary.PublicString.KhFontToString(Value) Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("FontSubTitle", KHPublicLibrary.PublicString.KhFontToString(Value), tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '页头字号
    Public Property FontHeader() As Font
        Get
            Return KHPublicLibrary.PublicString.KhStringToFont(GetPDPropertys("FontHeader", PDPropertys, "宋体,10.5"), "宋体,10.5")
        End Get
        Set(ByVal Value As Font)
            Dim FontHeader As String = GetPDPropertys("FontHeader", PDPropertys, "宋体,10.5")
            If FontHeader <> KHPublicLibrary.PublicString.KhFontToString(Value) Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("FontHeader", KHPublicLibrary.PublicString.KhFontToString(Value), tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '页脚字号
    Public Property FontFooter() As Font
        Get
            Return KHPublicLibrary.PublicString.KhStringToFont(GetPDPropertys("FontFooter", PDPropertys, "宋体,10.5"), "宋体,10.5")
        End Get
        Set(ByVal Value As Font)
            Dim FontFooter As String = GetPDPropertys("FontFooter", PDPropertys, "宋体,10.5")
            If FontFooter <> KHPublicLibrary.PublicString.KhFontToString(Value) Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("FontFooter", KHPublicLibrary.PublicString.KhFontToString(Value), tstr1)
                PDPropertys = tstr1
                IsPaperChange = True
            End If
        End Set
    End Property
    '表格内容字号
    Public Property FontGrid() As Font
        Get
            Return KHPublicLibrary.PublicString.KhStringToFont(GetPDPropertys("FontGrid", PDPropertys, "宋体,12"), "宋体,10.5")
        End Get
        Set(ByVal Value As Font)
            Dim FontGrid As String = GetPDPropertys("FontGrid", PDPropertys, "宋体,12")
            If FontGrid <> KHPublicLibrary.PublicString.KhFontToString(Value) Then
                Dim tstr1 As String = PDPropertys
                PutPDPropertys("FontGrid", KHPublicLibrary.PublicString.KhFontToString(Value), tstr1)
                PDPropertys = tstr1
                ' FontGrid raises IsTableChange, while the title, subtitle, header and footer font
                ' setters raise IsPaperChange.
                IsTableChange = True
            End If
        End Set
    End Property
#End Region

End Class
