''' <summary>
''' XML ファイルに保存される設定情報です. 読めないファイルは新しい設定として扱います.
''' </summary>
''' <typeparam name="T">保存する設定のクラス</typeparam>
Public Class clsXmlFile(Of T As New)

    '' The file path:
    Private _path As String

    '' The settings:
    Public Property Item As T

    ''' <summary>
    ''' 設定ファイルを読み込みます.
    ''' </summary>
    ''' <param name="path">設定ファイルのパス</param>
    Public Sub New(ByVal path As String)
        _path = path
        Try
            Using sr As New IO.StreamReader(path)
                Item = CType(New Xml.Serialization.XmlSerializer(GetType(T)).Deserialize(sr), T)
            End Using
        Catch ex As Exception
            '' 無い、または読めないファイル:
            Item = New T
        End Try
    End Sub

    ''' <summary>
    ''' 設定ファイルを保存します.
    ''' </summary>
    ''' <returns>True(O.K) / False(Error)</returns>
    Public Function Save() As Boolean
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            Using sw As New IO.StreamWriter(_path)
                Call New Xml.Serialization.XmlSerializer(GetType(T)).Serialize(sw, Item)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
