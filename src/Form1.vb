' Shows a list of image files one at a time in a window whose width follows the picture's aspect
' ratio, with mouse gestures and keys to page, rotate, resize and move it. Paths come from the
' command line, a drag-and-drop or an open dialog; each route fills ddfname and calls yomikomi.
' yomikomi keeps supported extensions, copies browser-cache files into a private temp folder and
' appends them to flist. Each flist entry is a path with one rotation digit 0-3 tacked on; hyouji
' splits it with toridasi, loads the image and reapplies that rotation. dname creates the temp
' folder at load, and owari or the Closing handler empties and removes it.
Imports System.IO

Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Width divided by height of the shown image, refreshed by wh and SizeChanged and used to size
    ''' the window.
    ''' </summary>
    Private hiritu As Single
    ''' <summary>
    ''' Gesture flags: mmsw marks a left press below the top quarter, tugisw a press in the top
    ''' quarter (page on release), mssw a resize drag and ksw a rotate drag; MouseUp clears all
    ''' four.
    ''' </summary>
    Private mmsw As Boolean

    ''' <summary>
    ''' Point of the last left press (x, y) and x of the last release (x2), compared with Me.Width
    ''' and Me.Height to pick a gesture zone.
    ''' </summary>
    Private x As Integer
    Private y As Integer
    Private x2 As Integer
    ''' <summary>
    ''' Height chosen by a resize drag, applied on release, never below 50.
    ''' </summary>
    Private mh As Integer
    Private mssw As Boolean
    Private ksw As Boolean
    Private tugisw As Boolean
    ''' <summary>
    ''' Index into flist of the image on screen; fn below counts the entries in flist.
    ''' </summary>
    Private tugin As Integer
    ''' <summary>
    ''' Quarter turns of the shown image, kept in 0 to 3.
    ''' </summary>
    Private kaiten As Integer = 0

    ''' <summary>
    ''' Primary screen size, read once at construction, bounds for the wrap-around moves.
    ''' </summary>
    Private dsw As Integer = Screen.PrimaryScreen.Bounds.Width
    Private dsh As Integer = Screen.PrimaryScreen.Bounds.Height
    ''' <summary>
    ''' Each entry is a file path followed by one rotation digit.
    ''' </summary>
    Private flist() As String
    Private fn As Integer
    Private fname As String
    Private ddfname() As String
    ''' <summary>
    ''' True when exchk rejects the extension.
    ''' </summary>
    Private echk As Boolean
    Private cd As String = CurDir()
    Private dirname As String = cd & Path.DirectorySeparatorChar & "temp"
    ''' <summary>
    ''' Path to list for the file being read, either the original or its copy in the temp folder.
    ''' </summary>
    Private nfname As String
    ''' <summary>
    ''' d numbers duplicate copies in dfchk; di numbers alternate temp folder names in dname.
    ''' </summary>
    Private d As Integer = 1
    Private di As Integer = 1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        PictureBox1.AllowDrop = True '※ドラッグ・ドロップイベントを有効にする
        ' KeyPreview lets Form1_KeyDown see keys even while the picture box has focus.
        Me.KeyPreview = True
        ' The temp folder must exist before yomikomi, because iechk copies into it.
        dname()
        ddfname = Split(Command(), " ")
        ' With no arguments Command() is empty and Split gives one empty string, so the dialog
        ' opens instead.
        If ddfname(0) <> "" Then
            Dim f(0) As String
            Dim j As Integer
            Dim gg() As String, g As Integer
            Dim h() As String
            ' Command() is split on spaces, so a piece without the volume separator (":" on
            ' Windows) is glued back onto the previous one, if any; "C:\My Pics\a.jpg" arrives as
            ' "C:\My" and "Pics\a.jpg" and is rejoined.
            For j = 0 To UBound(ddfname)
                f(0) = ddfname(j)
                gg = Filter(f, Path.VolumeSeparatorChar, True)
                If UBound(gg) < 0 And g > 0 Then
                    h(g - 1) = h(g - 1) & " " & f(0)
                Else
                    ReDim Preserve h(g)
                    h(g) = f(0)
                    g = g + 1
                End If

            Next j
            ddfname = h

            ' Quotes are removed only after rejoining, so a quoted path with spaces is rebuilt
            ' whole before its quotes go.
            For j = 0 To UBound(ddfname)
                ddfname(j) = Replace(ddfname(j), """", "")
            Next
            yomikomi()
        Else
            openfile()
        End If

    End Sub

    ''' <summary>
    ''' Tries temp, then temp1, temp2 and so on, recursing until Dir finds no folder of that name,
    ''' then creates it; dirname keeps the chosen name.
    ''' </summary>
    Private Sub dname() '一時フォルダ作成
        Dim lastdir As String = cd & Path.DirectorySeparatorChar & "temp"

        If Dir(dirname, FileAttribute.Directory) = "" Then
            MkDir(dirname)
        Else
            dirname = lastdir & di
            di = di + 1
            dname()
        End If

    End Sub

    Private Sub yomikomi() 'ファイルリスト作成
        Dim j As Integer
        Dim dir As String
        Dim f() As String

        For j = 0 To UBound(ddfname)
            dir = ddfname(j)

            ' A folder swaps its files into ddfname, recurses and restores the outer list;
            ' GetFiles returns only files, so the inner call never descends further.
            If Directory.Exists(dir) Then '選択したファイルがフォルダの場合
                f = Directory.GetFiles(dir, "*", SearchOption.TopDirectoryOnly)
                Dim dd() As String = ddfname
                ddfname = f
                yomikomi()
                ddfname = dd
            Else
                If File.Exists(dir) Then '選択したファイルが単一ファイルの場合
                    exchk(ddfname(j))
                    If echk = False Then ' 画像ファイルならば以下を実行。
                        iechk(ddfname(j))

                        ' flist and fn are never reset, so each new load appends to the images
                        ' already listed.
                        ReDim Preserve flist(fn)
                        flist(fn) = nfname & "0"
                        fn = fn + 1
                    End If
                End If
            End If
        Next

        ' Shows the last entry added; if nothing was ever added, tugin becomes -1.
        If fn > 0 Then hyouji(fn - 1)
        tugin = fn - 1

    End Sub

    ''' <summary>
    ''' Compares the last four characters in lower case, so "a.JPEG" gives "jpeg" and "a.tif" gives
    ''' ".tif", both accepted.
    ''' </summary>
    Private Sub exchk(ByVal s As String) '拡張子チェック
        echk = False
        Dim kt As String = LCase(Strings.Right(s, 4))

        Select Case kt
            Case ".jpg", "jpeg", ".bmp", ".gif", ".png", ".tif", "tiff" '対応する拡張子のみ。
            Case Else
                echk = True
        End Select

    End Sub

    ''' <summary>
    ''' A path containing "Temporary Internet Files" is copied into the temp folder with "[1]"
    ''' dropped from its name, e.g. photo[1].jpg becomes temp\photo.jpg, or photo_1.jpg if that
    ''' already exists; any other path is used as is.
    ''' </summary>
    Private Sub iechk(ByVal s As String) 'Interner Explorer対応手段　取り合えず成功している
        If s = Replace(s, "Temporary Internet Files", "") Then
            nfname = s
        Else
            Dim n As String = Path.GetFileName(s)
            Dim cn As String = dirname & Path.DirectorySeparatorChar & n
            nfname = Replace(cn, "[1]", "")

            If Dir(nfname, FileAttribute.Normal) = "" Then
                FileCopy(s, nfname)
            Else
                d = 1
                dfchk()
                FileCopy(s, nfname)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts "_" and d before the extension, raising d until Dir finds no such file; the local fn
    ''' shadows the field of that name.
    ''' </summary>
    Public Sub dfchk() 'ファイル重複チェック
        Dim dr As String = Path.GetDirectoryName(nfname)
        Dim fn As String = Path.GetFileNameWithoutExtension(nfname)
        Dim fe As String = Path.GetExtension(nfname)
        Dim ccfname As String = dr & Path.DirectorySeparatorChar & fn & "_" & d & fe

        If Dir(ccfname, FileAttribute.Normal) <> "" Then
            d = d + 1
            dfchk()
        Else
            nfname = ccfname
        End If
    End Sub

    Private Sub hyouji(ByVal n As Integer) '画面に書き出し

        ' Image.FromFile keeps its file open until Dispose, so the previous image is released
        ' before the next loads.
        If PictureBox1.Image Is Nothing = False Then PictureBox1.Image.Dispose()
        PictureBox1.BackgroundImage = Nothing '初期画像消去
        Dim tfname As String = toridasi(flist(n))
        PictureBox1.Image = System.Drawing.Image.FromFile(tfname)

        Select Case kaiten
            Case 0
            Case 1
                kaiten90()
            Case 2
                kaiten180()
            Case 3
                kaiten270()
        End Select

        ' wh runs after the rotation so the window follows the rotated shape.
        wh()

        fname = tfname
        Me.Text = Path.GetFileName(fname)

    End Sub

    ''' <summary>
    ''' Splits an flist entry: "C:\a.jpg2" sets kaiten to 2 and returns "C:\a.jpg".
    ''' </summary>
    Private Function toridasi(ByVal s As String)
        Dim sl As Integer = Len(s)
        kaiten = Strings.Right(s, 1)
        toridasi = Strings.Left(s, sl - 1)

    End Function

    Private Sub PictureBox1_DragEnter(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.DragEventArgs) Handles PictureBox1.DragEnter

        ' Only file drops are accepted; anything else shows the no-drop cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub


    Private Sub PictureBox1_DragDrop(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.DragEventArgs) Handles PictureBox1.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ddfname = CType(e.Data.GetData(DataFormats.FileDrop), String())
            yomikomi()
        End If
    End Sub

    ''' <summary>
    ''' Width follows height: an 800x600 image gives 1.333, so height 300 sets width 400; if the
    ''' width would exceed the screen, height is cut to screen width / ratio instead.
    ''' </summary>
    Private Sub wh() 'アスペクト比設定

        If PictureBox1.Image Is Nothing = False Then
            hiritu = PictureBox1.Image.Width / PictureBox1.Image.Height
            Me.Width = Me.Height * hiritu
            If Me.Width > Screen.PrimaryScreen.Bounds.Width Then
                Me.Height = Screen.PrimaryScreen.Bounds.Width / hiritu
            End If
        End If
    End Sub


    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' A right press starts Timer1, whose tick opens the dialog outside this handler.
        If e.Button = MouseButtons.Right Then
            Timer1.Enabled = True
        Else
            x = e.X
            y = e.Y
            If y < Me.Height / 4 Then
                If PictureBox1.Image Is Nothing = False Then
                    mmsw = False
                    tugisw = True
                End If
            Else
                mmsw = True
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If mmsw Then
            ' And binds tighter than Or, so once mssw is set the drag keeps resizing wherever the
            ' pointer goes; height 400 with press at y=350 and pointer at y=300 gives mh 350.
            If x > Me.Width / 2 And y > Me.Height / 4 * 3 Or mssw Then
                If PictureBox1.Image Is Nothing = False Then
                    mssw = True
                    mh = Me.Height + (e.Y - y)
                    If mh < 50 Then
                        mh = 50
                    End If
                End If

            ElseIf x < Me.Width / 2 And y > Me.Height / 4 * 3 Then
                ksw = True
            Else
                ' Adding the pointer's offset from the press point keeps the grabbed spot under
                ' the pointer.
                Me.Left = Me.Left + (e.X - x)
                Me.Top = Me.Top + (e.Y - y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' hiritu still holds the unrotated ratio, so Height / hiritu swaps the shape: 800x600 at
    ''' height 300 gives width 225; the resize then raises SizeChanged, which recomputes from the
    ''' rotated image.
    ''' </summary>
    Private Sub kaiten90()
        If PictureBox1.Image Is Nothing = False Then
            PictureBox1.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
            PictureBox1.Refresh()
            Me.Width = Me.Height / hiritu
        End If
    End Sub
    Private Sub kaiten180()
        If PictureBox1.Image Is Nothing = False Then
            PictureBox1.Image.RotateFlip(RotateFlipType.Rotate180FlipNone)
            PictureBox1.Refresh()
            Me.Width = Me.Height / hiritu
        End If
    End Sub
    Private Sub kaiten270()
        If PictureBox1.Image Is Nothing = False Then
            PictureBox1.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
            PictureBox1.Refresh()
            Me.Width = Me.Height / hiritu
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ' x2 feeds the double-click test.
        x2 = e.X
        If PictureBox1.Image Is Nothing = False Then
            If mssw Then
                Me.Height = mh
                wh()
            End If
            If tugisw Then
                ' Dragging right pages forward, left pages back, both wrapping at the ends of
                ' flist.
                If x < e.X Then
                    tugin = tugin + 1
                    If tugin > fn - 1 Then
                        tugin = 0
                    End If
                    hyouji(tugin)
                Else
                    tugin = tugin - 1
                    If tugin < 0 Then
                        tugin = fn - 1
                    End If
                    hyouji(tugin)
                End If
            End If
            If ksw Then
                If x < e.X Then
                    kaiten = kaiten + 1
                    If kaiten = 4 Then
                        kaiten = 0
                    End If
                    ' Writing the new digit into flist keeps this rotation when the image is shown
                    ' again.
                    flist(tugin) = fname & kaiten
                    kaiten90()
                Else
                    kaiten = kaiten - 1
                    If kaiten < 0 Then
                        kaiten = 3
                    End If
                    flist(tugin) = fname & kaiten
                    kaiten270()
                End If
            End If
        End If
        ksw = False
        tugisw = False
        mssw = False
        mmsw = False
    End Sub

    Private Sub PictureBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick
        ' Quits only when press and release were within 10 pixels horizontally, so page and rotate
        ' drags don't exit.
        If Math.Abs(x - x2) < 10 Then
            owari()
        End If
    End Sub

    ''' <summary>
    ''' End stops the program without raising Closing, so the cleanup is repeated here; Kill runs
    ''' only when Dir finds a file, since RmDir needs an empty folder.
    ''' </summary>
    Private Sub owari()
        If PictureBox1.Image Is Nothing = False Then PictureBox1.Image.Dispose()
        If Dir(dirname & Path.DirectorySeparatorChar & "*.*", FileAttribute.Normal) <> "" Then Kill(dirname & Path.DirectorySeparatorChar & "*.*")
        RmDir(dirname)
        End

    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If PictureBox1.Image Is Nothing = False Then PictureBox1.Image.Dispose()
        If Dir(dirname & Path.DirectorySeparatorChar & "*.*", FileAttribute.Normal) <> "" Then Kill(dirname & Path.DirectorySeparatorChar & "*.*")
        RmDir(dirname)

    End Sub

    ''' <summary>
    ''' Any resize, including one by the user, snaps the width back to the image's ratio.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If PictureBox1.Image Is Nothing = False Then
            hiritu = PictureBox1.Image.Width / PictureBox1.Image.Height
            Me.Width = Me.Height * hiritu
            If Me.Width > Screen.PrimaryScreen.Bounds.Width Then
                Me.Height = Screen.PrimaryScreen.Bounds.Width / hiritu
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entries containing the shown file's path are filtered out so it isn't listed twice; if that
    ''' leaves nothing, the current image is redrawn.
    ''' </summary>
    Private Sub openfile() 'ファイル選択
        If PictureBox1.Image Is Nothing = False Then
            OpenFileDialog1.FileName = fname
        End If

        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            ddfname = OpenFileDialog1.FileNames
            If fname <> "" Then
                ddfname = Filter(ddfname, fname, False)
            End If
            If ddfname Is Nothing = False Then
                If ddfname.Length Then '0リストでないならば読み込み
                    yomikomi()
                Else
                    hyouji(tugin)
                End If
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so each trigger opens the dialog once.
        Timer1.Enabled = False
        openfile()
    End Sub

    ''' <summary>
    ''' Arrows move the window, X/Z page, S/A rotate forward/back, C/D grow/shrink by 10, Delete or
    ''' Escape quit and Space opens the dialog.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Left
                lmove()
            Case Keys.Right
                rmove()
            Case Keys.X
                If PictureBox1.Image Is Nothing = False Then
                    tugin = tugin + 1
                    If tugin > fn - 1 Then
                        tugin = 0
                    End If
                    hyouji(tugin)
                End If
            Case Keys.Z
                If PictureBox1.Image Is Nothing = False Then
                    tugin = tugin - 1
                    If tugin < 0 Then
                        tugin = fn - 1
                    End If
                    hyouji(tugin)
                End If
            Case Keys.A
                If PictureBox1.Image Is Nothing = False Then
                    kaiten = kaiten - 1
                    If kaiten < 0 Then
                        kaiten = 3
                    End If
                    flist(tugin) = fname & kaiten
                    kaiten270()
                End If
            Case Keys.S
                If PictureBox1.Image Is Nothing = False Then
                    kaiten = kaiten + 1
                    If kaiten = 4 Then
                        kaiten = 0
                    End If
                    flist(tugin) = fname & kaiten
                    kaiten90()
                End If
            Case Keys.Up
                umove()
            Case Keys.Down
                dmove()
            Case Keys.Delete
                owari()
            Case Keys.Escape
                owari()
            Case Keys.D
                If PictureBox1.Image Is Nothing = False Then
                    Me.Height = Me.Height - 10
                    wh()
                End If
            Case Keys.C
                If PictureBox1.Image Is Nothing = False Then
                    Me.Height = Me.Height + 10
                    wh()
                End If
            Case Keys.Space
                Timer1.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Wraps: with a 1920-wide screen, passing left 1870 puts the window at -Width+50, leaving 50
    ''' pixels showing at the left edge.
    ''' </summary>
    Private Sub rmove()
        Me.Left = Me.Left + 10
        If Me.Left > dsw - 50 Then
            Me.Left = 0 - Me.Width + 50
        End If
    End Sub

    Private Sub lmove()
        Me.Left = Me.Left - 10
        If Me.Left < 0 - Me.Width + 50 Then
            Me.Left = dsw - 50
        End If
    End Sub

    ''' <summary>
    ''' Same wrap vertically, keeping 50 pixels showing at the far edge.
    ''' </summary>
    Private Sub umove()
        Me.Top = Me.Top - 10
        If Me.Top < 0 - Me.Height + 50 Then
            Me.Top = dsh - 50
        End If
    End Sub

    Private Sub dmove()
        Me.Top = Me.Top + 10
        If Me.Top > dsh - 50 Then
            Me.Top = 0 - Me.Height + 50
        End If
    End Sub

End Class
