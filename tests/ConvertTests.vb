Imports System.IO
Imports ImageMagick
Imports Xunit

''' <summary>
''' 変換 and 一括変換 both end in Magick画像ファイル作成, which reads the Module設定 fields.
''' </summary>
Public Class ConvertTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own temporary folder, which
    ''' Dispose deletes with its contents.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateTempSubdirectory("heicToJpg").FullName
    ''' <summary>
    ''' The sizes asserted below imply that this sample is 64 by 48 pixels.
    ''' </summary>
    Private ReadOnly sample As String = Path.Combine(AppContext.BaseDirectory, "sample.heic")

    ' Sets the fields as 設定コントロールの値を取得する does.
    Private Sub SetOptions(種別 As String, 縮小 As Boolean, 方式 As String, px As Integer, exif As Boolean)
        作成画像種別 = 種別
        画像品質 = 85
        縮小する = 縮小
        縮小方式 = 方式
        ピクセル = px
        Exif情報継承 = exif
    End Sub

    Private Function Convert(source As String, name As String) As MagickImage
        Dim output = Path.Combine(folder, name)
        ' Success is asserted before the output is opened, so a failed conversion fails the test
        ' here rather than at the MagickImage constructor.
        Assert.True(Magick画像ファイル作成(source, output))
        Return New MagickImage(output)
    End Function

    <Fact>
    Public Sub ConvertsHeicToResizedJpg()
        ' 縦幅指定 fixes the height at 24 and keeps the ratio, so the width is 64 × 24 / 48 = 32.
        SetOptions(".jpg", True, "縦幅指定", 24, False)
        Using img = Convert(sample, "sample.jpg")
            Assert.Equal(MagickFormat.Jpeg, img.Format)
            Assert.Equal(32UI, img.Width)
            Assert.Equal(24UI, img.Height)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeRules()
        ' 横幅指定 fixes the width instead, so a width of 16 gives a height of 48 × 16 / 64 = 12.
        SetOptions(".jpg", True, "横幅指定", 16, False)
        Using img = Convert(sample, "wide.jpg")
            Assert.Equal(16UI, img.Width)
            Assert.Equal(12UI, img.Height)
        End Using
        ' With 縮小する False, the pixel value is ignored and the 64 by 48 size is kept.
        SetOptions(".jpg", False, "縦幅指定", 24, False)
        Using img = Convert(sample, "kept.jpg")
            Assert.Equal(64UI, img.Width)
            Assert.Equal(48UI, img.Height)
        End Using
    End Sub

    <Fact>
    Public Sub WebpGivesWebP()
        SetOptions(".webp", False, "縦幅指定", 24, False)
        Using img = Convert(sample, "sample.webp")
            Assert.Equal(MagickFormat.WebP, img.Format)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub JpgIsTurnedUprightAndExifKeptOnlyWhenAsked(keep As Boolean)
        ' The stored pixels stay 64 by 48, but Exif orientation 6 asks for a quarter turn, so an
        ' upright result is 48 wide and 64 high.
        Dim source = Path.Combine(folder, "turned.jpg")
        Using img As New MagickImage(sample)
            Dim exif As New ExifProfile()
            exif.SetValue(ExifTag.Orientation, CUShort(6))
            img.SetProfile(exif)
            img.Orientation = Orientation.RightTop
            img.Write(source)
        End Using
        SetOptions(".jpg", False, "縦幅指定", 24, keep)
        Using img = Convert(source, "upright.jpg")
            Assert.Equal(48UI, img.Width)
            Assert.Equal(64UI, img.Height)
            ' The Exif profile survives only when Exif情報継承 is True.
            Assert.Equal(keep, img.GetExifProfile() IsNot Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub MissingOrBrokenSourceReturnsFalse()
        SetOptions(".jpg", False, "縦幅指定", 24, False)
        Dim broken = Path.Combine(folder, "broken.heic")
        File.WriteAllText(broken, "no image")
        ' A missing file and a text file named as HEIC must both give False rather than throw.
        Assert.False(Magick画像ファイル作成(Path.Combine(folder, "missing.heic"), Path.Combine(folder, "a.jpg")))
        Assert.False(Magick画像ファイル作成(broken, Path.Combine(folder, "b.jpg")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub
End Class
