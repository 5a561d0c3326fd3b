' Turns a process-wide low-level Windows mouse hook into MouseDown, MouseUp, MouseMove and
' MouseWheel events on one shared instance. Start, or setting Enabled to True, installs the hook
' through SetWindowsHookEx using the callback delegate built in the constructor. Quit, or setting
' Enabled to False, removes it. The native callback decodes each message's MSLLHOOKSTRUCT, raises
' the matching event with screen coordinates, and then hands the message on with CallNextHookEx.
' The hook handle in hhk is the state that install, removal and the callback share.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Public Class LLMouseHook

#Region "LL Mouse Constants"
    ''' <summary>
    ''' Hook type id for low-level mouse input, passed to SetWindowsHookEx.
    ''' </summary>
    Private Const WH_MOUSE_LL As Integer = 14

    Private Const HC_ACTION As Integer = 0

    ''' <summary>
    ''' Mouse message ids; the callback receives one of these in wParam and ignores any other value.
    ''' </summary>
    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_RBUTTONDOWN As Integer = &H204
    Private Const WM_RBUTTONUP As Integer = &H205
    Private Const WM_MBUTTONDOWN As Integer = &H207
    Private Const WM_MBUTTONUP As Integer = &H208
    Private Const WM_MOUSEWHEEL As Integer = &H20A
#End Region

#Region "LL Mouse Declaration"
    <DllImport("Kernel32", SetLastError:=True)> _
    Private Shared Function GetModuleHandle( _
                        ByVal moduleName As String) As IntPtr
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function SetWindowsHookEx( _
                        ByVal id As Integer, _
                        ByVal lpfn As HookProc, _
                        ByVal hmod As IntPtr, _
                        ByVal threadId As Integer) As IntPtr
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function UnhookWindowsHookEx( _
                        ByVal hhk As IntPtr) As Boolean
    End Function

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function CallNextHookEx( _
                        ByVal hhk As IntPtr, _
                        ByVal nCode As Integer, _
                        ByVal wParam As IntPtr, _
                        ByVal lParam As IntPtr) As IntPtr
    End Function

#End Region

#Region "LL Mouse Structures"
    ''' <summary>
    ''' Matches the native hook procedure signature so that its arguments can be passed unchanged to
    ''' CallNextHookEx.
    ''' </summary>
    Private Delegate Function HookProc( _
                        ByVal code As Integer, _
                        ByVal wParam As IntPtr, _
                        ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' Mirrors the native layout read from lParam: pt is in screen coordinates, and for wheel
    ''' messages the high word of mouseData holds the signed wheel delta.
    ''' </summary>
    Private Structure MSLLHOOKSTRUCT
        Public pt As Point
        Public mouseData As Integer
        Public flags As Integer
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure
#End Region

    ''' <summary>
    ''' Non-zero only while a hook is installed; AddHook and RemoveHook test it, so calling either
    ''' one twice has no further effect.
    ''' </summary>
    Private hhk As IntPtr = IntPtr.Zero
    Private lowLevelMouseHookProc As HookProc

    ''' <summary>
    ''' Created when the class is first used; because the constructor is Protected, outside code
    ''' reaches the instance only through GetInstance, so every subscriber shares one hook.
    ''' </summary>
    Private Shared _core As LLMouseHook = New LLMouseHook()

    'インスタンス生成の禁止
    Protected Sub New()
        MyBase.New()
        Initialize()
    End Sub

    'インスタンスの取得
    Public Shared Function GetInstance() As LLMouseHook
        Return _core
    End Function

    'フラグ
    Private _Enabled As Boolean = False
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get

        Set(ByVal value As Boolean)
            ' Assigning the current value again does nothing, so calling Start twice installs one
            ' hook and calling Quit twice unhooks once.
            If (_Enabled = value) Then Return

            If value Then
                Me.AddHook()
            Else
                Me.RemoveHook()
            End If

            _Enabled = value
        End Set
    End Property

#Region "Events"
    Public Event MouseDown As MouseEventHandler
    Protected Overridable Sub OnMouseDown(ByVal e As MouseEventArgs)
        RaiseEvent MouseDown(Me, e)
    End Sub

    Public Event MouseUp As MouseEventHandler
    Protected Overridable Sub OnMouseUp(ByVal e As MouseEventArgs)
        RaiseEvent MouseUp(Me, e)
    End Sub

    Public Event MouseMove As MouseEventHandler
    Protected Overridable Sub OnMouseMove(ByVal e As MouseEventArgs)
        RaiseEvent MouseMove(Me, e)
    End Sub

    Public Event MouseWheel As MouseEventHandler
    Protected Overridable Sub OnMouseWheel(ByVal e As MouseEventArgs)
        RaiseEvent MouseWheel(Me, e)
    End Sub
#End Region

    '開始
    Public Sub Start()
        Me.Enabled = True
    End Sub

    '終了
    Public Sub Quit()
        Me.Enabled = False
    End Sub

    '初期化処理
    Private Sub Initialize()
        ' Built once and held in a field so the delegate given to native code stays reachable
        ' while the hook is installed; a temporary delegate could be garbage-collected while
        ' Windows still calls it.
        lowLevelMouseHookProc = New HookProc(AddressOf LLMouseHookProc)
    End Sub

    ''フックに登録
    Private Sub AddHook()
        If Not IntPtr.Equals(hhk, IntPtr.Zero) Then Return

        ' Thread id 0 makes the hook see mouse input for the whole desktop; a low-level hook's
        ' callback runs on the thread that installed it, so that thread needs to pump messages.
        Me.hhk = SetWindowsHookEx( _
                            WH_MOUSE_LL, _
                            lowLevelMouseHookProc, _
                            GetModuleHandle(Process.GetCurrentProcess() _
                                                    .MainModule.ModuleName), _
                            0)
    End Sub

    'フックを解除
    Private Sub RemoveHook()
        If (IntPtr.Equals(hhk, IntPtr.Zero)) Then Return

        ' The field is cleared before unhooking, so the handle is dropped even if
        ' UnhookWindowsHookEx returns False, and a later AddHook can install a fresh hook.
        Dim unhooked As IntPtr = hhk
        hhk = IntPtr.Zero
        UnhookWindowsHookEx(unhooked)
    End Sub

    'フックプロシージャ
    Private Function LLMouseHookProc( _
                        ByVal code As Integer, _
                        ByVal wParam As IntPtr, _
                        ByVal lParam As IntPtr) As IntPtr

        ' Only HC_ACTION carries a valid MSLLHOOKSTRUCT in lParam; other codes go straight to
        ' CallNextHookEx.
        If (code = HC_ACTION) Then
            Dim hookInfo As MSLLHOOKSTRUCT = _
                CType(Marshal.PtrToStructure(lParam, _
                        GetType(MSLLHOOKSTRUCT)), MSLLHOOKSTRUCT)

            Select Case wParam.ToInt32
                Case WM_MOUSEMOVE
                    ' Moves report no button and zero clicks; the button messages below report one
                    ' click and the button that the message names.
                    OnMouseMove( _
                        New MouseEventArgs( _
                                    MouseButtons.None, 0, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))
                Case WM_LBUTTONDOWN
                    OnMouseDown(New MouseEventArgs( _
                                    MouseButtons.Left, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_LBUTTONUP
                    OnMouseUp(New MouseEventArgs( _
                                    MouseButtons.Left, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_RBUTTONDOWN
                    OnMouseDown(New MouseEventArgs( _
                                    MouseButtons.Right, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_RBUTTONUP
                    OnMouseUp(New MouseEventArgs( _
                                    MouseButtons.Right, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_MBUTTONDOWN
                    OnMouseDown(New MouseEventArgs( _
                                    MouseButtons.Middle, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_MBUTTONUP
                    OnMouseUp(New MouseEventArgs( _
                                    MouseButtons.Middle, 1, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    0))

                Case WM_MOUSEWHEEL
                    ' The wheel delta comes from the high word of mouseData, e.g. &H00780000 gives
                    ' 120 and &HFF880000 gives -120, one notch each way.
                    OnMouseWheel(New MouseEventArgs( _
                                    MouseButtons.None, 0, _
                                    hookInfo.pt.X, _
                                    hookInfo.pt.Y, _
                                    HighValue(hookInfo.mouseData)))
            End Select
        End If

        ' Reached for every code and message, so input is never swallowed and later hooks in the
        ' chain still see it; event handlers run before this call, so slow handlers delay mouse
        ' input.
        Return CallNextHookEx(hhk, code, wParam, lParam)
    End Function

    Private Function HighValue(ByVal value As Integer) As Int16
        ' The arithmetic shift keeps the sign of the high word, so the result always lies within
        ' Int16 and the conversion cannot overflow.
        Return CType(value >> 16, Int16)
    End Function

End Class
