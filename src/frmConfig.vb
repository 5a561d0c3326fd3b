''' <summary>
''' Runs a settings dialog for a screen saver that edits the shared configuration in gSetting,
''' either as one layout spanning all displays or as one layout per display. On load it builds one
''' ucConfig panel per attached screen plus one for the whole desktop, places them in two tab
''' controls, and fills them from the loaded clsConfig. The two radio buttons switch which tab
''' control is visible. OK validates the input, copies the chosen mode and panels back into the
''' configuration object and writes it out, closing only when both steps succeed. The folder text
''' box is pushed into every panel through UpdateExPath whenever Browse or Clear changes it.
''' </summary>
Public Class frmConfig

    '***********************************************************************************************
    ' Constant define:
    '***********************************************************************************************
#Region "Constant define"

    Const MSG_FBD_DESCRIPTION As String = "スクリーンセーバーが格納されているフォルダーを参照してください。"
    Const MSG_QUES_REMOVE_EXPATH As String = "選択したフォルダーを削除しますか?"
    Const MSG_ERR_EXPATH As String = "スクリーンセーバーの場所は、存在するフォルダーを指定してください。"
    Const MSG_ERR_MULTI_DISPLAY As String = "マルチディスプレイ対応の選択してください。"
    Const MSG_ERR_DIVIDE As String = "画面分割数を選択してください。"
    Const MSG_ERR_SAVE_CONFIG As String = "設定ファイルを保存できませんでした。"

#End Region

    '***********************************************************************************************
    ' Module level variables define:
    '***********************************************************************************************
#Region "Module level variables define"

    '' The configuration file:
    Private _cnf As clsXmlFile(Of clsConfig) = gSetting

    '' Displays count:
    Private _displayCnt As Integer = Screen.AllScreens.Count

    '' Configuration tabs:
    Private _ucDisplays() As ucConfig
    ''' <summary>
    ''' Panel used when one layout spans every screen; InitControls gives it DisplayIndex -1, while
    ''' the per-display panels get their zero-based screen index.
    ''' </summary>
    Private _ucAllDisplay As ucConfig

#End Region

    '***********************************************************************************************
    ' Variables define:
    '***********************************************************************************************
#Region "Variables define"

#End Region


#Region "Form Event"

    ''' <summary>
    ''' Order matters: the panels must exist before InitControls attaches them to tab pages, and
    ''' InitControls blanks them before SetConfigInfo loads stored values. The screen count was read
    ''' once when the form was created, so a monitor attached while the dialog is open gets no tab.
    ''' </summary>
    Private Sub frmConfig_Load(sender As Object, e As EventArgs) Handles Me.Load

        '' Create monitor tabs:
        ReDim _ucDisplays(_displayCnt - 1)
        ' With two screens _displayCnt is 2, so ReDim gives indexes 0 and 1 and one panel is
        ' created for each screen.
        For i As Integer = 0 To _displayCnt - 1
            _ucDisplays(i) = New ucConfig
        Next

        '' Create "all display" tab:
        _ucAllDisplay = New ucConfig

        '' Initialize controls:
        InitControls()

        '' Setting information output to screen:
        SetConfigInfo(_cnf.Item)

    End Sub

    ''' <summary>
    ''' Disposes the panels created in Load and drops the references; the null checks let this run
    ''' even if Load did not get that far.
    ''' </summary>
    Private Sub frmConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If _ucAllDisplay IsNot Nothing Then
            _ucAllDisplay.Dispose()
            _ucAllDisplay = Nothing
        End If
        If _ucDisplays IsNot Nothing Then
            For i As Integer = 0 To _ucDisplays.Count - 1
                If _ucDisplays(i) IsNot Nothing Then
                    _ucDisplays(i).Dispose()
                    _ucDisplays(i) = Nothing
                End If
            Next
            _ucDisplays = Nothing
        End If
    End Sub

    '*********************************************************************************************
    '   Event    : click
    '   Arg      : 
    '   Return   : 
    '   Purpose  : Ok button process
    '   Date     : 2004.05.17-
    '*********************************************************************************************
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click

        '' Save settings on screen:
        If Save() Then
            ' The form stays open when validation or writing fails, leaving the offending control
            ' focused or the save error on screen.
            Me.Close()
        End If

    End Sub

    '*********************************************************************************************
    '   Event    : click
    '   Arg      : 
    '   Return   : 
    '   Purpose  : Cancel button process
    '   Date     : 2004.05.17-
    '*********************************************************************************************
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' GetConfigInfo is not called here, so the configuration object is not updated from the
        ' form and nothing is written.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The handler does not test Checked, so it also runs when this button is cleared; it simply
    ''' shows the shared-layout tabs and hides the per-display ones.
    ''' </summary>
    Private Sub radAllDisplay_CheckedChanged(sender As Object, e As EventArgs) Handles radAllDisplay.CheckedChanged
        With tabctrlAllDisplay
            .Show()
        End With
        With tabctrlDisplays
            .Hide()
        End With
    End Sub

    Private Sub radEveryDisplay_CheckedChanged(sender As Object, e As EventArgs) Handles radEveryDisplay.CheckedChanged
        With tabctrlDisplays
            .Show()
        End With
        With tabctrlAllDisplay
            .Hide()
        End With
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        ' フォルダ選択ダイアログ
        Using fldb As New FolderBrowserDialog
            With fldb
                .Description = MSG_FBD_DESCRIPTION
                .RootFolder = Environment.SpecialFolder.MyComputer '' ルートフォルダ
                .ShowNewFolderButton = False
                ' Panels are updated only when a folder is picked and it differs from the current
                ' text, so cancelling or re-picking the same folder changes nothing.
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso Me.txtExPath.Text <> fldb.SelectedPath Then
                    Me.txtExPath.Text = fldb.SelectedPath
                    UpdateExPath(Me.txtExPath.Text)
                End If
            End With
        End Using
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        ' The confirmation appears only when the box holds non-blank text; a blank or
        ' whitespace-only box is left alone with no prompt. Confirming pushes the empty path to
        ' every panel.
        If String.IsNullOrWhiteSpace(Me.txtExPath.Text) = False AndAlso _
           QuesMsgBox(MSG_QUES_REMOVE_EXPATH) = System.Windows.Forms.DialogResult.Yes Then
            Me.txtExPath.Text = String.Empty
            UpdateExPath(Me.txtExPath.Text)
        End If
    End Sub

#End Region


#Region "Method define:"

    ''' <summary>
    ''' Resets every panel to a blank state and gives each its own tab page; it must run before
    ''' SetConfigInfo. The multi-display group is enabled only for two or more screens, so with one
    ''' screen shared mode cannot be chosen and GetConfigInfo forces per-display mode.
    ''' </summary>
    Private Sub InitControls()

        '' Form's title bar:
        Me.Text = GetAppName() & " スクリーン セーバー設定"

        '' Multi display:
        grpMultiDisplay.Enabled = _displayCnt > 1

        '' All display tab:
        With tabctrlAllDisplay.TabPages
            .Clear()
            .Add(New TabPage("ディスプレイ全体"))
            .Item(0).Controls.Add(_ucAllDisplay)
            _ucAllDisplay.Location = New System.Drawing.Point(0, 0)
            ' -1 marks the shared panel as not bound to any single screen.
            _ucAllDisplay.DisplayIndex = -1
            _ucAllDisplay.ExPath = String.Empty
            _ucAllDisplay.Divide = DIVIDE_SCREEN_MODE.ZERO
            _ucAllDisplay.List = Nothing
        End With

        '' Monitor tabs:
        With tabctrlDisplays.TabPages
            .Clear()
            For i As Integer = 0 To _ucDisplays.Count - 1
                ' Tab captions are one-based: panel index 0 is labelled display 1.
                .Add(New TabPage(String.Format("ディスプレイ{0}", i + 1)))
                .Item(i).Controls.Add(_ucDisplays(i))
                _ucDisplays(i).Location = New System.Drawing.Point(0, 0)
                _ucDisplays(i).DisplayIndex = i
                _ucDisplays(i).ExPath = String.Empty
                _ucDisplays(i).Divide = DIVIDE_SCREEN_MODE.ZERO
                _ucDisplays(i).List = Nothing
            Next
        End With

    End Sub

    '*********************************************************************************************
    '   Function : SetConfigInfo
    '   Purpose  : Setting information output to screen.
    '   Arguments: 
    '   Results  : True(O.K) / False(Error)
    '*********************************************************************************************
    Private Function SetConfigInfo(cnf As clsConfig) As Boolean

        ' Copies stored values into the controls and always returns True. With one screen the
        ' per-display button is checked whatever EveryDisplay holds.
        With cnf

            '' スクリーンセーバーの場所:
            Me.txtExPath.Text = .ExPath

            '' Each display:
            For i As Integer = 0 To _ucDisplays.Count - 1
                _ucDisplays(i).ExPath = .ExPath
            Next

            '' All display:
            _ucAllDisplay.ExPath = .ExPath

            '' マルチディスプレイ対応の選択:
            If _displayCnt > 1 Then
                '' マルチディスプレイのハードウェア上のディスプレイの数が 2 以上の場合のみ有効
                If .EveryDisplay Then
                    '' Each display:
                    radEveryDisplay.Checked = True
                Else
                    '' All display:
                    radAllDisplay.Checked = True
                End If
            Else
                '' Single display:
                radEveryDisplay.Checked = True
            End If

            ' dspCnt guards a missing list. Example: one stored entry with two screens attached
            ' gives panel 0 entry 0 and leaves panel 1 with divide ZERO and no list, so CheckInput
            ' rejects OK until display 2 gets a divide. Stored entries beyond the screen count are
            ' not shown.
            Dim dspCnt As Integer = If(.DisplayList IsNot Nothing, .DisplayList.Count, 0)
            ' Which panels receive stored entries follows the saved EveryDisplay flag, not the
            ' radio choice made above; panels not chosen keep the blank state from InitControls.
            If .EveryDisplay Then
                '' Each display:
                For i As Integer = 0 To _ucDisplays.Count - 1
                    _ucDisplays(i).ExPath = .ExPath
                    If i < dspCnt Then
                        _ucDisplays(i).DisplayInfo = .DisplayList(i)
                    Else
                        _ucDisplays(i).Divide = DIVIDE_SCREEN_MODE.ZERO
                        _ucDisplays(i).List = Nothing
                    End If
                Next
            Else
                '' All display:
                If dspCnt > 0 Then
                    ' In shared mode only the first stored entry is used.
                    _ucAllDisplay.DisplayInfo = .DisplayList(0)
                Else
                    _ucAllDisplay.DisplayIndex = -1
                    _ucAllDisplay.Divide = DIVIDE_SCREEN_MODE.ZERO
                    _ucAllDisplay.List = Nothing
                End If
            End If

        End With

        Return True

    End Function

    '*********************************************************************************************
    '   Function : GetConfigInfo
    '   Purpose  : Getting information from screen.
    '   Arguments: 
    '   Results  : True(O.K) / False(Error)
    '*********************************************************************************************
    Private Function GetConfigInfo(cnf As clsConfig) As Boolean

        ' Writes the form back into cnf in place and always returns True. The folder path is
        ' trimmed before it is stored.
        With cnf

            '' スクリーンセーバーの場所
            .ExPath = txtExPath.Text.Trim()

            '' マルチディスプレイ対応の選択
            If grpMultiDisplay.Enabled Then
                ' If neither button were checked the mode would fall back to shared, but
                ' CheckInput rejects that case before Save gets here.
                If radEveryDisplay.Checked Then
                    '' Every display:
                    .EveryDisplay = True
                ElseIf radAllDisplay.Checked Then
                    '' All display:
                    .EveryDisplay = False
                Else
                    '' undefined:
                    .EveryDisplay = False
                End If
            Else
                '' Single display:
                .EveryDisplay = True
            End If

            '' Each display:
            If .EveryDisplay Then
                ' The list is rebuilt from scratch, so its length equals the current screen count;
                ' three stored entries with two screens attached are saved as two.
                .DisplayList.Clear()
                For i As Integer = 0 To _ucDisplays.Count - 1
                    .DisplayList.Add(_ucDisplays(i).DisplayInfo)
                Next
            Else
                '' All display:
                '' スクリーン数１として扱う
                .DisplayList.Clear()
                ' Shared mode saves exactly one entry, which SetConfigInfo later reads back as
                ' index 0.
                .DisplayList.Add(_ucAllDisplay.DisplayInfo)
            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Only a write failure gets a message here; CheckInput shows its own messages and focuses the
    ''' bad control.
    ''' </summary>
    Private Function Save() As Boolean
        Dim isNoError As Boolean
        '' Check and validate input data:
        isNoError = CheckInput()
        '' Save data:
        If isNoError Then
            isNoError = SaveData()
            If isNoError = False Then
                '' 設定ファイルを保存できませんでした。
                ErrorMsgBox(MSG_ERR_SAVE_CONFIG)
            End If
        End If
        Return isNoError
    End Function

    ''' <summary>
    ''' Stops at the first problem, so each OK click shows at most one message. A blank folder path
    ''' is accepted; a non-blank one must name an existing directory.
    ''' </summary>
    Private Function CheckInput() As Boolean

        '' スクリーンセーバーの場所
        If String.IsNullOrWhiteSpace(txtExPath.Text) = False AndAlso IO.Directory.Exists(txtExPath.Text) = False Then
            '' スクリーンセーバーの場所は、存在するフォルダーを指定してください。
            ErrorMsgBox(MSG_ERR_EXPATH)
            cmdBrowse.Focus()
            Return False
        End If

        '' マルチディスプレイ対応の選択
        If grpMultiDisplay.Enabled Then
            '' Multi display:
            If radAllDisplay.Checked = False And radEveryDisplay.Checked = False Then
                '' マルチディスプレイ対応の選択してください。
                ErrorMsgBox(MSG_ERR_MULTI_DISPLAY)
                radAllDisplay.Focus()
                Return False
            End If
            If radAllDisplay.Checked Then

                '' All display:
                If _ucAllDisplay.Divide = DIVIDE_SCREEN_MODE.ZERO Then
                    '' 画面分割数を選択してください。
                    ErrorMsgBox(MSG_ERR_DIVIDE)
                    ' Brings the shared tab forward before focusing its divide combo box, so the
                    ' user sees the field to fix.
                    tabctrlAllDisplay.SelectTab(0)
                    _ucAllDisplay.cboScreens.Focus()
                    Return False
                End If

            ElseIf radEveryDisplay.Checked Then

                '' Every display:
                Dim isNoError As Boolean = True
                ' The loop stops at the first display whose divide is ZERO; if only display 2 is
                ' unset, tab index 1 is selected and its combo box focused.
                For i As Integer = 0 To _ucDisplays.Count - 1
                    If _ucDisplays(i).Divide = DIVIDE_SCREEN_MODE.ZERO Then
                        '' 画面分割数を選択してください。
                        ErrorMsgBox(MSG_ERR_DIVIDE)
                        tabctrlDisplays.SelectTab(i)
                        _ucDisplays(i).cboScreens.Focus()
                        isNoError = False
                        Exit For
                    End If
                Next
                If isNoError = False Then
                    Return False
                End If

            End If
        Else
            '' Single display:
            Dim isNoError As Boolean = True
            ' With one screen the per-display panels are checked, because GetConfigInfo saves
            ' per-display mode in that case.
            For i As Integer = 0 To _ucDisplays.Count - 1
                If _ucDisplays(i).Divide = DIVIDE_SCREEN_MODE.ZERO Then
                    '' 画面分割数を選択してください。
                    ErrorMsgBox(MSG_ERR_DIVIDE)
                    tabctrlDisplays.SelectTab(i)
                    _ucDisplays(i).cboScreens.Focus()
                    isNoError = False
                    Exit For
                End If
            Next
            If isNoError = False Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' GetConfigInfo's result is ignored; the Boolean from _cnf.Save decides whether Save shows the
    ''' write error.
    ''' </summary>
    Private Function SaveData() As Boolean

        '' Term setting Information:
        GetConfigInfo(_cnf.Item)

        '' Save settings information on screen:
        Return _cnf.Save()

    End Function

    ''' <summary>
    ''' Keeps every panel's folder equal to the given path; Browse and Clear call it after changing
    ''' the text box.
    ''' </summary>
    Private Sub UpdateExPath(path As String)
        _ucAllDisplay.ExPath = path
        For i As Integer = 0 To _ucDisplays.Count - 1
            _ucDisplays(i).ExPath = path
        Next
    End Sub

#End Region

End Class
