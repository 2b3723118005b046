' Collects the outcome of one extraction run: its source and start point, when it started and
' finished, whether it was cancelled, the extracted pages, the de-duplicated images across them,
' and the logs and error count.
Namespace Models

    Public Class SiteRescueResult
        Public Property SourceMode As ExtractionSourceMode = ExtractionSourceMode.OnlineUrl
        Public Property RootTarget As String = String.Empty ' フォルダパスまたは起点 URL
        Public Property StartedAt As Date = Date.Now
        Public Property CompletedAt As Date = Date.Now
        Public Property WasCancelled As Boolean = False

        ''' <summary>抽出されたページの一覧</summary>
        Public Property Pages As New List(Of PageAsset)()

        ''' <summary>重複排除された全ユニーク画像一覧</summary>
        Public Property UniqueImages As New List(Of ImageAsset)()

        Public Property Logs As New List(Of String)()
        Public Property ErrorCount As Integer = 0
    End Class
End Namespace
