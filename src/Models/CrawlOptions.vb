' Holds the settings for one crawl, with defaults that apply to each new instance: online source
' mode, a 300 ms delay, two concurrent requests, 200 pages and a 20-second request timeout.
Namespace Models
Public Class CrawlOptions
    Public Property SourceMode As ExtractionSourceMode = ExtractionSourceMode.OnlineUrl
    Public Property StartUrl As String = String.Empty
    Public Property LocalRootFolder As String = String.Empty
    Public Property VirtualBaseUrl As String = "http://local-backup.example/"
    Public Property DelayMilliseconds As Integer = 300
    Public Property MaxConcurrency As Integer = 2
    Public Property MaxPages As Integer = 200
    Public Property DownloadImages As Boolean = True
    Public Property SaveRawHtml As Boolean = True
    Public Property RespectRobotsTxt As Boolean = True
    Public Property RequestTimeoutSeconds As Integer = 20
End Class
End Namespace
