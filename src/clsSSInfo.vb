''' <summary>
''' 分割画面の 1 つで動かすスクリーンセーバーです. 保存されるのは FileName だけです.
''' </summary>
Public Class clsSSInfo

#Region "Win32 Constants"
    ''' <summary>
    ''' GetWindow with this command returns a child window of the given window, or zero when it has
    ''' none. IsWindow uses it to see whether the started saver has put a window into its pane.
    ''' </summary>
    Private Const GW_CHILD As Integer = 5
#End Region

#Region "Win32 Declaration"
    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function GetWindow( _
                        ByVal hWnd As IntPtr, _
                        ByVal uCmd As Integer) As IntPtr
    End Function
#End Region

    '' スクリーンセーバーのファイル (フルパス、空の分割画面は ""):
    Public Property FileName As String = String.Empty

    '' 実行中のスクリーンセーバーと、その親ウィンドウ:
    Private _process As Process
    Private _h As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' スクリーンセーバーをプレビューモード (/p) で親ウィンドウの中に起動します.
    ''' </summary>
    ''' <param name="h">親ウィンドウハンドル</param>
    Public Sub Preview(ByVal h As IntPtr)
        ' An empty FileName marks an empty pane. No process is started, and _process and _h keep
        ' their earlier values.
        If FileName = String.Empty Then Return

        ' The handle goes after /p as decimal text, which is the form Main in modMain turns back
        ' into a handle with CLng.
        Dim psi As New ProcessStartInfo(FileName, "/p " & h.ToString())
        psi.UseShellExecute = False
        _process = Process.Start(psi)
        ' _h is set only after the start, so IsWindow stays False for a pane that never launched a
        ' saver.
        _h = h
    End Sub

    ''' <summary>
    ''' スクリーンセーバーのウィンドウが親ウィンドウの中にあるかを返します.
    ''' </summary>
    Public Function IsWindow() As Boolean
        ' AndAlso skips the Win32 call when no parent was given. Any child window in the parent
        ' counts, whichever process owns it.
        Return _h <> IntPtr.Zero AndAlso GetWindow(_h, GW_CHILD) <> IntPtr.Zero
    End Function

    ''' <summary>
    ''' 起動したスクリーンセーバーを終了します.
    ''' </summary>
    ''' <param name="sec">終了を待つ秒数</param>
    Public Sub Close(ByVal sec As Integer)
        ' Returns when the pane was empty or the saver has already ended, so Kill is only tried on
        ' a live process.
        If _process Is Nothing OrElse _process.HasExited Then Return

        _process.Kill()
        ' sec is in seconds and WaitForExit takes milliseconds, so Close(2) waits up to 2000 ms.
        ' The wait's result is ignored.
        _process.WaitForExit(sec * 1000)
    End Sub

End Class
