' Tracks one image found during a crawl: where it came from, how it is named and saved, its
' downloaded bytes and status, and a readable size string.
Namespace Models
Public Class ImageAsset
    Public Property SourceUrl As String = String.Empty
    Public Property NormalizedKey As String = String.Empty
    Public Property OriginalFileName As String = String.Empty
    Public Property SavedFileName As String = String.Empty
    Public Property AltText As String = String.Empty
    Public Property ContentType As String = String.Empty
    Public Property FileSizeBytes As Long = 0
    Public Property IsDownloaded As Boolean = False
    Public Property StatusMessage As String = "待機中"
    Public Property ImageData As Byte() = Nothing
    Public Property LocalSourceFilePath As String = String.Empty
    Public Property ReferrerPageUrl As String = String.Empty

    Public ReadOnly Property FileSizeDisplay As String
        Get
            ' Zero or negative sizes show as a dash, and so does the default size of 0.
            If FileSizeBytes <= 0 Then
                Return "-"
            End If

            If FileSizeBytes < 1024 Then
                Return $"{FileSizeBytes} B"
            End If

            ' Sizes from 1024 bytes up to just under 1 MiB show as KB with one decimal, so 1536
            ' bytes gives 1.5 KB. Larger sizes show as MB with two decimals.
            If FileSizeBytes < 1024 * 1024 Then
                Return $"{FileSizeBytes / 1024.0:F1} KB"
            End If

            Return $"{FileSizeBytes / (1024.0 * 1024.0):F2} MB"
        End Get
    End Property
End Class
End Namespace
