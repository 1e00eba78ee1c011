' Drives a WPF window that lists the image files of a source folder, previews the selected one,
' and converts either that one file or the whole list into another image type in an output folder.
' Control values are restored from My.Settings on load and written back on close. Before any
' refresh or conversion they are copied into fields, and the listing and conversion code reads
' those fields, not the controls. ListBoxFill adds each entry to listBox.Items and FilesList in
' the same step, and selection, preview and batch conversion all rely on that shared order. Batch
' conversion runs 裏実行 on a worker thread and sends progress back to the progress bar through
' Progress(Of Integer), while opacity dims or hides controls that do not apply to the current
' choices.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class MainWindow

    ''' <summary>
    ''' Source folder as last read from its combo box; listed entries are relative to it and are
    ''' joined back with Path.Combine for preview, conversion and opening.
    ''' </summary>
    Dim 対象フォルダ As String
    Dim 出力フォルダ As String
    ''' <summary>
    ''' Output folder plus the optional output subfolder, set by 実際の出力フォルダ準備; every created or
    ''' copied file is written under it.
    ''' </summary>
    Dim 実際の出力フォルダ As String
    Dim サブフォルダも対象 As Boolean = False
    ''' <summary>
    ''' Search pattern for the listing. Empty means "*.*" followed by an extension test; any other
    ''' value goes to GetFiles and all its matches are listed.
    ''' </summary>
    Dim 対象画像種別 As String = ""

    ''' <summary>
    ''' Relative paths in the same order as listBox.Items, so a ListBox index is also an index into
    ''' this list.
    ''' </summary>
    Dim FilesList As New List(Of String)
    Dim Listファイル数 As Integer
    ''' <summary>
    ''' Relative path of the selected entry, used by the title, single-file conversion and
    ''' double-click opening.
    ''' </summary>
    Dim 選択表示file As String = ""
    ''' <summary>
    ''' Combo text at the moment a folder drop-down opened, passed to Folder参照 if the user closes it
    ''' on the empty first item.
    ''' </summary>
    Dim DropDown時textSave As String
    ''' <summary>
    ''' Set by typing in the source combo; the list is refilled later, on the next mouse entry into
    ''' the list, grid or border.
    ''' </summary>
    Dim 対象フォルダ入力あり As Boolean = False

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        進捗棒.Opacity = 0
        ' Controls are restored first so that the field copy and the list fill below see the saved
        ' values.
        LoadSettings()
        コントロールの値を取得する()
        ListBox更新()
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        SetSettings()
        ' Without Save, the values just put into My.Settings by SetSettings would not persist to
        ' the next run.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Restores ten settings-backed controls, then re-applies dimming so opacity matches the
    ''' restored values; the subfolder checkbox and the pattern combo are not restored here.
    ''' </summary>
    Private Sub LoadSettings()
        comboBox_対象フォルダ.Text = My.Settings.対象フォルダ
        comboBox_出力フォルダ.Text = My.Settings.出力フォルダ
        comboBox_作成画像種別.Text = My.Settings.作成画像種別
        comboBox_画像品質.Text = My.Settings.画像品質
        checkBox_縮小する.IsChecked = My.Settings.縮小する
        comboBoxピクセル.Text = My.Settings.ピクセル
        comboBox縮小方式.Text = My.Settings.縮小方式
        checkBox_Exif情報継承.IsChecked = My.Settings.Exif情報継承
        textBox_出力サブフォルダ.Text = My.Settings.出力サブフォルダ
        comboBox設定名.Text = My.Settings.設定名

        透過度表現C()
        透過度表現A()
    End Sub

    ''' <summary>
    ''' Writes the same ten control values back, so the next LoadSettings restores exactly what was
    ''' on screen at close.
    ''' </summary>
    Private Sub SetSettings()
        My.Settings.対象フォルダ = comboBox_対象フォルダ.Text
        My.Settings.出力フォルダ = comboBox_出力フォルダ.Text
        My.Settings.作成画像種別 = comboBox_作成画像種別.Text
        My.Settings.画像品質 = comboBox_画像品質.Text
        My.Settings.縮小する = checkBox_縮小する.IsChecked
        My.Settings.ピクセル = comboBoxピクセル.Text
        My.Settings.縮小方式 = comboBox縮小方式.Text
        My.Settings.Exif情報継承 = checkBox_Exif情報継承.IsChecked
        My.Settings.出力サブフォルダ = textBox_出力サブフォルダ.Text
        My.Settings.設定名 = comboBox設定名.Text
    End Sub

    ''' <summary>
    ''' When folder is empty or missing nothing changes, so the previous list and title stay. It
    ''' relies on サブフォルダも対象 and 対象画像種別 being set already, because GetFilesWithoutHiddenAttribute
    ''' reads them.
    ''' </summary>
    Public Sub ListBoxFill(folder As String)
        If folder <> "" AndAlso Directory.Exists(folder) Then
            ' Mid is 1-based, so the +2 skips the separator and lands on the first character of
            ' the relative name. For example, folder "C:\a" (length 4) and file "C:\a\x.heic" give
            ' Mid(file, 6) = "x.heic". A trailing separator, as in the drive root "C:\", is trimmed
            ' first.
            Dim folderPathLen As Integer = folder.TrimEnd("\"c, "/"c).Length + 2
            Dim files As List(Of String) = GetFilesWithoutHiddenAttribute(folder)
            With listBox
                .Items.Clear()
                ' A new list, so a running 一括変換 keeps enumerating the one it started with.
                FilesList = New List(Of String)
                For Each file As String In files
                    Dim relativePath As String = Mid(file, folderPathLen)
                    ' With an explicit pattern GetFiles has already filtered, so every file is
                    ' kept; with the empty pattern everything was fetched and only names passing
                    ' Is画像拡張子 remain.
                    If 対象画像種別 <> "" OrElse Is画像拡張子(Path.GetExtension(relativePath)) Then
                        .Items.Add(relativePath)
                        FilesList.Add(relativePath)
                    End If
                Next
            End With
            Listファイル数 = files.Count
            Title表示()
        End If
    End Sub

    ''' <summary>
    ''' For example "12 files ❚ sub\x.jpg"; the part after the bar stays empty until something is
    ''' selected.
    ''' </summary>
    Private Sub Title表示()
        Title = Listファイル数 & " files" & " ❚ " & 選択表示file
    End Sub

    Private Sub ListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listBox.SelectionChanged
        ' Items.Clear in ListBoxFill raises this event with no selection; these two checks turn
        ' that into a no-op.
        If FilesList.Count = 0 Then Exit Sub

        Dim selectedIndex As Integer = listBox.SelectedIndex
        If selectedIndex < 0 Then Exit Sub

        選択表示file = FilesList(selectedIndex)
        Title表示()

        ' Relative entries, including any subfolder part, rejoin the source folder here.
        Dim 選択画像path As String = Path.Combine(対象フォルダ, 選択表示file)
        画像表示(選択画像path)
    End Sub

    ''' <summary>
    ''' Empty paths are ignored; the wait cursor covers MagicBitmap, and the shown path is recorded
    ''' on the image as its DataContext.
    ''' </summary>
    Private Sub 画像表示(表示画像path As String)
        If 表示画像path = "" Then Exit Sub

        Me.Cursor = Cursors.Wait
        MagicBitmap(表示画像path, image)
        image.DataContext = 表示画像path
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub CheckBox_縮小する_Checked(sender As Object, e As RoutedEventArgs) Handles checkBox_縮小する.Checked
        縮小関連表示()
    End Sub

    Private Sub CheckBox_縮小する_Unchecked(sender As Object, e As RoutedEventArgs) Handles checkBox_縮小する.Unchecked
        縮小関連表示()
    End Sub

    ''' <summary>
    ''' Opacity 0 hides the pixel and mode controls while shrinking is off, but they keep their
    ''' layout space; an IsChecked of Nothing counts as unchecked.
    ''' </summary>
    Private Sub 縮小関連表示()
        Dim opa As Integer = 0
        If checkBox_縮小する.IsChecked Then opa = 1
        comboBoxピクセル.Opacity = opa
        labelピクセルの.Opacity = opa
        comboBox縮小方式.Opacity = opa
    End Sub

    Private Sub TextBlock_対象フォルダ_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles TextBlock_対象フォルダ.PreviewMouseDown
        ProcessStart(comboBox_対象フォルダ.Text)
    End Sub

    Private Sub TextBlock_出力フォルダ_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles TextBlock_出力フォルダ.PreviewMouseDown
        ProcessStart(comboBox_出力フォルダ.Text)
    End Sub

    Private Sub comboBox_作成画像種別_DropDownClosed(sender As Object, e As EventArgs) Handles comboBox_作成画像種別.DropDownClosed
        ' The default 85 is filled in only when the quality box is blank, so picking a type never
        ' overwrites a typed quality.
        If comboBox_画像品質.Text = "" Then comboBox_画像品質.Text = "85"
        画像種別関連表示()
    End Sub

    ''' <summary>
    ''' Quality and Exif controls are shown at full opacity only for the exact texts ".jpg" and
    ''' ".webp"; every other type dims them to 0.5.
    ''' </summary>
    Private Sub 画像種別関連表示()
        Dim opa As Single = 0.5
        Select Case comboBox_作成画像種別.Text
            Case ".jpg", ".webp"
                opa = 1
        End Select
        label画像品質.Opacity = opa
        comboBox_画像品質.Opacity = opa
        checkBox_Exif情報継承.Opacity = opa
    End Sub

    ''' <summary>
    ''' C re-dims the output-side controls (shrinking and image type); A re-dims the source-side
    ''' ones (subfolder checkbox and pattern combo).
    ''' </summary>
    Private Sub 透過度表現C()
        縮小関連表示()
        画像種別関連表示()
    End Sub

    Private Sub 透過度表現A()
        checkBox_サブフォルダも対象の透過度指定()
        comboBox対象画像種別の透過度指定()
    End Sub

    ''' <summary>
    ''' Unchecked dims to 0.3; hovering raises it to 1, and the next 透過度表現A call puts it back.
    ''' </summary>
    Private Sub checkBox_サブフォルダも対象の透過度指定()
        Dim opa As Single
        If checkBox_サブフォルダも対象.IsChecked Then
            opa = 1
        Else
            opa = 0.3
        End If
        checkBox_サブフォルダも対象.Opacity = opa
    End Sub

    ''' <summary>
    ''' An empty pattern, meaning the extension test in ListBoxFill, dims the combo to 0.3.
    ''' </summary>
    Private Sub comboBox対象画像種別の透過度指定()
        Dim opa As Single
        Select Case comboBox_対象画像種別.Text
            Case ""
                opa = 0.3
            Case Else
                opa = 1
        End Select
        comboBox_対象画像種別.Opacity = opa
    End Sub

    Private Sub ComboBox_対象フォルダ_DropDownOpened(sender As Object, e As EventArgs) Handles comboBox_対象フォルダ.DropDownOpened
        CombBox_FolderList(comboBox_対象フォルダ)
    End Sub

    ''' <summary>
    ''' WhenComboBoxClosed runs first because it may replace empty text through Folder参照; the list
    ''' is then rebuilt from the resulting text.
    ''' </summary>
    Private Sub ComboBox_対象フォルダ_DropDownClosed(sender As Object, e As EventArgs) Handles comboBox_対象フォルダ.DropDownClosed
        WhenComboBoxClosed(sender)
        ListBox更新()
    End Sub

    ''' <summary>
    ''' Copies only the three source-side controls into fields, which is all ListBoxFill needs,
    ''' unlike コントロールの値を取得する.
    ''' </summary>
    Private Sub ListBox更新()
        対象フォルダ = comboBox_対象フォルダ.Text
        サブフォルダも対象 = checkBox_サブフォルダも対象.IsChecked
        対象画像種別 = comboBox_対象画像種別.Text
        ListBoxFill(対象フォルダ)

        ' Selecting index 0 raises SelectionChanged, which previews the first file.
        If listBox.Items.Count > 0 Then
            listBox.SelectedIndex = 0
        End If
    End Sub

    Private Sub ComboBox_出力フォルダ_DropDownOpened(sender As Object, e As EventArgs) Handles comboBox_出力フォルダ.DropDownOpened
        CombBox_FolderList(comboBox_出力フォルダ)
    End Sub

    Private Sub ComboBox_出力フォルダ_DropDownClosed(sender As Object, e As EventArgs) Handles comboBox_出力フォルダ.DropDownClosed
        WhenComboBoxClosed(sender)
    End Sub

    ''' <summary>
    ''' Choosing the empty first item clears the text, so folder browsing starts from the text the
    ''' combo had when it opened. 復帰 pairs with the 記憶 call in CombBox_FolderList.
    ''' </summary>
    Private Sub WhenComboBoxClosed(cb As ComboBox)
        If cb.Text = "" Then cb.Text = Folder参照(DropDown時textSave)
        カーソル位置保存.復帰()
    End Sub

    ''' <summary>
    ''' Rebuilds the drop-down as a navigation list. For "C:\a\b" the items are "", "C:\", "C:\a",
    ''' "C:\a\b", then the visible subfolders of "C:\a\b". Empty text builds no list and goes
    ''' straight to Folder参照.
    ''' </summary>
    Public Sub CombBox_FolderList(cb As ComboBox)
        カーソル位置保存.記憶()
        Dim targetFolder As String = cb.Text
        DropDown時textSave = targetFolder

        If targetFolder = "" Then
            cb.Text = Folder参照("")
            Exit Sub
        End If

        Dim pDir As String = Path.GetDirectoryName(targetFolder)
        Dim folderList As List(Of String) = GetVisibleDirectories(targetFolder)

        Dim pDirList As New List(Of String)
        ' GetDirectoryName returns Nothing at a root, and VB compares Nothing equal to "", which
        ' ends the loop. For "C:\a\b" it collects "C:\a" then "C:\", innermost first, hence the
        ' reverse loop below.
        Do Until pDir = ""
            pDirList.Add(pDir)
            pDir = Path.GetDirectoryName(pDir)
        Loop

        With cb
            .Items.Clear()
            ' The empty first item is the only route to Folder参照 from WhenComboBoxClosed once text
            ' is present.
            .Items.Add("")
            For n As Integer = pDirList.Count - 1 To 0 Step -1
                .Items.Add(pDirList(n))
            Next
            .Items.Add(targetFolder)
            For Each folder As String In folderList
                .Items.Add(folder)
            Next
            ' Text and selection are set again after the rebuild so the combo keeps showing and
            ' highlighting the current folder.
            .Text = targetFolder
            .SelectedItem = targetFolder
        End With
    End Sub

    ''' <summary>
    ''' Full paths of the immediate subfolders whose Hidden flag is clear.
    ''' </summary>
    Public Function GetVisibleDirectories(directoryPath As String) As List(Of String)
        Dim visibleDirectoryList As New List(Of String)
        Dim directoryInfo As New DirectoryInfo(directoryPath)
        ' A typed path that does not exist has no subfolders to list.
        If Not directoryInfo.Exists Then Return visibleDirectoryList
        Dim allDirectories As DirectoryInfo() = directoryInfo.GetDirectories()

        For Each dirInfo As DirectoryInfo In allDirectories
            ' ディレクトリが非表示でないかをチェック
            If (dirInfo.Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden Then
                visibleDirectoryList.Add(dirInfo.FullName)
            End If
        Next

        Return visibleDirectoryList
    End Function

    ''' <summary>
    ''' Depth comes from サブフォルダも対象 and the pattern from 対象画像種別. Only each file's own Hidden flag is
    ''' tested, so in subfolder mode files inside hidden folders are still returned. Results are
    ''' full paths.
    ''' </summary>
    Public Function GetFilesWithoutHiddenAttribute(directoryPath As String) As List(Of String)
        Dim searchScope = If(サブフォルダも対象,
            SearchOption.AllDirectories, ' サブディレクトリも含む
            SearchOption.TopDirectoryOnly ' 指定されたディレクトリのみ
        )
        Dim directoryInfo As New DirectoryInfo(directoryPath)
        Dim pattern As String = 対象画像種別
        If pattern = "" Then pattern = "*.*"

        ' 非表示でないファイルのみを取得
        Dim visibleFiles As IEnumerable(Of FileInfo) = directoryInfo.GetFiles(pattern, searchScope).Where(Function([file]) (([file].Attributes And FileAttributes.Hidden) = 0))
        Return visibleFiles.Select(Function([file]) [file].FullName).ToList()
    End Function

    ''' <summary>
    ''' Space becomes Down and Shift+Space becomes Up: a synthesized KeyDown goes through
    ''' InputManager so the ListBox moves its selection as with an arrow key, and Handled stops the
    ''' original Space.
    ''' </summary>
    Private Sub ListBox_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles listBox.PreviewKeyDown
        Select Case e.Key
            Case Key.Space
                e.Handled = True
                Dim newKey As Key = If((Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift, Key.Up, Key.Down)
                Dim e2 As KeyEventArgs = New KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual(CType(sender, Visual)), 0, newKey) With {
                    .RoutedEvent = Keyboard.KeyDownEvent
                }
                InputManager.Current.ProcessInput(e2)
        End Select
    End Sub

    ''' <summary>
    ''' Wraps around: with 5 items, index 4 becomes 5 and then 0; no selection (-1) becomes 0. It
    ''' also focuses the list and scrolls the new item into view.
    ''' </summary>
    Private Sub ListBox次選択()
        listBox.Focus()
        Dim index As Integer = listBox.SelectedIndex
        index += 1
        If index = listBox.Items.Count Then index = 0
        listBox.SelectedIndex = index
        listBox.ScrollIntoView(listBox.SelectedItem)
    End Sub

    ''' <summary>
    ''' Index 0 becomes -1 and then the last index; unlike ListBox次選択 it neither focuses nor
    ''' scrolls.
    ''' </summary>
    Private Sub ListBox前選択()
        Dim index As Integer = listBox.SelectedIndex
        index -= 1
        If index < 0 Then index = listBox.Items.Count - 1
        listBox.SelectedIndex = index
    End Sub

    Private Sub Button_変換_Click(sender As Object, e As RoutedEventArgs) Handles button_変換.Click
        変換()
    End Sub

    ''' <summary>
    ''' Converts only the selected file, and the output name drops its relative folder: "sub\x.heic"
    ''' with ".jpg" becomes x.jpg directly under 実際の出力フォルダ.
    ''' </summary>
    Private Sub 変換()
        コントロールの値を取得する()
        ' Fields were refreshed just above, so the checks see the current control text.
        If Not 入力確認() Then Exit Sub

        Me.Cursor = Cursors.Wait
        実際の出力フォルダ準備()
        Dim 作成画像path As String = Get作成画像path(Path.GetFileName(選択表示file))
        Magick画像ファイル作成(Path.Combine(対象フォルダ, 選択表示file), 作成画像path)
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' The source must exist, but the output only has to be non-empty, since 実際の出力フォルダ準備 creates
    ''' it. Focus moves to the failing combo and no message is shown.
    ''' </summary>
    Private Function 入力確認() As Boolean
        If 対象フォルダ = "" OrElse Not Directory.Exists(対象フォルダ) Then
            comboBox_対象フォルダ.Focus()
            Return False
        End If
        If 出力フォルダ = "" Then
            comboBox_出力フォルダ.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' CreateDirectory also makes missing parents, e.g. "D:\out" plus "small" gives "D:\out\small".
    ''' </summary>
    Private Sub 実際の出力フォルダ準備()
        Dim folder As String
        folder = 出力フォルダ
        If 出力サブフォルダ <> "" Then
            folder = Path.Combine(出力フォルダ, 出力サブフォルダ)
        End If
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        実際の出力フォルダ = folder
    End Sub

    ''' <summary>
    ''' For example "sub\x.heic" with ".webp" gives 実際の出力フォルダ\sub\x.webp; relative folders are kept,
    ''' so batch runs need them created first.
    ''' </summary>
    Private Function Get作成画像path(対象画像file As String) As String
        Return Path.ChangeExtension(Path.Combine(実際の出力フォルダ, 対象画像file), 作成画像種別)
    End Function

    Private Sub Button_一括変換_Click(sender As Object, e As RoutedEventArgs) Handles button_一括変換.Click
        一括変換()
    End Sub

    ''' <summary>
    ''' Async Sub started from the click; the Progress object is created on the UI thread, so its
    ''' callback runs there while the worker converts.
    ''' </summary>
    Private Async Sub 一括変換()
        コントロールの値を取得する()
        If Not 入力確認() Then Exit Sub

        進捗棒.Opacity = 1
        進捗棒.Value = 0

        Me.Cursor = Cursors.Wait
        実際の出力フォルダ準備()

        ' Output subfolders must exist before 裏実行 writes files whose relative paths contain folder
        ' parts.
        If サブフォルダも対象 Then 出力Subフォルダ作成()

        Dim progress = New Progress(Of Integer)(AddressOf 進捗棒を更新する)
        ' 裏実行 runs on a worker thread and reads FilesList and the folder fields directly. A refill
        ' during a run makes a new FilesList, so the run keeps its own list; changing the folder
        ' fields still changes where it reads and writes.
        Await Task.Run(Function() 裏実行(progress))
        ' Runs after the Await resumes on the UI thread, once every file has been processed.
        Me.Cursor = Cursors.Arrow

        進捗棒.Opacity = 0.2
    End Sub

    ''' <summary>
    ''' Recreates the whole source folder tree under the output folder; CreateDirectory does nothing
    ''' for folders that already exist.
    ''' </summary>
    Private Sub 出力Subフォルダ作成()
        Dim subFolders = Directory.GetDirectories(対象フォルダ, "*.*", SearchOption.AllDirectories)
        If subFolders.Length = 0 Then Exit Sub

        For Each subFolder As String In subFolders
            ' Maps each source subfolder onto the output folder by swapping the source prefix in
            ' its path, less any trailing separator, as ListBoxFill does.
            Dim newFolderPath As String = Replace(subFolder, 対象フォルダ.TrimEnd("\"c, "/"c), 実際の出力フォルダ)
            ' For example "C:\in\a\b" with source "C:\in" and output "D:\out" becomes
            ' "D:\out\a\b".
            Directory.CreateDirectory(newFolderPath)
        Next
    End Sub

    ''' <summary>
    ''' 100 is split evenly across the files: with 3 files it reports 33.3, 66.7 and 100, converted
    ''' to the Integers 33, 67 and 100. With no files the increment is infinite, but the loop never
    ''' runs.
    ''' </summary>
    Private Function 裏実行(progress As System.IProgress(Of Integer)) As String
        Dim increment As Single = 100 / FilesList.Count
        Dim percent As Single = 0
        For Each file As String In FilesList
            Dim 対象画像path As String = Path.Combine(対象フォルダ, file)
            Dim 作成画像path As String = Get作成画像path(file)

            ' A False result sends the file to the copy fallback; the loop continues with the next
            ' file either way.
            If Not Magick画像ファイル作成(対象画像path, 作成画像path) Then
                エラー時にファイルコピー(対象画像path, file)
            End If

            percent += increment
            progress.Report(percent)
        Next

        Return ""
    End Function

    ''' <summary>
    ''' fileName may contain a subfolder part; in subfolder mode that folder exists because of
    ''' 出力Subフォルダ作成. The copy keeps its original extension.
    ''' </summary>
    Private Sub エラー時にファイルコピー(対象画像path As String, fileName As String)
        ' The copy happens only for the "*.*" pattern, so files that fail to convert are carried
        ' over unchanged. A copy left by an earlier run is overwritten.
        If 対象画像種別 = "*.*" Then
            Dim outPath As String = Path.Combine(実際の出力フォルダ, fileName)
            File.Copy(対象画像path, outPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Called on the UI thread through the Progress created in 一括変換.
    ''' </summary>
    Private Sub 進捗棒を更新する(percent As Integer)
        進捗棒.Value = percent
    End Sub

    Private Sub Button_一括変換_MouseEnter(sender As Object, e As MouseEventArgs) Handles button_一括変換.MouseEnter
        ' After a finished run, hovering fades the bar further; the next run resets Value to 0.
        If 進捗棒.Value > 99 Then 進捗棒.Opacity = 0.1
    End Sub

    Private Sub button_設定保存_Click(sender As Object, e As RoutedEventArgs) Handles button_設定保存.Click
        設定コントロールの値を取得する()
        設定保存()
    End Sub

    Private Sub コントロールの値を取得する()
        対象フォルダ = comboBox_対象フォルダ.Text
        出力フォルダ = comboBox_出力フォルダ.Text
        サブフォルダも対象 = checkBox_サブフォルダも対象.IsChecked
        対象画像種別 = comboBox_対象画像種別.Text

        設定コントロールの値を取得する()
    End Sub

    ''' <summary>
    ''' Val reads the leading number: "85" gives 85, "85%" gives 85, and text with no leading digits
    ''' gives 0.
    ''' </summary>
    Private Sub 設定コントロールの値を取得する()
        設定名 = comboBox設定名.Text
        出力サブフォルダ = textBox_出力サブフォルダ.Text
        作成画像種別 = comboBox_作成画像種別.Text
        画像品質 = Val(comboBox_画像品質.Text)
        Exif情報継承 = checkBox_Exif情報継承.IsChecked
        縮小する = checkBox_縮小する.IsChecked
        縮小方式 = comboBox縮小方式.Text
        ピクセル = Val(comboBoxピクセル.Text)
    End Sub

    ''' <summary>
    ''' Reverse of 設定コントロールの値を取得する; 透過度表現C then matches the dimming to the loaded values.
    ''' </summary>
    Private Sub 設定コントロールに設定する()
        comboBox設定名.Text = 設定名
        textBox_出力サブフォルダ.Text = 出力サブフォルダ
        comboBox_作成画像種別.Text = 作成画像種別
        comboBox_画像品質.Text = 画像品質
        checkBox_Exif情報継承.IsChecked = Exif情報継承
        checkBox_縮小する.IsChecked = 縮小する
        comboBox縮小方式.Text = 縮小方式
        comboBoxピクセル.Text = ピクセル
        透過度表現C()
    End Sub

    Private Sub TextBlock_設定名_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles TextBlock_設定名.MouseDown
        ProcessStart(設定foldePath())
    End Sub

    Private Sub comboBox設定名_DropDownOpened(sender As Object, e As EventArgs) Handles comboBox設定名.DropDownOpened
        設定comboList(comboBox設定名)
    End Sub

    ''' <summary>
    ''' 設定名 is taken before 設定load, and the loaded values are then pushed into the controls.
    ''' </summary>
    Private Sub comboBox設定名_DropDownClosed(sender As Object, e As EventArgs) Handles comboBox設定名.DropDownClosed
        設定名 = comboBox設定名.Text
        設定load()
        設定コントロールに設定する()
    End Sub

    Private Sub comboBox設定名_KeyDown(sender As Object, e As KeyEventArgs) Handles comboBox設定名.KeyDown '設定名を手入力した場合
        button_設定保存.Opacity = 1
    End Sub

    ''' <summary>
    ''' Creates the output folder when it is missing so that it can be opened.
    ''' </summary>
    Private Sub TextBlock_出力サブフォルダ_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles TextBlock_出力サブフォルダ.MouseDown
        コントロールの値を取得する()
        If Not 入力確認() Then Exit Sub

        実際の出力フォルダ準備()
        ProcessStart(実際の出力フォルダ)
    End Sub

    ''' <summary>
    ''' A dropped folder becomes the source. For a file, its folder becomes the source and the entry
    ''' equal to its bare name is selected; only top-level entries can match, so otherwise the first
    ''' entry stays selected.
    ''' </summary>
    Private Sub ドラッグドロップfile(e As System.Windows.DragEventArgs)
        Dim droppedFile = GetDragDropFile(e)
        If Directory.Exists(droppedFile) Then ' フォルダの場合
            comboBox_対象フォルダ.Text = droppedFile
            ListBox更新()
        Else
            comboBox_対象フォルダ.Text = Path.GetDirectoryName(droppedFile)
            ListBox更新()
            listBox.SelectedItem = Path.GetFileName(droppedFile)
        End If
    End Sub
    ''' <summary>
    ''' Only folders are accepted; anything else resets the combo text to the current field value.
    ''' </summary>
    Private Sub ドラッグドロップ出力フォルダ(e As System.Windows.DragEventArgs)
        Dim droppedFile = GetDragDropFile(e)
        If Directory.Exists(droppedFile) Then 出力フォルダ = droppedFile
        comboBox_出力フォルダ.Text = 出力フォルダ
    End Sub

    Private Sub FileDragOver(e As System.Windows.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            'ファイルがドラッグされている場合
            If Is画像拡張子(GetDragDropFile(e)) Then
                e.Effects = DragDropEffects.Link
            Else
                e.Effects = DragDropEffects.None
            End If

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts any dropped path, file or folder, since ドラッグドロップfile handles both.
    ''' </summary>
    Private Sub FileOrFolderDragOver(e As System.Windows.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effects = DragDropEffects.Link
        Else
            e.Effects = DragDropEffects.None
        End If
        e.Handled = True
    End Sub

    Private Sub FolderDragOver(e As System.Windows.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Directory.Exists(GetDragDropFile(e)) Then
            e.Effects = DragDropEffects.Link
        Else
            e.Effects = DragDropEffects.None
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only the first dropped path is used. It expects FileDrop data to be present, which the
    ''' drag-over handlers check.
    ''' </summary>
    Public Function GetDragDropFile(e As System.Windows.DragEventArgs) As String
        Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        If files.Length > 0 Then
            Return files(0)
        Else
            Return ""
        End If
    End Function

    Private Sub comboBox_出力フォルダ_PreviewDragOver(sender As Object, e As DragEventArgs) Handles comboBox_出力フォルダ.PreviewDragOver
        FolderDragOver(e)
    End Sub
    Private Sub comboBox_出力フォルダ_PreviewDrop(sender As Object, e As DragEventArgs) Handles comboBox_出力フォルダ.PreviewDrop
        ドラッグドロップ出力フォルダ(e)
    End Sub

    Private Sub comboBox_対象フォルダ_PreviewDragOver(sender As Object, e As DragEventArgs) Handles comboBox_対象フォルダ.PreviewDragOver
        FolderDragOver(e)
    End Sub
    Private Sub comboBox_対象フォルダ_PreviewDrop(sender As Object, e As DragEventArgs) Handles comboBox_対象フォルダ.PreviewDrop
        ドラッグドロップfile(e)
    End Sub

    Private Sub listBox_PreviewDragOver(sender As Object, e As DragEventArgs) Handles listBox.PreviewDragOver
        FileOrFolderDragOver(e)
    End Sub
    Private Sub listBox_PreviewDrop(sender As Object, e As DragEventArgs) Handles listBox.PreviewDrop
        ドラッグドロップfile(e)
    End Sub

    Private Sub Border_PreviewDragOver(sender As Object, e As DragEventArgs)
        FileOrFolderDragOver(e)
    End Sub
    Private Sub Border_PreviewDrop(sender As Object, e As DragEventArgs)
        ドラッグドロップfile(e)
    End Sub

    Private Sub button_説明書_Click(sender As Object, e As RoutedEventArgs) Handles button_説明書.Click
        ' The manual is expected under a doc folder next to the application.
        ProcessStart(My.Application.Info.DirectoryPath & "\doc\index.html")
    End Sub

    ''' <summary>
    ''' Only sets a flag; the refill is deferred until the mouse enters the list, grid or border.
    ''' </summary>
    Private Sub comboBox_対象フォルダ_KeyUp(sender As Object, e As KeyEventArgs) Handles comboBox_対象フォルダ.KeyUp
        対象フォルダ入力あり = True
    End Sub

    ''' <summary>
    ''' The flag is cleared before the refill, so each round of typing causes one refill.
    ''' </summary>
    Private Sub 対象フォルダ入力あった時の処理()
        If 対象フォルダ入力あり Then
            対象フォルダ入力あり = False
            ListBox更新()
        End If
    End Sub

    Private Sub listBox_MouseEnter(sender As Object, e As MouseEventArgs) Handles listBox.MouseEnter
        対象フォルダ入力あった時の処理()
        透過度表現A()
    End Sub
    Private Sub Grid_MouseEnter(sender As Object, e As MouseEventArgs)
        対象フォルダ入力あった時の処理()
    End Sub
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        対象フォルダ入力あった時の処理()
        透過度表現A()
    End Sub

    Private Sub 進捗棒_MouseEnter(sender As Object, e As MouseEventArgs) Handles 進捗棒.MouseEnter
        透過度表現A()
    End Sub


    Private Sub comboBox対象画像種別_MouseEnter(sender As Object, e As MouseEventArgs) Handles comboBox_対象画像種別.MouseEnter
        comboBox_対象画像種別.Opacity = 1
    End Sub
    Private Sub checkBox_サブフォルダも対象_MouseEnter(sender As Object, e As MouseEventArgs) Handles checkBox_サブフォルダも対象.MouseEnter
        checkBox_サブフォルダも対象.Opacity = 1
    End Sub

    Private Sub checkBox_サブフォルダも対象_Checked(sender As Object, e As RoutedEventArgs) Handles checkBox_サブフォルダも対象.Checked
        ListBox更新()
    End Sub
    Private Sub checkBox_サブフォルダも対象_Unchecked(sender As Object, e As RoutedEventArgs) Handles checkBox_サブフォルダも対象.Unchecked
        ListBox更新()
    End Sub
    ''' <summary>
    ''' Clicking the preview border advances to the next file.
    ''' </summary>
    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ListBox次選択()
    End Sub

    Private Sub comboBox対象画像種別_DropDownClosed(sender As Object, e As EventArgs) Handles comboBox_対象画像種別.DropDownClosed
        ListBox更新()
    End Sub

    ''' <summary>
    ''' Opens the selected file with ProcessStart.
    ''' </summary>
    Private Sub listBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles listBox.MouseDoubleClick
        ProcessStart(Path.Combine(対象フォルダ, 選択表示file))
    End Sub

    ''' <summary>
    ''' Wheel up (positive Delta) selects the previous file; wheel down selects the next, both
    ''' wrapping at the ends.
    ''' </summary>
    Private Sub Border_MouseWheel(sender As Object, e As MouseWheelEventArgs)
        If e.Delta > 0 Then
            ListBox前選択()
        Else
            ListBox次選択()
        End If
    End Sub


End Class
