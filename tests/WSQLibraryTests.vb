''' <summary>
''' What Form1's buttons do, through WSQImageLibraryNativeMethods and Form1's own declarations as the
''' window calls them, on the WSQ_library.dll that lies on LD_LIBRARY_PATH.
''' </summary>
Public Class WSQLibraryTests
    ''' <summary>
    ''' Shared by every test in the class through the same WSQImageLibraryNativeMethods instance,
    ''' which holds no state of its own.
    ''' </summary>
    Private ReadOnly library As New WSQImageLibraryNativeMethods()
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test writes into its own fresh
    ''' random folder under the temp path, and file names such as "saved.png" cannot collide between
    ''' tests.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>A gray picture: WSQ keeps 8-bit gray pixels only.</summary>
    Private Shared Function GrayPicture() As Bitmap
        Dim picture As New Bitmap(7, 5)
        For y As Integer = 0 To 4
            For x As Integer = 0 To 6
                ' Red, green and blue are equal, so every pixel is gray; the largest value is 6*29
                ' + 4*13 = 226, which stays inside the 0 to 255 range FromArgb accepts.
                picture.SetPixel(x, y, Color.FromArgb(x * 29 + y * 13, x * 29 + y * 13, x * 29 + y * 13))
            Next
        Next
        Return picture
    End Function

    Private Shared Sub AssertShows(ByVal expected As Bitmap, ByVal hbitmap As IntPtr)
        Assert.NotEqual(IntPtr.Zero, hbitmap)
        Using shown As Bitmap = Image.FromHbitmap(hbitmap)
            Assert.Equal(expected.Size, shown.Size)
            For y As Integer = 0 To expected.Height - 1
                For x As Integer = 0 To expected.Width - 1
                    ' ToArgb compares alpha and all three channels, so a round trip must give back
                    ' every pixel exactly, not just a similar picture.
                    Assert.Equal(expected.GetPixel(x, y).ToArgb(), shown.GetPixel(x, y).ToArgb())
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowWithItsButtons()
        Using window As New Form1()
            window.Show()
            Assert.Equal("WSQ Library Demo", window.Text)
            Assert.True(window.Controls("ButtonOpen").Enabled)
            For Each name As String In {"ButtonSave", "ButtonStreamToWSQ", "ButtonUnlockProgram"}
                Assert.False(window.Controls(name).Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OpenShowsPngAndWsqFilesAtTheirSizeWithTheirPixels()
        Dim png As String = Path.Combine(folder, "open.png"), wsq As String = Path.Combine(folder, "open.wsq")
        Using picture As Bitmap = GrayPicture()
            picture.Save(png, Imaging.ImageFormat.Png)
            AssertShows(picture, library.CreateBMPFromFile(png))
            ' Type code 1 writes WSQ, as the theory table below also shows, and 1 is the success
            ' result; opening that file next checks that the WSQ round trip keeps the size and
            ' every gray pixel.
            Assert.Equal(1S, library.SaveBMPToFile(picture.GetHbitmap(), wsq, 1))
            AssertShows(picture, library.CreateBMPFromFile(wsq))
        End Using
    End Sub

    <Theory>
    <InlineData(1, "wsq", "575351")>
    <InlineData(2, "bmp", "424D")>
    <InlineData(3, "tif", "49492A00")>
    <InlineData(4, "png", "89504E47")>
    <InlineData(5, "jpg", "FFD8FF")>
    <InlineData(6, "tga", "000002")>
    <InlineData(7, "rgb", "01DA")>
    <InlineData(8, "jp2", "0000000C6A502020")>
    <InlineData(9, "jpc", "FF4FFF51")>
    Public Sub SaveWritesTheFormatOfItsTypeCode(ByVal code As Short, ByVal extension As String, ByVal magic As String)
        Dim file As String = Path.Combine(folder, "saved." & extension)
        Using picture As Bitmap = GrayPicture()
            ' One red pixel makes the picture no longer gray, so every format, WSQ included, must
            ' still accept a color bitmap and give back a 7 by 5 image.
            picture.SetPixel(0, 0, Color.Red)
            Assert.Equal(1S, library.SaveBMPToFile(New Bitmap(picture).GetHbitmap(), file, code))
        End Using
        ' Only the first magic.Length \ 2 bytes are read. For example, "424D" gives 2 bytes, which
        ' BitConverter prints as "42-4D" before the dashes are removed.
        Assert.Equal(magic, BitConverter.ToString(IO.File.ReadAllBytes(file), 0, magic.Length \ 2).Replace("-", ""))
        Using back As Bitmap = Image.FromHbitmap(library.CreateBMPFromFile(file))
            Assert.Equal(New Size(7, 5), back.Size)
        End Using
    End Sub

    <Theory>
    <InlineData("not an image")>
    <InlineData("WSQSTAND with a header that does not fit")>
    Public Sub OpenRefusesAFileThatCannotBeRead(ByVal content As String)
        Dim file As String = Path.Combine(folder, "unreadable.wsq")
        IO.File.WriteAllText(file, content)
        ' An unreadable file gives back a zero handle instead of raising an error.
        Assert.Equal(IntPtr.Zero, library.CreateBMPFromFile(file))
    End Sub

    <Fact>
    Public Sub WSQToStreamDecodesShowsAndWritesTheJpegCopy()
        ' 35 bytes are exactly 7 by 5 pixels, and i * 7 goes no higher than 238, so CByte never
        ' overflows.
        Dim pixels(34) As Byte, bytes() As Byte = Nothing, length As Integer
        For i As Integer = 0 To 34
            pixels(i) = CByte(i * 7)
        Next
        library.WSQ_encode_stream(pixels, 7, 5, 0.75, 300, "made by the test", bytes, length)

        Dim decoded() As Byte = Nothing, width, height, ppi As Integer, comment As String = Nothing
        library.WSQ_decode_stream(bytes, length, decoded, width, height, ppi, comment)
        ' The test expects these pixels to come back unchanged at bitrate 0.75.
        Assert.Equal(pixels, decoded)
        Assert.Equal({7, 5, 300}, {width, height, ppi})
        Assert.Equal("made by the test", comment)
        Using shown As Bitmap = Image.FromHbitmap(library.CreateBMPFromWSQByteArray(bytes, length))
            Assert.Equal(New Size(7, 5), shown.Size)
        End Using
        Dim jpeg As String = Path.Combine(folder, "output.jpg")
        ' Code 5 is the JPEG type from the theory table.
        Assert.Equal(1S, library.SaveWSQByteArrayToImageFile(bytes, length, jpeg, 5))
        ' ToInt16 reads little-endian, so the leading bytes FF D8 come back as &HD8FF.
        Assert.Equal(&HD8FFS, BitConverter.ToInt16(IO.File.ReadAllBytes(jpeg), 0))
    End Sub

    <Fact>
    Public Sub StreamToWSQEncodesTheTurnedPixelsWithFormsSettings()
        ' Form1 ReDims its turned buffer with one byte more than the image holds.
        Dim turned(35) As Byte, bytes() As Byte = Nothing, length As Integer
        For i As Integer = 0 To 35
            turned(i) = CByte(255 - i)
        Next
        library.WSQ_encode_stream(turned, 7, 5, 0.75, 500, "Ixvifen", bytes, length)
        ' TakeBuffer sizes the managed array from output_length, so the two must agree.
        Assert.Equal(length, bytes.Length)

        Dim decoded() As Byte = Nothing, width, height, ppi As Integer, comment As String = Nothing
        library.WSQ_decode_stream(bytes, length, decoded, width, height, ppi, comment)
        ' Decoding copies only width * height = 35 bytes, so the extra 36th byte is not expected
        ' back.
        Assert.Equal(turned.Take(35), decoded)
        Assert.Equal(500, ppi)
        Assert.Equal("Ixvifen", comment)
    End Sub

    <Fact>
    Public Sub BytesThatAreNotWSQHandBackNothing()
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes("not WSQ bytes at all")
        Dim decoded() As Byte = Nothing, width, height, ppi As Integer, comment As String = Nothing
        Assert.Equal(0S, library.WSQ_decode_stream(bytes, bytes.Length, decoded, width, height, ppi, comment))
        ' A zero pointer from the library makes TakeBuffer return Nothing, not an empty array.
        Assert.Null(decoded)
        Assert.Equal(IntPtr.Zero, library.CreateBMPFromWSQByteArray(bytes, bytes.Length))
    End Sub

    <Fact>
    Public Sub GenerateSerialNumberGivesThisMachinesNumber()
        Dim serial As String = Form1._GenerateSerialNumber()
        Assert.False(String.IsNullOrEmpty(serial))
        ' A second call must give the same number, so the serial depends on the machine, not on
        ' the call.
        Assert.Equal(serial, Form1._GenerateSerialNumber())
    End Sub

    <Fact>
    Public Sub UnlockRefusesAnAuthorizationCode()
        ' Any result other than 1 counts as a refusal.
        Assert.NotEqual(1S, Form1._UnlockWSQLibrary("ABCD-1234-EFGH-5678"))
    End Sub
End Class
