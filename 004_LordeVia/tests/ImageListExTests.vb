Imports System.IO

''' <summary>
''' ImageListEx: images added from a stream, an image, a file and bytes, found by name and index.
''' </summary>
Public Class ImageListExTests
    ''' <summary>
    ''' Returns an 8 by 8 PNG filled with one colour.
    ''' </summary>
    Private Shared Function PngBytes(ByVal colour As Color) As Byte()
        Using bmp As New Bitmap(8, 8), ms As New MemoryStream()
            Graphics.FromImage(bmp).Clear(colour)
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Colour(ByVal img As Image) As Integer
        ' Pixel (8, 8) exists only because the list returns images at 16 by 16. An 8 by 8 image
        ' would throw here.
        Return CType(img, Bitmap).GetPixel(8, 8).ToArgb()
    End Function

    <Fact>
    Public Sub Images_added_four_ways_are_found_by_name_and_index()
        Dim file As String = Path.Combine(Path.GetTempPath(), "ilx" & Guid.NewGuid().ToString("N") & ".png")
        IO.File.WriteAllBytes(file, PngBytes(Color.Blue))
        Try
            Dim list As New ImageListEx()
            ' Added without a name, the first image gets a generated name ending in 1.
            Assert.Equal("NoNameImage1", list.Add(New MemoryStream(PngBytes(Color.Red))))
            Dim lime As New Bitmap(16, 16)
            Graphics.FromImage(lime).Clear(Color.Lime)
            ' Named adds return the new index: 1 for the Image and 2 for the file path.
            Assert.Equal(1, list.Add(lime, "lime"))
            Assert.Equal(2, list.Add(file, "blue"))
            ' The fourth image, also unnamed, is called NoNameImage4, not NoNameImage2. The number
            ' follows its position in the list (index 3 plus 1), not a count of unnamed images.
            Assert.Equal("NoNameImage4", list.Add(PngBytes(Color.Yellow)))

            Assert.Equal(4, list.Count)
            Assert.Equal(Color.Red.ToArgb(), Colour(list.GetImage("NoNameImage1")))
            Assert.Equal(Color.Lime.ToArgb(), Colour(list.GetImage("lime")))
            Assert.Equal(Color.Blue.ToArgb(), Colour(list.GetImage(2)))
            Assert.Equal(Color.Yellow.ToArgb(), Colour(list.GetImage(list.IndexOf("NoNameImage4"))))
            ' Images come back at the list's size.
            Assert.Equal(New Size(16, 16), list.GetImage(0).Size)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Unknown_names_and_indexes_find_nothing()
        Dim list As New ImageListEx()
        ' Unknown names give Nothing from GetImage and -1 from IndexOf, even on an empty list.
        Assert.Null(list.GetImage("x"))
        Assert.Equal(-1, list.IndexOf("x"))
        list.Add(PngBytes(Color.Red), "pin")
        ' Names are matched case-sensitively, so "PIN" does not find "pin".
        Assert.Equal(-1, list.IndexOf("PIN"))
        ' With one image, index 1 and index -1 both give Nothing instead of throwing.
        Assert.Null(list.GetImage(1))
        Assert.Null(list.GetImage(-1))
    End Sub

    <Fact>
    Public Sub A_failed_Add_leaves_names_and_images_in_step()
        Dim list As New ImageListEx()
        list.Add(PngBytes(Color.Red), "red")
        ' A missing file and three bytes that are not an image both throw.
        Assert.ThrowsAny(Of Exception)(Function() list.Add("/nonexistent/none.png", "missing"))
        Assert.ThrowsAny(Of Exception)(Function() list.Add(New Byte() {1, 2, 3}))
        ' After both failures the count is still 1 and the failed name is not registered. The next
        ' add therefore gets index 1 and its name still finds its own image.
        Assert.Equal(1, list.Count)
        Assert.Equal(-1, list.IndexOf("missing"))
        Assert.Equal(1, list.Add(PngBytes(Color.Lime), "lime"))
        Assert.Equal(Color.Lime.ToArgb(), Colour(list.GetImage("lime")))
    End Sub
End Class
