Imports System.Runtime.InteropServices
''' <summary>
''' The image entry points of WSQ_library.dll. Buffers that the library hands out are copied into
''' managed arrays and released.
''' </summary>
Public Class WSQImageLibraryNativeMethods

#Region "WRAPPER FUNCTION PROTOTYPES"

    ''' <summary>
    ''' These declarations must match the DLL exports: Cdecl calling convention and strings
    ''' marshaled as ANSI. _CreateBMPFromFile and _SaveBMPToFile are Form1's.
    ''' </summary>
    <DllImport("WSQ_library.dll", EntryPoint:="_WSQ_decode_stream", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function _WSQ_decode_stream(ByVal input_data_stream() As Byte, ByVal length As Integer, ByRef output_data_stream As IntPtr, ByRef width As Integer, ByRef height As Integer, ByRef ppi As Integer, <Out()> ByRef comment_text As String) As Short
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_CreateBMPFromWSQByteArray", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function _CreateBMPFromWSQByteArray(ByVal input_data_stream() As Byte, ByVal length As Integer) As IntPtr
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_SaveWSQByteArrayToImageFile", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function _SaveWSQByteArrayToImageFile(ByVal input_data_stream() As Byte, ByVal length As Integer, ByVal lpszFileName As String, ByVal ifiletype As Short) As Short
    End Function

    <DllImport("WSQ_library.dll", EntryPoint:="_WSQ_encode_stream", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function _WSQ_encode_stream(ByVal input_data_stream() As Byte, ByVal width As Integer, ByVal height As Integer, ByVal bitrate As Double, ByVal ppi As Integer, ByVal comment_text As String, ByRef output_data_stream As IntPtr, ByRef output_length As Integer) As Short
    End Function
#End Region

    Public Function CreateBMPFromFile(ByVal lpszFileName As String) As IntPtr
        Return Form1._CreateBMPFromFile(lpszFileName)
    End Function

    Public Function SaveBMPToFile(ByVal hBitmap As IntPtr, ByVal lpszFileName As String, ByVal ifiletype As Short) As Short
        Return Form1._SaveBMPToFile(hBitmap, lpszFileName, ifiletype)
    End Function

    ''' <summary>
    ''' Decodes WSQ bytes into 8-bit gray pixels, one byte a pixel, row by row. Nothing comes back
    ''' in output_data_stream when the bytes can't be decoded.
    ''' </summary>
    Public Function WSQ_decode_stream(ByVal input_data_stream() As Byte, ByVal length As Integer, ByRef output_data_stream() As Byte, ByRef width As Integer, ByRef height As Integer, ByRef ppi As Integer, ByRef comment_text As String) As Short
        Dim pixels As IntPtr
        WSQ_decode_stream = _WSQ_decode_stream(input_data_stream, length, pixels, width, height, ppi, comment_text)
        output_data_stream = TakeBuffer(pixels, width * height)
    End Function

    Public Function CreateBMPFromWSQByteArray(ByVal input_data_stream() As Byte, ByVal length As Integer) As IntPtr
        Return _CreateBMPFromWSQByteArray(input_data_stream, length)
    End Function

    Public Function SaveWSQByteArrayToImageFile(ByVal input_data_stream() As Byte, ByVal length As Integer, ByVal lpszFileName As String, ByVal ifiletype As Short) As Short
        Return _SaveWSQByteArrayToImageFile(input_data_stream, length, lpszFileName, ifiletype)
    End Function

    Public Function WSQ_encode_stream(ByVal input_data_stream() As Byte, ByVal width As Integer, ByVal height As Integer, ByVal bitrate As Double, ByVal ppi As Integer, ByVal comment_text As String, ByRef output_data_stream() As Byte, ByRef output_length As Integer) As Short
        Dim bytes As IntPtr
        WSQ_encode_stream = _WSQ_encode_stream(input_data_stream, width, height, bitrate, ppi, comment_text, bytes, output_length)
        output_data_stream = TakeBuffer(bytes, output_length)
    End Function

    ''' <summary>
    ''' Copies a buffer that the library allocated into a managed array and frees it.
    ''' </summary>
    Private Shared Function TakeBuffer(ByVal buffer As IntPtr, ByVal length As Integer) As Byte()
        If buffer = IntPtr.Zero Then
            Return Nothing
        End If
        Dim bytes(length - 1) As Byte
        Marshal.Copy(buffer, bytes, 0, length)
        Marshal.FreeHGlobal(buffer)
        Return bytes
    End Function

End Class
