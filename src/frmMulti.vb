' Fills this ssBase form with black PictureBox panes and runs one configured screen saver in
' preview mode inside each pane. On Load, DivideDisplay creates one pane per screen, or a single
' pane, and DivideScreen splits each pane into sub-panes according to its display's Divide mode.
' ExecuteScreenSavers then hands each sub-pane's window handle to the matching saver, and
' WaitForScreenSavers polls until every saver window exists or 15 seconds pass. Panes and savers
' are paired only through integer Tags, so the division has to finish before the savers start. On
' close, the savers are closed and the panes disposed.
Option Strict On


Public Class frmMulti
    Inherits ssBase

    Private Const MSG_ERR_TEST_MODE As String = "テストモードには対応していません。"
    ''' <summary>
    ''' Read once, when the form is constructed; the load steps and the close handler all work on
    ''' this same object.
    ''' </summary>
    Private _cnf As clsConfig = gSetting.Item

    ''' <summary>
    ''' 標準コンストラクタ
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、コンポーネント デザイナーで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' プレビュー画面を表示します.
    ''' </summary>
    ''' <param name="h">プレビュー画面を表示するための親ウィンドウハンドル</param>
    Public Overrides Sub Preview(ByVal h As IntPtr)

        ' The preview path does not use the split layout at all; it hands the parent window handle
        ' to a separate frmPreview.
        Dim frm As frmPreview = New frmPreview

        frm.Preview(h)

    End Sub

    ''' <summary>
    ''' 設定を表示します.
    ''' </summary>
    Public Overrides Sub Test()

        ' Test mode is not supported by this form, so it only shows an error box.
        ErrorMsgBox(MSG_ERR_TEST_MODE)

    End Sub

    ''' <summary>
    ''' フォームが表示された際の処理です.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmMulti_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' 画面分割する
        DivideDisplay(_cnf)
        ' スクリーンセーバーを実行する
        ExecuteScreenSavers(_cnf)
        ' 15秒待つ
        WaitForScreenSavers(_cnf)

    End Sub

    ''' <summary>
    ''' フォームが閉じられた場合の処理です.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">フォームが閉じた情報</param>
    Private Sub frmMulti_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' 実行されていたスクリーンセーバーを閉じる
        For Each meta As clsDisplayInfo In _cnf.DisplayList
            ' Savers are closed before the panes whose handles they were given are disposed below.
            For Each info As clsSSInfo In meta.Saver.List
                info.Close(5)
            Next
        Next

        ' PictureBoxをクリアする
        For Each display As Control In Controls.Cast(Of Control).ToArray()
            ' The type check is exact, so only plain PictureBox controls are removed; the
            ' sub-panes are disposed before the pane that holds them. Dispose removes a control from
            ' its collection, so each loop walks a copy.
            If display.GetType() Is GetType(PictureBox) Then
                ' 中に含まれるPictureBoxを削除
                For Each subDisplay As Control In display.Controls.Cast(Of Control).ToArray()
                    If subDisplay.GetType() Is GetType(PictureBox) Then
                        subDisplay.Dispose()
                    End If
                Next
                ' 親を削除
                display.Dispose()
            End If
        Next

    End Sub

    ''' <summary>
    ''' ディスプレイ数に応じた画面を分割する
    ''' </summary>
    ''' <param name="cnf">設定情報</param>
    Private Sub DivideDisplay(cnf As clsConfig)

        ' ディスプレイ数
        Dim num As Integer
        ' With EveryDisplay True on a three-monitor desktop, num is 3; otherwise one pane covers
        ' the whole client area.
        If cnf.EveryDisplay Then
            ' 設定がディスプレイごとであれば、実際のディスプレイをカウントする
            num = Screen.AllScreens.Count
        Else
            num = 1
        End If

        ' 呼び出し元の数だけPictureBoxを生成する
        Dim displays As PictureBox() = New PictureBox(num - 1) {}

        For i As Integer = 0 To num - 1
            displays(i) = New PictureBox()
            With displays(i)
                ' Tag holds the pane's position; ExecuteScreenSavers finds the pane for
                ' DisplayList entry i by comparing Tag with i.
                .Tag = i
                .BackColor = Color.Black
                ' Panes start hidden and only those given bounds below are shown; a screen with no
                ' matching DisplayList entry keeps a hidden pane that has no sub-panes.
                .Visible = False
            End With
            Controls.Add(displays(i))
        Next

        Dim meta As clsDisplayInfo

        ' ディスプレイごとの場合には、複数の画面に対応する
        If cnf.EveryDisplay Then

            For j As Integer = 0 To num - 1
                ' 一致するディスプレイ数があるか調査
                For Each meta In cnf.DisplayList
                    ' A display entry is tied to a screen when its Index equals that screen's
                    ' position in Screen.AllScreens.
                    If meta.Index = j Then
                        With displays(j)
                            ' Screen bounds are virtual-desktop coordinates; they are turned into
                            ' positions inside this form's client area.
                            .Bounds = RectangleToClient(Screen.AllScreens(j).Bounds)
                            .Visible = True
                        End With
                        DivideScreen(displays(j), meta)
                        ' Only the first entry with a given Index lays out the pane; a later entry
                        ' with the same Index is not used here.
                        Exit For
                    End If
                Next
            Next

        Else ' 2023.04.02: 全く同じにすることに変更
            ' DisplayList must hold at least one entry here, and only its first entry is laid out;
            ' later entries find no pane with their Tag in ExecuteScreenSavers and start nothing.
            With displays(0)
                .Location = New Point(0, 0)
                .ClientSize = ClientSize
                .Visible = True
            End With
            DivideScreen(displays(0), cnf.DisplayList(0))
        End If

    End Sub

    ''' <summary>
    ''' ディスプレイを分割する
    ''' </summary>
    ''' <param name="display">分割された結果のディスプレイ</param>
    ''' <param name="cnf">設定情報</param>
    Private Sub DivideScreen(display As PictureBox, cnf As clsDisplayInfo)

        ' 空の場合、分割しない
        If cnf.Divide = DIVIDE_SCREEN_MODE.ZERO Then
            ' With no sub-panes, ExecuteScreenSavers finds no parent for any saver of this
            ' display, so the pane stays black.
            Exit Sub
        End If

        ' 分割数
        Dim num As DIVIDE_SCREEN_MODE = cnf.Divide
        ' 描画領域
        Dim rc As Size

        ' 分割するための領域
        Dim displays As PictureBox() = New PictureBox(CInt(num) - 1) {}

        ' The enum's numeric value is used as the pane count, and each case below indexes panes up
        ' to the count its name states, so that value must be at least that count.
        For i As Integer = 0 To CInt(num) - 1
            displays(i) = New PictureBox()
            With displays(i)
                .Tag = i
                .BackColor = Color.Black
                .Visible = False
            End With
            ' Sub-panes are children of the display pane, so their Locations below are relative to
            ' that pane.
            display.Controls.Add(displays(i))
        Next

        ' The sizes below assume a 1920x1080 pane. Integer division leaves any remainder
        ' uncovered: a 1366-wide pane split by 3 gives 455-wide cells covering 1365 pixels, and
        ' the last column shows the parent's black background.
        Select Case cnf.Divide
            Case DIVIDE_SCREEN_MODE.ONE
                rc = display.ClientSize
                With displays(0)
                    .Location = New Point(0, 0)
                    .ClientSize = display.ClientSize
                    .Visible = True
                End With
            Case DIVIDE_SCREEN_MODE.TWO
                rc = New Size(display.ClientSize.Width \ 3, display.ClientSize.Height \ 3)
                ' メイン画面のサイズを設定
                With displays(0)
                    .Location = New Point(0, 0)
                    .ClientSize = display.ClientSize
                    .Visible = True
                End With
                With displays(1)
                    ' Pane 1 is a 640x360 inset at (1280,720) over the full-size pane 0; without
                    ' BringToFront it would lie under pane 0, which was added first and so sits
                    ' above it in z-order.
                    .Location = New Point(rc.Width * 2, rc.Height * 2)
                    .ClientSize = rc
                    .Visible = True
                    .BringToFront()
                End With
            Case DIVIDE_SCREEN_MODE.FOUR
                rc = New Size(display.ClientSize.Width \ 2, display.ClientSize.Height \ 2)
                For i As Integer = 0 To 1
                    For j As Integer = 0 To 1
                        ' Panes are numbered row by row: index i*2+j is row i, column j, each cell
                        ' 960x540.
                        With displays(i * 2 + j)
                            .Location = New Point(rc.Width * j, rc.Height * i)
                            .ClientSize = rc
                            .Visible = True
                        End With
                    Next
                Next
            Case DIVIDE_SCREEN_MODE.SIX ' あとは色々頑張る
                ' Uses 640x360 cells: pane 0 takes a 2x2 block (1280x720) at the top left, panes 1
                ' and 2 stack at x=1280, and panes 3 to 5 form the bottom row at y=720.
                rc = New Size(display.ClientSize.Width \ 3, display.ClientSize.Height \ 3)
                ' 左上角
                With displays(0)
                    .Location = New Point(0, 0)
                    .ClientSize = New Size(rc.Width * 2, rc.Height * 2)
                    .Visible = True
                End With
                ' 右上角
                For i As Integer = 0 To 1
                    With displays(1 + i)
                        .Location = New Point(rc.Width * 2, rc.Height * i)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
                ' 下の方すべて
                For i As Integer = 0 To 2
                    With displays(3 + i)
                        .Location = New Point(rc.Width * i, rc.Height * 2)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
            Case DIVIDE_SCREEN_MODE.EIGHT
                ' Uses 480x270 cells: pane 0 takes a 3x3 block (1440x810), panes 1 to 3 fill the
                ' right column at x=1440, and panes 4 to 7 fill the bottom row at y=810.
                rc = New Size(display.ClientSize.Width \ 4, display.ClientSize.Height \ 4)
                ' 左上角はメイン画面
                With displays(0)
                    .Location = New Point(0, 0)
                    .ClientSize = New Size(rc.Width * 3, rc.Height * 3)
                    .Visible = True
                End With
                ' 右上角
                For i As Integer = 0 To 2
                    With displays(1 + i)
                        .Location = New Point(rc.Width * 3, rc.Height * i)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
                ' それ以外
                For i As Integer = 0 To 3
                    With displays(4 + i)
                        .Location = New Point(rc.Width * i, rc.Height * 3)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
            Case DIVIDE_SCREEN_MODE.NINE
                rc = New Size(display.ClientSize.Width \ 3, display.ClientSize.Height \ 3)
                For i As Integer = 0 To 2
                    For j As Integer = 0 To 2
                        ' A row-major 3x3 grid of 640x360 cells, with index i*3+j.
                        With displays(i * 3 + j)
                            .Location = New Point(rc.Width * j, rc.Height * i)
                            .ClientSize = rc
                            .Visible = True
                        End With
                    Next
                Next
            Case DIVIDE_SCREEN_MODE.TEN
                rc = New Size(display.ClientSize.Width \ 4, display.ClientSize.Height \ 4)
                ' 左上のメイン画面
                For i As Integer = 0 To 1
                    With displays(i)
                        ' Panes 0 and 1 are 960x540 blocks side by side across the two middle
                        ' rows, at (0,270) and (960,270); panes 2 to 5 take the top row and 6 to 9
                        ' the bottom row.
                        .Location = New Point(rc.Width * 2 * i, rc.Height)
                        .ClientSize = New Size(rc.Width * 2, rc.Height * 2)
                        .Visible = True
                    End With
                Next
                ' 上の一列
                For i As Integer = 0 To 3
                    With displays(2 + i)
                        .Location = New Point(rc.Width * i, 0)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
                ' 下の一列
                For i As Integer = 0 To 3
                    With displays(6 + i)
                        .Location = New Point(rc.Width * i, rc.Height * 3)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
            Case DIVIDE_SCREEN_MODE.THIRTEEN
                rc = New Size(display.ClientSize.Width \ 4, display.ClientSize.Height \ 4)
                ' 中央のメイン画像を設定する
                With displays(0)
                    ' Pane 0 is a 960x540 block at (480,270). Panes 1 to 4 fill the top row, 5 to
                    ' 8 sit at the left and right ends of the two middle rows, and 9 to 12 fill
                    ' the bottom row, ringing the center.
                    .Location = New Point(rc.Width, rc.Height)
                    .ClientSize = New Size(rc.Width * 2, rc.Height * 2)
                    .Visible = True
                End With
                ' 一行目(残り4つ)
                For i As Integer = 0 To 3
                    With displays(1 + i)
                        .Location = New Point(rc.Width * i, 0)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
                ' 三列目(左から1, 2)
                With displays(5)
                    .Location = New Point(0, rc.Height)
                    .ClientSize = rc
                    .Visible = True
                End With
                With displays(6)
                    .Location = New Point(rc.Width * 3, rc.Height)
                    .ClientSize = rc
                    .Visible = True
                End With
                ' 四列目
                With displays(7)
                    .Location = New Point(0, rc.Height * 2)
                    .ClientSize = rc
                    .Visible = True
                End With
                With displays(8)
                    .Location = New Point(rc.Width * 3, rc.Height * 2)
                    .ClientSize = rc
                    .Visible = True
                End With
                ' 下の一列
                For i As Integer = 0 To 3
                    With displays(9 + i)
                        .Location = New Point(rc.Width * i, rc.Height * 3)
                        .ClientSize = rc
                        .Visible = True
                    End With
                Next
            Case DIVIDE_SCREEN_MODE.SIXTEEN
                rc = New Size(display.ClientSize.Width \ 4, display.ClientSize.Height \ 4)
                For i As Integer = 0 To 3
                    For j As Integer = 0 To 3
                        ' A row-major 4x4 grid of 480x270 cells, with index i*4+j.
                        With displays(i * 4 + j)
                            .Location = New Point(rc.Width * j, rc.Height * i)
                            .ClientSize = rc
                            .Visible = True
                        End With
                    Next
                Next
        End Select
    End Sub

    ''' <summary>
    ''' すべてのディスプレイでのスクリーンセーバーを実行する
    ''' </summary>
    ''' <param name="cnf">実行するスクリーンセーバー：設定情報</param>
    Private Sub ExecuteScreenSavers(cnf As clsConfig)

        With cnf
            ' Position i in DisplayList is matched to the top-level pane whose Tag is i, and saver
            ' j of that entry to the sub-pane whose Tag is j; savers beyond the number of
            ' sub-panes find no parent and are skipped.
            For i As Integer = 0 To .DisplayList.Count - 1

                Dim display As PictureBox = Nothing

                ' ディスプレイを検索
                For Each ctrl As Control In Controls
                    ' AndAlso checks the type before CInt reads the Tag, so Tags of other controls
                    ' are never converted.
                    If ctrl.GetType() Is GetType(PictureBox) AndAlso CInt(ctrl.Tag) = i Then
                        display = CType(ctrl, PictureBox)
                        Exit For
                    End If
                Next

                If display IsNot Nothing Then
                    With .DisplayList(i).Saver
                        For j As Integer = 0 To .List.Count - 1
                            Dim parent As PictureBox = Nothing

                            ' 親ウィンドウを検索
                            For Each subDisplay As Control In display.Controls
                                If subDisplay.GetType() Is GetType(PictureBox) AndAlso CInt(subDisplay.Tag) = j Then
                                    parent = CType(subDisplay, PictureBox)
                                    Exit For
                                End If
                            Next

                            If parent IsNot Nothing Then
                                With .List(j)
                                    ' The saver is started in preview mode with the sub-pane's
                                    ' window handle as its parent; reading Handle creates the
                                    ' pane's window if it does not exist yet.
                                    .Preview(parent.Handle)
                                End With
                            End If
                        Next
                    End With
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' スクリーンセーバーがすべて動き始めるまで待つ
    ''' </summary>
    ''' <param name="cnf">設定情報</param>
    ''' <param name="sec">待ち時間</param>
    Private Sub WaitForScreenSavers(cnf As clsConfig, Optional ByVal sec As Integer = 15)

        ' 開始時間を取得
        Dim dt As DateTime = DateTime.Now

        ' 待ち時間以内に達成しない場合
        While (DateTime.Now - dt).TotalSeconds < sec

            ' すべてのスクリーンセーバーがあればここでループ終了
            Dim run As Boolean = True
            ' Each pass checks every saver's IsWindow and starts a new pass as soon as one is
            ' false. The loop ends when a full pass finds all of them true, or when sec seconds
            ' (15 by default) have passed since dt; with an empty DisplayList, the first pass ends
            ' it.
            For Each meta As clsDisplayInfo In cnf.DisplayList
                For Each info As clsSSInfo In meta.Saver.List
                    ' スクリーンセーバーの終了を確認した場合
                    If Not info.IsWindow() Then
                        run = False
                        Exit For
                    End If
                Next
                ' 動いていないスクリーンセーバーがあればループから抜ける
                If Not run Then
                    ' Leaves the outer loop as well, since one missing window already fails this
                    ' pass.
                    Exit For
                End If
            Next
            ' すべてのスクリーンセーバーが動いている場合
            If run Then
                Exit While
            End If

        End While

    End Sub

End Class
