''' <summary>
''' 1 つのディスプレイ (または全体) の設定: 画面分割数と、分割画面毎のスクリーンセーバーを選びます.
''' </summary>
Public Class ucConfig

    '***********************************************************************************************
    ' Constant define:
    '***********************************************************************************************
#Region "Constant define"

    '' スクリーンセーバーの選択欄の配置 (1 列の行数、行の高さ、列の幅):
    Const SAVER_ROWS As Integer = 8
    ''' <summary>
    ''' Pane i goes in column i \ SAVER_ROWS and row i Mod SAVER_ROWS, so columns hold 8 choosers
    ''' each.
    ''' </summary>
    Const SAVER_ROW_HEIGHT As Integer = 28
    Const SAVER_COL_WIDTH As Integer = 420

#End Region

    '***********************************************************************************************
    ' Module level variables define:
    '***********************************************************************************************
#Region "Module level variables define"

    '' スクリーンセーバーの場所と、そこにあるスクリーンセーバー (*.scr):
    Private _exPath As String = String.Empty
    ''' <summary>
    ''' These are full paths, sorted. Chooser item k (k ≥ 1) stands for _files(k - 1), and item 0 is
    ''' the blank choice. SetSaverItems and both sides of List depend on this offset of one.
    ''' </summary>
    Private _files() As String = {}

    '' 分割画面毎のスクリーンセーバーの選択欄:
    Private _savers As New List(Of ComboBox)

#End Region

#Region "Property"

    '' スクリーンの番号 (ディスプレイ全体は -1):
    Public Property DisplayIndex As Integer

    ''' <summary>
    ''' スクリーンセーバーの場所: 設定するとそのフォルダーのスクリーンセーバーを選択欄に並べます.
    ''' </summary>
    Public Property ExPath As String
        Get
            Return _exPath
        End Get
        Set(value As String)
            _exPath = value
            ' An empty or missing folder leaves no files, so each chooser then offers only the
            ' blank item.
            If String.IsNullOrEmpty(value) = False AndAlso IO.Directory.Exists(value) Then
                _files = IO.Directory.GetFiles(value, "*.scr")
                ' The sort fixes the chooser order, whatever order GetFiles returns.
                Array.Sort(_files)
            Else
                _files = New String() {}
            End If
            ' Refilling resets each chooser to the blank item, so earlier choices are lost. ExPath
            ' has to be set before List.
            For Each cbo As ComboBox In _savers
                SetSaverItems(cbo)
            Next
        End Set
    End Property

    ''' <summary>
    ''' 画面分割数 (未選択は ZERO): 設定すると選択欄を作り直します.
    ''' </summary>
    Public Property Divide As DIVIDE_SCREEN_MODE
        Get
            ' Before anything is selected the index is -1, and the property reads ZERO.
            If cboScreens.SelectedIndex < 0 Then Return DIVIDE_SCREEN_MODE.ZERO
            ' The items are number texts. CInt turns "4" into 4, which casts to FOUR.
            Return CType(CInt(cboScreens.SelectedItem), DIVIDE_SCREEN_MODE)
        End Get
        Set(value As DIVIDE_SCREEN_MODE)
            ' The text is looked up, so FOUR finds "4". A value whose text is not listed gives -1
            ' and clears the selection. A change of index raises SelectedIndexChanged, which
            ' rebuilds the choosers.
            cboScreens.SelectedIndex = cboScreens.Items.IndexOf(CInt(value).ToString())
        End Set
    End Property

    ''' <summary>
    ''' 分割画面の順のスクリーンセーバー (空の分割画面は FileName が ""). Nothing はすべて空にします.
    ''' </summary>
    Public Property List As List(Of clsSSInfo)
        Get
            Dim ret As New List(Of clsSSInfo)
            For Each cbo As ComboBox In _savers
                ' Item 0 gives "" and item k gives _files(k - 1). With files a.scr and b.scr,
                ' selection 2 yields the b.scr path.
                ret.Add(New clsSSInfo With {.FileName = If(cbo.SelectedIndex > 0, _files(cbo.SelectedIndex - 1), String.Empty)})
            Next
            Return ret
        End Get
        Set(value As List(Of clsSSInfo))
            For i As Integer = 0 To _savers.Count - 1
                ' Entries beyond the number of choosers are ignored, and choosers with no entry
                ' are set to blank.
                If value IsNot Nothing AndAlso i < value.Count Then
                    ' IndexOf returns -1 for a name not in _files, including "", so adding 1 lands
                    ' on the blank item. A file at position 1 selects item 2.
                    _savers(i).SelectedIndex = Array.IndexOf(_files, value(i).FileName) + 1
                Else
                    _savers(i).SelectedIndex = 0
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' このディスプレイの設定情報です.
    ''' </summary>
    Public Property DisplayInfo As clsDisplayInfo
        Get
            ' The result is built fresh from the controls on each read, so later edits in the
            ' control do not change it.
            Dim info As New clsDisplayInfo With {.Index = DisplayIndex, .Divide = Divide}
            info.Saver.List = List
            Return info
        End Get
        Set(value As clsDisplayInfo)
            DisplayIndex = value.Index
            ' Divide comes before List because a change of Divide rebuilds the choosers and would
            ' discard selections made first.
            Divide = value.Divide
            List = value.Saver.List
        End Set
    End Property

#End Region

#Region "Control Event"

    ''' <summary>
    ''' 画面分割数が変わったら、分割画面の数だけ選択欄を作り直します.
    ''' </summary>
    Private Sub cboScreens_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboScreens.SelectedIndexChanged
        ' Disposing a control removes it from pnlSavers, so index 0 always holds the next label or
        ' chooser until the panel is empty.
        Do While pnlSavers.Controls.Count > 0
            pnlSavers.Controls(0).Dispose()
        Loop
        ' The list still held the disposed choosers.
        _savers.Clear()

        For i As Integer = 0 To CInt(Divide) - 1
            ' For example, i = 9 under SIXTEEN gives column 1 and row 1, so the position is (420,
            ' 28).
            Dim pos As New Point(SAVER_COL_WIDTH * (i \ SAVER_ROWS), SAVER_ROW_HEIGHT * (i Mod SAVER_ROWS))
            Dim lbl As New Label With {.Text = String.Format("{0}:", i + 1), .AutoSize = True, _
                                       .Location = New Point(pos.X, pos.Y + 3)}
            Dim cbo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, _
                                          .Location = New Point(pos.X + 30, pos.Y), .Width = 360}
            SetSaverItems(cbo)
            pnlSavers.Controls.Add(lbl)
            pnlSavers.Controls.Add(cbo)
            _savers.Add(cbo)
        Next
    End Sub

#End Region

#Region "Method define:"

    ''' <summary>
    ''' 選択欄に、空の選択とスクリーンセーバーの名前を並べます.
    ''' </summary>
    Private Sub SetSaverItems(cbo As ComboBox)
        ' Clearing the items also clears the selection. The blank item is then selected at the
        ' end.
        cbo.Items.Clear()
        cbo.Items.Add(String.Empty)
        For Each file As String In _files
            cbo.Items.Add(IO.Path.GetFileNameWithoutExtension(file))
        Next
        cbo.SelectedIndex = 0
    End Sub

#End Region

End Class
