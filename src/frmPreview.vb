''' <summary>
''' Preview body: a label fills the form and shows the application description.
''' </summary>
Public Class frmPreview
    Inherits ssBase

    ''' <summary>
    ''' 標準コンストラクタ
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、コンポーネント デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        lblCaption.Text = My.Application.Info.Description

    End Sub

End Class
