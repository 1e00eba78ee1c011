' Shared helpers for the program: remembering and restoring the mouse cursor, testing whether a
' path has an image-like extension, launching a file through the shell, picking a folder,
' splitting text at a delimiter, and reading or writing whole text files. Only the cursor holder
' keeps state, so its 記憶 must run before 復帰. Errors become return values or message boxes instead
' of reaching callers.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms

Module Module1

    Public カーソル位置保存 As New Cカーソル位置保存
    ''' <summary>
    ''' Holds one screen point; calling 復帰 before any 記憶 moves the cursor to the default Point, the
    ''' top-left corner (0,0).
    ''' </summary>
    Class Cカーソル位置保存
        Private cursorPosition As Point
        Public Sub 記憶()
            cursorPosition = Cursor.Position
        End Sub
        Public Sub 復帰()
            Cursor.Position = cursorPosition
        End Sub
    End Class

    Public Function Is画像拡張子(path As String) As Boolean
        ' GetExtension keeps the leading dot, which Mid from position 2 drops; a path with no
        ' extension gives an empty string and False. E.g. "Photo.JPEG" lowercases to "jpeg", maps
        ' to "jpg" and returns True.
        Dim ext = Mid(System.IO.Path.GetExtension(path), 2).ToLower
        If ext = "jpeg" Then ext = "jpg"
        If ext = "tiff" Then ext = "tif"
        Select Case ext
            Case "jpg",
             "png",
             "gif",
             "tif",
             "bmp",
             "webp",
             "heic",
             "svg",
             "pdf",
             "psd",
             "ico"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Sub ProcessStart(exePath As String)
        Try
            ' UseShellExecute lets the shell open documents with their associated application, not
            ' only executables; a launch failure is shown to the user instead of thrown.
            Process.Start(New ProcessStartInfo(exePath) With {.UseShellExecute = True})
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the folder chosen in the dialog, or the passed-in folder unchanged when the user
    ''' cancels.
    ''' </summary>
    Public Function Folder参照(ByVal 最初に選択されているフォルダ As String) As String
        Dim 戻り値 As String
        Dim fbd As New FolderBrowserDialog()
        ' ダイアログボックスを説明するテキスト文を指定する
        fbd.Description = "フォルダを選択してください。"
        ' ダイアログボックスの初期選択するファルダを指定する
        fbd.SelectedPath = 最初に選択されているフォルダ
        ' 新しいフォルダの作成するボタンを表示するかを指定する（省略可能）
        ' 既定値はtrue
        fbd.ShowNewFolderButton = True
        ' ダイアログボックス表示
        If fbd.ShowDialog() = DialogResult.OK Then
            '選択されたフォルダを表示
            戻り値 = fbd.SelectedPath
        Else
            戻り値 = 最初に選択されているフォルダ
        End If
        Return 戻り値
    End Function


    ''' <summary>
    ''' Splits only at the first occurrence of the delimiter, e.g. "a=b=c" with "=" gives 前半 "a" and
    ''' 後半 "b=c"; empty text leaves both parts empty and 区切りが在った False.
    ''' </summary>
    Class Split2
        Private s0 As String = ""
        Private s1 As String = ""
        Public 区切りが在った As Boolean = False

        Public Sub New(text As String, 区切文字 As String)
            If text = "" Then
            Else
                Dim result = text.IndexOf(区切文字)
                If result >= 0 Then
                    s0 = text.Substring(0, result)
                    s1 = text.Substring(result + Len(区切文字))
                    区切りが在った = True
                Else
                    s0 = text
                    s1 = ""
                    区切りが在った = False
                End If
            End If
        End Sub

        Public Function 前半() As String
            Return s0
        End Function
        Public Function 後半() As String
            Return s1
        End Function

    End Class

    Public Function TextRead_Utf8(filepath As String) As String
        Return TextRead(filepath, Encoding.UTF8)
    End Function
    ''' <summary>
    ''' Returns the whole file content, or an empty string when reading fails, so callers cannot
    ''' tell a failed read from an empty file.
    ''' </summary>
    Public Function TextRead(filepath As String, encodin As Encoding) As String
        Dim s = ""
        Try
            ' StreamReader の新しいインスタンスを生成する
            Using cReader As New System.IO.StreamReader(filepath, encodin)
                ' ファイルの内容をすべて読み込む
                s = cReader.ReadToEnd()
            End Using
        Catch ex As Exception
            s = ""
        End Try
        Return s
    End Function

    Public Function TextWrite_Utf8(writeFilePath As String, 内容 As String) As Boolean
        Return TextWrite(writeFilePath, 内容, Encoding.UTF8)
    End Function
    Public Function TextWrite(writeFilePath As String, 内容 As String, encodin As Encoding) As Boolean
        Try
            ' False for the append argument overwrites any existing file; on failure the error is
            ' shown and False returned.
            Using sw As New System.IO.StreamWriter(writeFilePath, False, encodin)
                sw.Write(内容)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "write file error")
            Return False
        End Try
        Return True
    End Function

End Module
