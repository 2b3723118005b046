' Carries one progress report from a crawl: page counts, the current target and phase, the most
' recently processed page, a log line and a percentage.
Namespace Models
Public Class CrawlProgressInfo
    Public Property ProcessedPages As Integer = 0
    Public Property TotalQueuedOrTarget As Integer = 0
    Public Property MaxPages As Integer = 0
    Public Property CurrentTarget As String = String.Empty
    Public Property PhaseMessage As String = String.Empty
    Public Property LatestPage As PageAsset = Nothing
    Public Property LogLine As String = String.Empty
    Public Property Percentage As Integer = 0
End Class
End Namespace
