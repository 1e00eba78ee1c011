' Uses ImageMagick to load images, either to show them in a WPF Image control or to write a
' converted copy. The conversion reads its options from the shared settings fields filled by
' Module設定 (quality, Exif keeping, resize mode and pixel size), so those must be loaded first; the
' output format follows the target path's extension.
Imports System.Windows.Media.Imaging
Imports ImageMagick


Module Module_Magic画像

    Public Sub MagicBitmap(ByVal fileName As String, ByVal pic As System.Windows.Controls.Image)
        Try
            Using img As New MagickImage(fileName)

                Dim Stream As New System.IO.MemoryStream
                img.Write(Stream, MagickFormat.Bmp)
                ' Write leaves the position at the end; BitmapFrame reads from the current position.
                Stream.Position = 0
                ' OnLoad decodes the whole bitmap at creation, so the image does not depend on
                ' reading the stream later.
                pic.Source = BitmapFrame.Create(Stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
            End Using
        Catch ex As Exception
            ' Any read or decode failure blanks the control instead of propagating.
            pic.Source = Nothing
        End Try
    End Sub

    Public Function Magick画像ファイル作成(対象画像path As String, 作成画像path As String) As Boolean
        ' 縮小方式 sets only one dimension; the other stays 0, and an unrecognized mode leaves both 0
        ' so no resize happens.
        Dim 横幅 As Integer = 0
        Dim 縦幅 As Integer = 0
        Select Case 縮小方式
            Case "縦幅指定"
                縦幅 = ピクセル
            Case "横幅指定"
                横幅 = ピクセル
        End Select
        If Not IO.File.Exists(対象画像path) Then
            Return False
        End If
        Try
            Using mg As New MagickImage(対象画像path)

                With mg
                    ' Auto-orientation is applied only for ".jpg" sources, not ".jpeg".
                    If System.IO.Path.GetExtension(対象画像path).ToLower = ".jpg" Then
                        .AutoOrient()
                    End If
                    .Quality = 画像品質
                    If Not Exif情報継承 Then
                        .Strip()
                    End If

                    If 縮小する Then
                        If 横幅 <> 0 OrElse 縦幅 <> 0 Then
                            .Resize(CUInt(横幅), CUInt(縦幅))
                        End If
                    End If

                    ' Unlisted extensions leave .Format unchanged.
                    Select Case IO.Path.GetExtension(作成画像path).ToLower
                        Case ".jpg"
                            .Format = MagickFormat.Jpg
                        Case ".webp"
                            .Format = MagickFormat.WebP
                        Case ".gif"
                            .Format = MagickFormat.Gif
                        Case ".png"
                            .Format = MagickFormat.Png
                        Case ".svg"
                            .Format = MagickFormat.Svg
                        Case ".pdf"
                            .Format = MagickFormat.Pdf
                        Case ".heic"
                            .Format = MagickFormat.Heic
                    End Select

                    .Write(作成画像path)
                End With
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Module
