' Keeps the current conversion settings in public module fields and persists them as a named
' preset file, 設定名 plus ".utf8", in a settings folder beside the executable. Loading parses
' key=value lines into a shared dictionary and copies them into the fields; saving copies the
' fields back into that same dictionary and rewrites the whole file, so keys read earlier survive
' a save.
Imports System.Windows.Controls

Module Module設定

Private 設定dic As New Dictionary(Of String, String)

Public 設定名 As String

Public 出力サブフォルダ As String
Public 作成画像種別 As String
Public 画像品質 As Integer
Public Exif情報継承 As Boolean
Public 縮小する As Boolean
Public 縮小方式 As String
Public ピクセル As Integer
Public Const 設定folderName = "settings"
Public Function 設定foldePath() As String
    Return IO.Path.Combine(My.Application.Info.DirectoryPath, 設定folderName)
End Function

Public Sub 設定load()

    Dim path = IO.Path.Combine(設定foldePath, 設定名 & ".utf8")
    If IO.File.Exists(path) = False Then Exit Sub
    Try
        Dim text = TextRead(path, System.Text.Encoding.UTF8)
        設定dic.Clear()
        ' Each line is split at its first "=", so values may contain "="; a repeated key makes Add
        ' throw, landing in the catch with the dictionary partly filled and none of the fields
        ' set.
        For Each 行 As String In Split(text, vbCrLf)
            If 行 = "" Then Continue For
            Dim sp As New Split2(行, "=")
            設定dic.Add(sp.前半, sp.後半)
        Next
        出力サブフォルダ = Get設定dic("出力サブフォルダ")
        作成画像種別 = Get設定dic("作成画像種別")
        画像品質 = CInt(Val(Get設定dic("画像品質")))
        縮小する = ToBool(Get設定dic("縮小する"))
        ピクセル = CInt(Val(Get設定dic("ピクセル")))
        縮小方式 = Get設定dic("縮小方式")
        Exif情報継承 = ToBool(Get設定dic("Exif情報継承"))
    Catch ex As Exception
        MsgBox("設定load error:" & ex.Message)
    End Try
End Sub
Private Function Get設定dic(keyName As String) As String
    If 設定dic.ContainsKey(keyName) Then
        Return 設定dic(keyName)
    Else
        Return ""
    End If
End Function

Public Sub 設定保存()
    設定dic("出力サブフォルダ") = 出力サブフォルダ
    設定dic("作成画像種別") = 作成画像種別
    設定dic("縮小方式") = 縮小方式
    設定dic("画像品質") = 画像品質.ToString
    設定dic("ピクセル") = ピクセル.ToString
    設定dic("縮小する") = 縮小する.ToString
    設定dic("Exif情報継承") = Exif情報継承.ToString

    Dim sb As New Text.StringBuilder
    For Each i In 設定dic
        sb.Append(i.Key & "=" & i.Value & vbCrLf)
    Next
    Dim folderPath = 設定foldePath()
    If IO.Directory.Exists(folderPath) = False Then
        IO.Directory.CreateDirectory(folderPath)
    End If

    Dim path = IO.Path.Combine(folderPath, 設定名 & ".utf8")
    TextWrite(path, sb.ToString, System.Text.Encoding.UTF8)

End Sub
''' <summary>
''' Only "true" in any letter case counts, matching the "True" that Boolean.ToString writes in 設定保存;
''' anything else, including a missing key, is False.
''' </summary>
Private Function ToBool(s As String) As Boolean
    If s.ToLower = "true" Then
        Return True
    Else
        Return False
    End If
End Function

Public Sub 設定comboList(cb As ComboBox)
    Dim folderPath = 設定foldePath()
    ' Until the first save creates the settings folder there are no presets to list.
    If IO.Directory.Exists(folderPath) = False Then Exit Sub
    Dim files = IO.Directory.GetFiles(folderPath, "*.utf8")
    cb.Items.Clear()
    For Each f As String In files
        cb.Items.Add(IO.Path.GetFileNameWithoutExtension(f))
    Next
End Sub


End Module
