Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

' libgdiplus is not safe for drawing on several threads at once, so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads back what the generator drew: the QR payload and the colours of a bitmap.
''' </summary>
Module TestImages
    Function NewFolder() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    End Function

    Function DecodeQRCode(fileName As String) As String
        Using bitmap As New Bitmap(fileName)
            Return New ZXing.BarcodeReader().Decode(bitmap).Text
        End Using
    End Function

    ''' <summary>
    ''' Counts the pixels inside area that match the test, reading them as 32-bit ARGB.
    ''' </summary>
    Function CountPixels(bitmap As Bitmap, area As Rectangle, test As Func(Of Color, Boolean)) As Integer
        Dim data As BitmapData = bitmap.LockBits(area, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim bytes(data.Stride * area.Height - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(data.Scan0, bytes, 0, bytes.Length)
        bitmap.UnlockBits(data)
        Dim count As Integer = 0
        For y As Integer = 0 To area.Height - 1
            For x As Integer = 0 To area.Width - 1
                Dim i As Integer = y * data.Stride + x * 4
                If test(Color.FromArgb(bytes(i + 3), bytes(i + 2), bytes(i + 1), bytes(i))) Then count += 1
            Next
        Next
        Return count
    End Function

    Function IsDark(c As Color) As Boolean
        Return c.R < 100 AndAlso c.G < 100 AndAlso c.B < 100
    End Function

    Function IsRed(c As Color) As Boolean
        Return c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80
    End Function
End Module
