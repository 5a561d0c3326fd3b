''' <summary>
''' 設定情報: スクリーンセーバーの場所、マルチディスプレイ対応の選択、ディスプレイ毎の画面分割.
''' </summary>
Public Class clsConfig

    '' スクリーンセーバーの場所:
    Public Property ExPath As String = String.Empty

    '' True: ディスプレイ毎 / False: ディスプレイ全体
    Public Property EveryDisplay As Boolean = True

    '' ディスプレイ毎の設定 (ディスプレイ全体の場合は 1 件):
    Public Property DisplayList As New List(Of clsDisplayInfo)

End Class

''' <summary>
''' 1 つのディスプレイ (または全体) の画面分割とスクリーンセーバーです.
''' </summary>
Public Class clsDisplayInfo

    '' スクリーンの番号 (ディスプレイ全体は -1):
    Public Property Index As Integer

    '' 画面分割数:
    Public Property Divide As DIVIDE_SCREEN_MODE

    '' 分割画面毎のスクリーンセーバー:
    Public Property Saver As New clsSSList

End Class

''' <summary>
''' 分割画面の順に並んだスクリーンセーバーです.
''' </summary>
Public Class clsSSList

    Public Property List As New List(Of clsSSInfo)

End Class

''' <summary>
''' 画面分割数 (値が分割画面の数です).
''' </summary>
Public Enum DIVIDE_SCREEN_MODE
    ZERO = 0
    ONE = 1
    TWO = 2
    FOUR = 4
    SIX = 6
    EIGHT = 8
    NINE = 9
    TEN = 10
    THIRTEEN = 13
    SIXTEEN = 16
End Enum
