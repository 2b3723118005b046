Imports System.Threading
Imports SiteRescueExtractor.Models

Namespace Services.Exporters

    ''' <summary>
    ''' クロール結果を任意の形式で出力するためのエクスポーターインターフェースです。
    ''' 将来の出力形式追加（例: SQL、軽量ZIP、過去版リンク修正ZIP など）に備え、
    ''' 共通の入力（SiteRescueResult / CrawlOptions）と非同期インターフェースを規約します。
    ''' </summary>
    Public Interface ISiteExporter

        ''' <summary>
        ''' UI表示やログ出力に使う、出力形式の名称です。
        ''' </summary>
        ReadOnly Property ExporterName As String

        ''' <summary>
        ''' クロール結果を <paramref name="outputDirectory"/> 配下へ書き出します。
        ''' 大量の画像バイナリを扱う処理のため、<see cref="Task"/> を返す非同期APIとし、
        ''' UIスレッドをブロックしない設計とします。
        ''' </summary>
        Function ExportAsync(result As SiteRescueResult,
                             outputDirectory As String,
                             options As CrawlOptions,
                             progress As IProgress(Of CrawlProgressInfo),
                             cancellationToken As CancellationToken) As Task

    End Interface

End Namespace
