Imports System.IO, System.Drawing

''' <summary>
''' Tạo mới ImageList, tăng hiệu năng truy xuất ảnh Load & SaveFile như là 1 mảng
''' </summary>
Public Class ImageListEx
    ''' <summary>
    ''' ImgList, ImgName and ImgCount move together: ImgName(i) names ImgList.Images(i), and
    ''' ImgCount equals both lengths. Every Add updates all three.
    ''' </summary>
    Private ImgList As New ImageList
    ''' <summary>
    ''' Stays Nothing until the first Add, which is why the name lookups test for Nothing first.
    ''' </summary>
    Private ImgName As String()
    Private ImgCount As Integer = 0
    ''' <summary>
    ''' Added images are held at ImageSize, so GetImage returns them at 16x16 here, not at their
    ''' source size.
    ''' </summary>
    Public Sub New()
        ImgList.ImageSize = New System.Drawing.Size(16, 16)
    End Sub
    Public Sub New(ByVal ImageSize As Size)
        ImgList.ImageSize = ImageSize
    End Sub
    ''' <summary>
    ''' Images added directly to this ImageList get no name and are not counted, so Count and the
    ''' name lookups stop matching it.
    ''' </summary>
    Public ReadOnly Property ImageList() As ImageList
        Get
            Return ImgList
        End Get
    End Property
    ''' <summary>
    ''' Số lượng ảnh đã tải vào ImageList
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return ImgCount
        End Get
    End Property
    ''' <summary>
    ''' Trả về đối tượng ảnh bằng số thứ tự ảnh (Index) 
    ''' </summary>
    Public Function GetImage(ByVal Index As Integer) As Image
        ' Out-of-range indexes, including negatives, return Nothing instead of raising an
        ' exception.
        If Index >= 0 And Index < ImgCount Then
            Return ImgList.Images.Item(Index)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Trả về đối tượng ảnh bằng tên của ảnh (ImageName).
    ''' </summary>
    ''' <param name="ImageName">Tên của ảnh đã khai báo phần Add(..)</param>
    Public Function GetImage(ByVal ImageName As String) As Image
        If ImgName Is Nothing Then Return Nothing
        ' Names need not be unique. With duplicates the first match wins, and matching is
        ' case-sensitive.
        If Array.IndexOf(ImgName, ImageName) >= 0 Then
            Return ImgList.Images.Item(Array.IndexOf(ImgName, ImageName))
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Trả về vị trí ảnh (Index) khi biết được tên của ảnh (ImageName).
    ''' Khi không tìm thấy ảnh thì Index là -1.
    ''' </summary>
    ''' <param name="ImageName">Tên của ảnh</param>
    ''' <returns>Index của ảnh trong ImageList</returns>
    Public Function IndexOf(ByVal ImageName As String) As Integer
        If ImgName Is Nothing Then Return -1
        Return Array.IndexOf(ImgName, ImageName)
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList với kiểu ảnh là System.IO.Stream
    ''' Cần phải liên kết vào thư viện System.IO
    ''' </summary>
    ''' <param name="ImageObject">Ảnh kiểu System.IO.Stream</param>
    ''' <returns>Tên của ảnh trong exp: NoNameImage1, NoNameImage2,...NoNameImage100...</returns>
    Public Function Add(ByVal ImageObject As Stream) As String
        ImgList.Images.Add(Image.FromStream(ImageObject))
        ImgCount += 1
        ' ReDim Preserve copies the whole array on each Add, so loading n images copies about n²/2
        ' names in total.
        ReDim Preserve ImgName(ImgCount - 1)
        ' The default name uses the new count, so the third image added is "NoNameImage3". It can
        ' equal a name given explicitly, and lookups then return whichever of the two was added
        ' first.
        ImgName(ImgCount - 1) = "NoNameImage" & ImgCount.ToString()
        Return ImgName(ImgCount - 1)
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList với kiểu ảnh là System.IO.Stream
    ''' Cần phải liên kết vào thư viện System.IO
    ''' </summary>
    ''' <param name="ImageName">Tên của ảnh</param>
    ''' <returns>Số thứ tự trong Index</returns>
    Public Function Add(ByVal ImageObject As Stream, ByVal ImageName As String) As Integer
        ' Returns the zero-based index of the new image, e.g. 0 for the first Add.
        ImgList.Images.Add(Image.FromStream(ImageObject))
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = ImageName
        Return ImgCount - 1
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList với kiểu ảnh là System.Drawing.Image
    ''' </summary>
    ''' <returns>Tên của ảnh trong exp: NoNameImage1, NoNameImage2,...NoNameImage100...</returns>
    Public Function Add(ByVal ImageObject As Image) As String
        ImgList.Images.Add(ImageObject)
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = "NoNameImage" & ImgCount.ToString()
        Return ImgName(ImgCount - 1)
    End Function
    ''' <summary>
    '''  Thêm 1 ảnh vào ImageList với kiểu ảnh là System.Drawing.Image
    ''' </summary>
    ''' <param name="ImageName">Tên của ảnh</param>
    ''' <returns>Số thứ tự trong Index</returns>
    Public Function Add(ByVal ImageObject As Image, ByVal ImageName As String) As Integer
        ImgList.Images.Add(ImageObject)
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = ImageName
        Return ImgCount - 1
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList với nguồn lấy là tập tin với đường dẫn đầy đủ
    ''' </summary>
    ''' <param name="ImageFile">Đường dẫn của tập tin ảnh</param>
    ''' <returns>Tên của ảnh trong exp: NoNameImage1, NoNameImage2,...NoNameImage100...</returns>
    Public Function Add(ByVal ImageFile As String) As String
        ImgList.Images.Add(Image.FromFile(ImageFile))
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = "NoNameImage" & ImgCount.ToString()
        Return ImgName(ImgCount - 1)
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList với nguồn lấy là tập tin với đường dẫn đầy đủ
    ''' </summary>
    ''' <param name="ImageFile">Đường dẫn của tập tin ảnh</param>
    ''' <param name="ImageName">Tên của ảnh</param>
    ''' <returns>Số thứ tự trong Index</returns>
    Public Function Add(ByVal ImageFile As String, ByVal ImageName As String) As Integer
        ImgList.Images.Add(Image.FromFile(ImageFile))
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = ImageName
        Return ImgCount - 1
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList bởi mảng Byte
    ''' </summary>
    ''' <param name="ImageByte">Mảng ảnh dữ liệu kiểu byte</param>
    ''' <returns>Tên của ảnh trong exp: NoNameImage1, NoNameImage2,...NoNameImage100...</returns>
    Public Function Add(ByVal ImageByte() As Byte) As String
        ImgList.Images.Add(Image.FromStream(New MemoryStream(ImageByte)))
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = "NoNameImage" & ImgCount.ToString()
        Return ImgName(ImgCount - 1)
    End Function
    ''' <summary>
    ''' Thêm 1 ảnh vào ImageList bởi mảng Byte
    ''' </summary>
    ''' <param name="ImageByte">Mảng ảnh dữ liệu kiểu byte</param>
    ''' <param name="ImageName">Tên của ảnh</param>
    ''' <returns>Số thứ tự trong Index</returns>
    Public Function Add(ByVal ImageByte As Byte(), ByVal ImageName As String) As Integer
        ImgList.Images.Add(Image.FromStream(New MemoryStream(ImageByte)))
        ImgCount += 1
        ReDim Preserve ImgName(ImgCount - 1)
        ImgName(ImgCount - 1) = ImageName
        Return ImgCount - 1
    End Function
End Class
