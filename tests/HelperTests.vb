Imports Xunit

''' <summary>
''' Module1's helpers as ListBoxFill (Is画像拡張子) and 設定load (Split2) use them.
''' </summary>
Public Class HelperTests

    ''' <summary>
    ''' Aliases like .jpeg and .tiff count, case is ignored, and a path with no extension or a
    ''' non-image one fails.
    ''' </summary>
    <Theory>
    <InlineData("a\b.jpeg", True)>
    <InlineData("b.tiff", True)>
    <InlineData("C.HEIC", True)>
    <InlineData("noext", False)>
    <InlineData("notes.txt", False)>
    Public Sub Is画像拡張子FoldsAliasesAndCase(path As String, expected As Boolean)
        Assert.Equal(expected, Is画像拡張子(path))
    End Sub

    <Fact>
    Public Sub Split2SplitsAtFirstSeparatorOnly()
        ' Only the first = splits, so values may contain =, and without one the value is empty.
        Dim sp As New Split2("出力サブフォルダ=a=b", "=")
        Assert.Equal("出力サブフォルダ", sp.前半)
        Assert.Equal("a=b", sp.後半)
        Dim none As New Split2("key", "=")
        Assert.Equal("key", none.前半)
        Assert.Equal("", none.後半)
    End Sub
End Class
