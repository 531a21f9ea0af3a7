' A Windows Forms demo that routes image work through a native WSQ library: opening any listed
' format for display, saving the shown picture in a chosen format, and a two-step WSQ round trip
' through byte arrays held in memory. The round trip shares state across handlers:
' buttonWSQtoStream_Click reads a WSQ file and decodes it, leaving bytes, pixels and size in form
' fields, and ButtonStreamToWSQ_Click later mirrors those pixels and re-encodes them to a new
' file. Every native bitmap handle is copied into a managed Image and then released with
' DeleteObject. Two further handlers obtain a serial number and submit an authorization code to
' unlock the library.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "WRAPPER FUNCTION PROTOTYPES"

    ''' <summary>
    ''' Each import uses the Cdecl convention and ANSI string marshaling, so .NET strings reach the
    ''' library as single-byte character pointers.
    ''' </summary>
    <DllImport("WSQ_library.dll", EntryPoint:="_CreateBMPFromFile", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _CreateBMPFromFile(ByVal lpszFileName As String) As IntPtr
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_SaveBMPToFile", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _SaveBMPToFile(ByVal hBitmap As IntPtr, ByVal lpszFileName As String, ByVal ifiletype As Short) As Short
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_ConvertHBITMAPtoGrayScale256", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _ConvertHBITMAPtoGrayScale256(ByVal hBitmap As IntPtr) As IntPtr
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_SaveHBITMAPtoFileAsGrayScale256BMP", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _SaveHBITMAPtoFileAsGrayScale256BMP(ByVal hBitmap As IntPtr, ByVal lpszFileName As String) As Short
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_RegisterWSQ", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Sub _RegisterWSQ()
    End Sub

    ''' <summary>
    ''' The returned native string is marshaled back as ANSI text and shown unchanged in
    ''' SerialNumberTextBox.
    ''' </summary>
    <DllImport("WSQ_library.dll", EntryPoint:="_GenerateSerialNumber", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _GenerateSerialNumber() As String
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_UnlockWSQLibrary", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Function _UnlockWSQLibrary(ByVal lpszAuthorizationCode As String) As Short
    End Function

    ''' <summary>
    ''' Releases an HBITMAP once it has been copied or handed to the library.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
#End Region

    ''' <summary>
    ''' Holds a GDI bitmap handle only briefly: each handler that fills it copies it into a managed
    ''' Image and deletes it at once, so it is never valid between events.
    ''' </summary>
    Dim hbitmap As IntPtr
    ''' <summary>
    ''' Created in Form1_Load, and every image operation goes through this instance, so no handler
    ''' can do image work before Load has run.
    ''' </summary>
    Dim WSQ_library_native_methods As WSQImageLibraryNativeMethods
    ''' <summary>
    ''' input_data_stream holds the raw WSQ file bytes, output_data_stream the decoded
    ''' one-byte-per-pixel image, input_data_stream2 the mirrored pixels, and output_data_stream2
    ''' the re-encoded WSQ bytes.
    ''' </summary>
    Dim input_data_stream(), input_data_stream2(), output_data_stream(), output_data_stream2() As Byte
    ''' <summary>
    ''' pwidth and pheight describe the decoded image and size the mirror loop; ppi is overwritten
    ''' with 500 before encoding.
    ''' </summary>
    Dim pwidth, pheight, ppi As Integer
    Dim comment_text As String
    Dim bitrate As Double
    Dim lpszDialogFileName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must exist before any button is used, since every image handler dereferences it.
        WSQ_library_native_methods = New WSQImageLibraryNativeMethods()
    End Sub


    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        OpenFileDialog1.Filter = _
                 "All images|*.wsq;*.bmp;*.tiff;*.tif;*.jpg;*.jp2;*.jpc;*.jpe;*.jpeg;*.png;*.gif;*.iff;*.ico;*.wmf;*.emf;*.jfif;*.rle;*.dib;*.win;*.vst;*.vda;*.tga;*.icb;*.fax;*.eps;*.pcx;*.pcc;*.scr; *.rpf;*.rla;*.sgi;*.rgba;*.rgb;*.bw;*.psd;*.pdd;*.ppm;*.pgm;*.pbm;*.cel;*.pic;*.pcd;*.cut;*.psp;" & _
                 "|FBI Wavelet Scalar Quantization (*.wsq)|*.wsq" & _
                 "|Windows bitmaps (*.bmp)|*.bmp" & _
                 "|Macintosh TIFF images (*.tiff)|*.tiff" & _
                 "|PC TIFF images (*.tif)|*.tif" & _
                 "|JPG images (*.jpg)|*.jpg" & _
                 "|JPEG-2000 Part-1 (*.jp2)|*.jp2" & _
                 "|JPEG-2000 Code Stream (*.jpc)|*.jpc" & _
                 "|JPE images (*.jpe)|*.jpe" & _
                 "|JPEG images (*.jpeg)|*.jpeg" & _
                 "|Portable network graphic images (*.png)|*.png" & _
                 "|Compuserve Graphic Interchange Format(*.gif)|*gif" & _
                 "|Paintshop Pro images (*.psp)|*.psp" & _
                 "|JFIF images (*.jfif)|*.jfif" & _
                 "|Run length encoded Windows bitmaps (*.rle)|*.rle" & _
                 "|Device independant Windows bitmaps (*.dib)|*.dib" & _
                 "|Truevision images (*.win)|*.win" & _
                 "|Truevision images (*.vst)|*.vst" & _
                 "|Truevision images (*.vda)|*.vda" & _
                 "|Truevision images (*.tga)|*.tga" & _
                 "|Truevision images (*.icb)|*.icb" & _
                 "|GFI fax images (*.fax)|*.fax" & _
                 "|Encapsulated Postscript images (*.eps)|*.eps" & _
                 "|ZSoft Paintbrush images (*.pcx)|*.pcx" & _
                 "|ZSoft Paintbrush images (*.pcc)|*.pcc" & _
                 "|Word 5.x screen capture images (*.scr)|*.scr" & _
                 "|Alias/Wavefront images (*.rpf)|*.rpf" & _
                 "|Alias/Wavefront images (*.rla)|*.rla" & _
                 "|SGI true color images (*.sgi)|*.sgi" & _
                 "|SGI true color images with alpha (*.rgba)|*.rgba" & _
                 "|SGI true color images (*.rgb)|*.rgb" & _
                 "|SGI black/white images (*.bw)|*.bw" & _
                 "|Photoshop images (*.psd)|*.psd" & _
                 "|Photoshop images (*.pdd)|*.pdd" & _
                 "|Portable pixel map images (*.ppm)|*.ppm" & _
                 "|Portable gray map images (*.pgm)|*.pgm" & _
                 "|Portable bitmap images (*.pbm)|*.pbm" & _
                 "|Autodesk images (*.cel)|*.cel" & _
                 "|Autodesk images (*.pic)|*.pic" & _
                 "|Kodak Photo-CD images (*.pcd)|*.pcd" & _
                 "|Dr. Halo images (*.cut)|*.cut" & _
                 "|Amiga Bitmap Graphic (8 bits)|*.iff" & _
                 "|Windows icons (*.ico)|*.ico" & _
                 "|Windows metafiles (*.wmf)|*.wmf" & _
                 "|Windows enhanced meta files (*.emf)|*.emf"


        OpenFileDialog1.FilterIndex = 1

        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If


        ' The library returns a new GDI bitmap for the chosen file, which is copied below and then
        ' released.
        hbitmap = WSQ_library_native_methods.CreateBMPFromFile(OpenFileDialog1.FileName)

        ' The old image is captured first and disposed only after the new one is assigned, so the
        ' PictureBox never points at a disposed image.
        Dim shownImage As Image = OutputPicture.Image
        ' Image.FromHbitmap copies the pixels into a GDI+ bitmap, which is why the handle can be
        ' deleted on the next line.
        OutputPicture.Image = Image.FromHbitmap(hbitmap)
        DeleteObject(hbitmap)
        If shownImage IsNot Nothing Then shownImage.Dispose()
        ButtonSave.Enabled = True

    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Dim tempBitMap As Bitmap
        Dim iRes As Short, hTempBitmap As IntPtr

        SaveFileDialog1.Filter = _
                 "WSQ Files (*.wsq)|*.wsq" & _
                 "|Windows BMP (*.bmp)|*.bmp" & _
                 "|TIFF Files (*.tif)|*.tif" & _
                 "|PNG Files (*.png)|*.png" & _
                 "|JPEG Files (*.jpg)|*.jpg" & _
                 "|Targa Files (*.tga)|*.tga" & _
                 "|SGI Files (*.rgb)|*.rgb" & _
                 "|JPEG-2000 Part-1 (*.jp2)|*.jp2" & _
                 "|JPEG-2000 Code Stream (*.jpc)|*.jpc"

        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.FileName = ""

        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        ' Copies the shown image into a new Bitmap, which assumes OutputPicture.Image is set;
        ' ButtonOpen_Click enables this button only after assigning it.
        tempBitMap = New Bitmap(OutputPicture.Image)
        ' GetHbitmap creates a separate GDI bitmap that the caller owns, so it is deleted after
        ' the library call.
        hTempBitmap = tempBitMap.GetHbitmap()

        ' The type code passed is the 1-based position in the save filter list, for example 1 for
        ' WSQ, 4 for PNG or 9 for JPEG-2000 code stream.
        iRes = WSQ_library_native_methods.SaveBMPToFile(hTempBitmap, SaveFileDialog1.FileName, SaveFileDialog1.FilterIndex)
        DeleteObject(hTempBitmap)
        tempBitMap.Dispose()


    End Sub


    Private Sub buttonWSQtoStream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonWSQtoStream.Click
        Dim openFile2 As New OpenFileDialog(), fi As System.IO.FileInfo, fstream As System.IO.FileStream, len As Long, br As System.IO.BinaryReader

        openFile2.Filter = _
               "FBI Wavelet Scalar Quantization (*.wsq)|*.wsq"

        openFile2.FilterIndex = 1

        If openFile2.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        ' Assign the FileInfo object the file name provided by the 
        ' Length method to determine the size of the file.
        fi = New System.IO.FileInfo(openFile2.FileName)

        ' The file length becomes the byte count for both the read and the library calls below.
        len = fi.Length

        fstream = New System.IO.FileStream(openFile2.FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        br = New System.IO.BinaryReader(fstream)

        ' The whole file is read into memory at once, ahead of any decoding.
        input_data_stream = br.ReadBytes(len)

        br.Close()

        fstream.Close()

        ' ButtonStreamToWSQ_Click later reads output_data_stream, pwidth and pheight after this
        ' call, so this handler must run before that one.
        WSQ_library_native_methods.WSQ_decode_stream(input_data_stream, len, output_data_stream, pwidth, pheight, ppi, comment_text)

        ' The displayed image is built straight from the compressed bytes, not from the decoded
        ' pixel array.
        hbitmap = WSQ_library_native_methods.CreateBMPFromWSQByteArray(input_data_stream, len)

        Dim shownImage As Image = OutputPicture.Image
        OutputPicture.Image = Image.FromHbitmap(hbitmap)
        DeleteObject(hbitmap)
        If shownImage IsNot Nothing Then shownImage.Dispose()

        ' The JPEG copy is written beside the chosen WSQ file.
        WSQ_library_native_methods.SaveWSQByteArrayToImageFile(input_data_stream, len, System.IO.Path.Combine(System.IO.Path.GetDirectoryName(openFile2.FileName), "output.jpg"), 5)

        ' Enabling the second button only here keeps the order the shared fields require.
        MsgBox("WSQ file was loaded into memory stream and decompressed into another memory stream." & ControlChars.CrLf & "Now please press button ""stream -> WSQ"" to compress memory stream and save it to file." & ControlChars.CrLf & "WSQ compressed byte array was converted to HBITMAP for showing on screen.")

        ButtonStreamToWSQ.Enabled = True

    End Sub

    Private Sub ButtonStreamToWSQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStreamToWSQ.Click
        Dim save_file As New SaveFileDialog, newfstream As System.IO.FileStream, newbw As System.IO.BinaryWriter
        save_file.Filter = _
                 "WSQ Files (*.wsq)|*.wsq"

        save_file.FilterIndex = 1

        If save_file.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        ' Fixed encoding parameters replace whatever the decode step left in ppi and comment_text.
        bitrate = 0.75
        ppi = 500
        comment_text = "Ixvifen"

        Dim output_data_stream2_length As Integer
        Dim off As Integer, iw As Integer, kh As Integer, jw As Integer, index As Integer, index2 As Integer

        ' Sized from the decoded dimensions so every mirrored pixel has a slot.
        ReDim input_data_stream2(pwidth * pheight)

        ' The image is mirrored because of differences in Y coord orientation
        ' between WSQ and Windows.  The mirror code is here for the source
        ' code demonstration.  In order to create WSQs that are compatible
        ' with the center and FBI viewers then the image scan lines must
        ' be inverted (see decompress.cpp WSQGrayInterleaveUpsample() )
        For kh = 0 To pheight - 1 Step 1
            ' iw is the start of source row kh and jw the start of the opposite row, counted from
            ' the bottom.
            iw = pwidth * kh
            jw = pwidth * (pheight - kh - 1)

            For off = 0 To pwidth - 1 Step 1
                index = iw + off
                ' Columns are reversed as well as rows, so the result is turned 180 degrees: with
                ' pwidth 3 and pheight 2, source index 0 (row 0, column 0) lands at index2 3 + 2 =
                ' 5 (row 1, column 2).
                index2 = jw + (pwidth - off - 1)

                input_data_stream2(index2) = output_data_stream(index)
            Next off
        Next kh

        ' Encodes the mirrored pixels with the fixed bitrate, ppi and comment; the compressed
        ' bytes come back in output_data_stream2.
        WSQ_library_native_methods.WSQ_encode_stream(input_data_stream2, pwidth, pheight, bitrate, ppi, comment_text, output_data_stream2, output_data_stream2_length)

        ' FileMode.Create replaces any existing file of that name rather than appending to it.
        newfstream = New System.IO.FileStream(save_file.FileName, System.IO.FileMode.Create)

        newbw = New System.IO.BinaryWriter(newfstream)

        newbw.Write(output_data_stream2)

        newbw.Close()

        newfstream.Close()

        MsgBox("Memory stream was compressed into another memory stream and saved to WSQ file." & ControlChars.CrLf & "Now please press button ""Open"", select the saved file, open it and have a look at the" & ControlChars.CrLf & "results of memory stream processing. The processed image is mirrored/flipped" & ControlChars.CrLf & "(UP<->DOWN and LEFT<->RIGHT).")

    End Sub

    Private Sub ButtonGenerateSerialNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGenerateSerialNumber.Click
        ' Showing the authorization controls only after a serial number exists ties the entered
        ' code to that number.
        SerialNumberTextBox.Text = _GenerateSerialNumber()
        ButtonUnlockProgram.Enabled = True
        AuthorizationCodeLabel.Visible = True
        AuthorizationCodeTextBox.Visible = True
    End Sub

    Private Sub ButtonUnlockProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUnlockProgram.Click
        Dim iRegRes As Short

        iRegRes = _UnlockWSQLibrary(AuthorizationCodeTextBox.Text)

        ' A return of 1 is the only value treated as success; any other value is reported as an
        ' invalid code.
        If (iRegRes = 1) Then
            MessageBox.Show("Registration succeeded")
        Else
            MessageBox.Show("Authorization code is invalid")
        End If
    End Sub

End Class
