''' <summary>
''' スクリーンセーバー画面の基本クラス: 実行 (Run)、プレビュー (Preview)、テスト (Test) の表示です.
''' </summary>
Public Class ssBase
    Inherits Form

#Region "Win32 Constants"
    ''' <summary>
    ''' Preview reads the window style through this index and ORs in the child bit, so the form
    ''' becomes a child of the host window.
    ''' </summary>
    Private Const GWL_STYLE As Integer = -16
    Private Const WS_CHILD As Integer = &H40000000
#End Region

    '' この距離 (ピクセル) を超えてマウスが動いたら終了:
    Private Const MOUSE_MOVE_LIMIT As Integer = 4

#Region "Win32 Declaration"
    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function SetParent( _
                        ByVal hWndChild As IntPtr, _
                        ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function GetWindowLong( _
                        ByVal hWnd As IntPtr, _
                        ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function SetWindowLong( _
                        ByVal hWnd As IntPtr, _
                        ByVal nIndex As Integer, _
                        ByVal dwNewLong As Integer) As Integer
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function GetClientRect( _
                        ByVal hWnd As IntPtr, _
                        ByRef lpRect As RECT) As Boolean
    End Function

    ''' <summary>
    ''' The four Int32 fields are in Win32's order, so GetClientRect can fill the structure by
    ''' reference.
    ''' </summary>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
#End Region

    '' マウスフック (実行中のみ):
    Private WithEvents _hook As LLMouseHook

    '' 開始時のマウスの位置:
    Private _startPos As Point

    '' True: スクリーンセーバーとして実行中
    Private _isRun As Boolean = False

#Region "Method define:"

    ''' <summary>
    ''' スクリーンセーバーを実行します: すべての画面を黒で覆い、マウスかキーの操作で終了します.
    ''' </summary>
    Public Sub Run()

        '' すべての画面を合わせた領域:
        Dim rc As Rectangle = Screen.PrimaryScreen.Bounds
        ' The loop starts from the primary monitor and unions each screen in turn. For example, a
        ' primary at 0,0 1920x1080 and a monitor at -1280,0 1280x1024 give -1280,0 3200x1080, so
        ' one form also covers monitors left of the primary.
        For Each scr As Screen In Screen.AllScreens
            rc = Rectangle.Union(rc, scr.Bounds)
        Next

        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.Black
        TopMost = True
        KeyPreview = True
        StartPosition = FormStartPosition.Manual
        Bounds = rc
        ' Only Run sets this flag. It makes Shown start the mouse hook and lets KeyDown close the
        ' form; Preview and Test leave it False.
        _isRun = True

        Application.Run(Me)

    End Sub

    ''' <summary>
    ''' プレビュー画面を親ウィンドウの中に表示します.
    ''' </summary>
    ''' <param name="h">プレビュー画面を表示するための親ウィンドウハンドル</param>
    Public Overridable Sub Preview(ByVal h As IntPtr)

        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.Black

        '' 親ウィンドウの子ウィンドウにする:
        SetParent(Handle, h)
        ' The existing style bits are ORed with the child bit rather than replaced, so the other
        ' style bits are kept.
        SetWindowLong(Handle, GWL_STYLE, GetWindowLong(Handle, GWL_STYLE) Or WS_CHILD)

        '' 親ウィンドウのクライアント領域いっぱいに表示:
        Dim rc As RECT
        ' The client rectangle always starts at 0,0, so Right and Bottom are the host's width and
        ' height.
        GetClientRect(h, rc)
        StartPosition = FormStartPosition.Manual
        ' Once the form is a child window, 0,0 is the top-left of the host's client area.
        Bounds = New Rectangle(0, 0, rc.Right, rc.Bottom)

        Application.Run(Me)

    End Sub

    ''' <summary>
    ''' 通常のウィンドウで表示します.
    ''' </summary>
    Public Overridable Sub Test()
        ' _isRun stays False here, so neither keys nor the mouse end this window.
        Application.Run(Me)
    End Sub

    ''' <summary>
    ''' 終了します. フックのイベントは別のスレッドから来ることがあります.
    ''' </summary>
    Private Sub EndSaver()
        ' BeginInvoke needs the window handle. It queues Close on the UI thread instead of calling
        ' it from the hook's thread.
        If IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End If
    End Sub

#End Region

#Region "Form Event"

    Private Sub ssBase_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _isRun Then
            ' The pointer position when the form first appears is the reference point for
            ' MOUSE_MOVE_LIMIT.
            _startPos = Cursor.Position
            _hook = LLMouseHook.GetInstance()
            _hook.Start()
        End If
    End Sub

    Private Sub ssBase_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The hook is cleared after Quit, so a later FormClosing does not quit it a second time.
        If _hook IsNot Nothing Then
            _hook.Quit()
            _hook = Nothing
        End If
    End Sub

    Private Sub ssBase_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If _isRun Then
            Close()
        End If
    End Sub

    Private Sub _hook_MouseMove(sender As Object, e As MouseEventArgs) Handles _hook.MouseMove
        ' Each axis is tested on its own. A move to start+5 in X alone ends the saver, while
        ' start+4 in both X and Y does not.
        If Math.Abs(e.X - _startPos.X) > MOUSE_MOVE_LIMIT OrElse Math.Abs(e.Y - _startPos.Y) > MOUSE_MOVE_LIMIT Then
            EndSaver()
        End If
    End Sub

    ''' <summary>
    ''' Any button press or wheel turn ends the saver at once, with no distance check.
    ''' </summary>
    Private Sub _hook_MouseDown(sender As Object, e As MouseEventArgs) Handles _hook.MouseDown, _hook.MouseWheel
        EndSaver()
    End Sub

#End Region

End Class
