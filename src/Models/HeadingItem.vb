' Holds one heading and renders it indented by its level.
Namespace Models
Public Class HeadingItem
    Public Property Level As Integer = 1
    Public Property TagName As String = "H1"
    Public Property Text As String = String.Empty

    Public ReadOnly Property IndentedDisplay As String
        Get
            ' Level 3 gives two full-width spaces, and levels below 1 give none.
            Dim indent As String = New String("　"c, Math.Max(0, Level - 1))
            Return $"{indent}[{TagName}] {Text}"
        End Get
    End Property
End Class
End Namespace
