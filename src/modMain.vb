''' <summary>
''' スクリーンセーバーの起動処理と、各フォームが共通で使う設定・メッセージです.
''' </summary>
Module modMain

    '***********************************************************************************************
    ' Module level variables define:
    '***********************************************************************************************
#Region "Module level variables define"

    '' The configuration file: <ApplicationData>/ssPlus/ssPlus.xml
    Public gSetting As New clsXmlFile(Of clsConfig)(IO.Path.Combine( _
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ssPlus", "ssPlus.xml"))

#End Region

#Region "Main"

    ''' <summary>
    ''' スクリーンセーバーの引数 ("/x &lt;n&gt;" または "/x:&lt;n&gt;") に応じて起動します.
    ''' </summary>
    ''' <param name="args">/s: 実行, /p &lt;hwnd&gt;: プレビュー, /t: テスト, それ以外: 設定</param>
    <STAThread()>
    Public Sub Main(ByVal args As String())

        Application.EnableVisualStyles()

        Dim cmd As String = If(args.Length > 0, args(0).ToLower(), String.Empty)
        Dim arg As String = If(args.Length > 1, args(1), String.Empty)
        If cmd.Contains(":") Then
            arg = cmd.Substring(cmd.IndexOf(":") + 1)
            cmd = cmd.Substring(0, cmd.IndexOf(":"))
        End If

        Select Case cmd
            Case "/s"
                '' スクリーンセーバーの実行:
                Call New frmMulti().Run()
            Case "/p"
                '' プレビュー:
                Call New frmMulti().Preview(New IntPtr(CLng(arg)))
            Case "/t"
                '' テストモード:
                Call New frmMulti().Test()
            Case Else
                '' 設定画面 (/c):
                Application.Run(New frmConfig)
        End Select

    End Sub

#End Region

#Region "Method define:"

    ''' <summary>
    ''' アプリケーション名 (アセンブリのタイトル) を返します.
    ''' </summary>
    Public Function GetAppName() As String
        Return My.Application.Info.Title
    End Function

    ''' <summary>
    ''' エラーメッセージを表示します.
    ''' </summary>
    Public Sub ErrorMsgBox(ByVal msg As String)
        MessageBox.Show(msg, GetAppName(), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' 問い合わせメッセージを表示し、押されたボタンを返します.
    ''' </summary>
    Public Function QuesMsgBox(ByVal msg As String) As DialogResult
        Return MessageBox.Show(msg, GetAppName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

#End Region

End Module
