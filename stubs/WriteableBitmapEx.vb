' Stand-in for the WriteableBitmapEx library, which no registry here serves: only the two members
' that MainWindow.Button1_Click calls, BitmapFactory.ConvertToPbgra32Format and WriteableBitmap.Crop.
Imports System.Runtime.CompilerServices

Namespace System.Windows.Media.Imaging

    Public NotInheritable Class BitmapFactory

        ''' <summary>
        ''' A new WriteableBitmap of the source's pixels in Pbgra32.
        ''' </summary>
        Public Shared Function ConvertToPbgra32Format(source As BitmapSource) As WriteableBitmap
            If source.Format = PixelFormats.Pbgra32 Then Return New WriteableBitmap(source)
            Return New WriteableBitmap(New FormatConvertedBitmap(source, PixelFormats.Pbgra32, Nothing, 0))
        End Function

    End Class

    Public Module WriteableBitmapExtensions

        ''' <summary>
        ''' A new bitmap of the region's pixels. The region is clamped to the bitmap; where none of it
        ''' lies on the bitmap, the result is 1 × 1 and transparent, since a bitmap cannot be empty.
        ''' </summary>
        <Extension>
        Public Function Crop(bmp As WriteableBitmap, x As Integer, y As Integer, width As Integer, height As Integer) As WriteableBitmap
            Dim left = Math.Max(x, 0)
            Dim top = Math.Max(y, 0)
            Dim right = Math.Min(x + width, bmp.PixelWidth)
            Dim bottom = Math.Min(y + height, bmp.PixelHeight)
            If right <= left OrElse bottom <= top Then
                Return New WriteableBitmap(1, 1, bmp.DpiX, bmp.DpiY, PixelFormats.Pbgra32, Nothing)
            End If
            Return New WriteableBitmap(New CroppedBitmap(bmp, New Int32Rect(left, top, right - left, bottom - top)))
        End Function

    End Module

End Namespace
