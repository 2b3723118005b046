Namespace Models

    ''' <summary>
    ''' 1ページぶんの抽出結果を表すモデルです。
    ''' ファイル名（Flat パス）のままではなく、
    ''' ・管理用：Index/NodeId/ParentNodeId/DisplaySegment
    ''' ・サイト再現用：Url/RelativePath
    ''' を両立して保持します。
    ''' </summary>
    Public Class PageAsset

        ''' <summary>
        ''' サイト内での何番目のページか（1 始まり）。
        ''' 管理台帳の No に対応します。
        ''' </summary>
        Public Property Index As Integer = 0

        ''' <summary>
        ''' 安定識別子（例：/、/menu/、/menu/a.html）。RelativePath から決まります。
        ''' </summary>
        Public Property NodeId As String = String.Empty

        ''' <summary>
        ''' 親ページの NodeId。
        ''' ルートページの場合は空文字。
        ''' </summary>
        Public Property ParentNodeId As String = String.Empty

        ''' <summary>
        ''' ツリーで表示する短い名前（ファイル名、またはフォルダ名＋"/"）。
        ''' </summary>
        Public Property DisplaySegment As String = String.Empty

        ''' <summary>
        ''' 実ページ URL。案内掲示板などの再現に利用します。
        ''' </summary>
        Public Property Url As String = String.Empty

        ''' <summary>
        ''' ルートからの相対パス（例：/、/menu/suisi/index.html）。
        ''' </summary>
        Public Property RelativePath As String = "/"

        ''' <summary>
        ''' パス上の階層。ルートを 0 とします。
        ''' </summary>
        Public Property Depth As Integer = 0

        ''' <summary>
        ''' Title, MetaDescription and PrimaryH1 start as empty strings, so readers can use them
        ''' without a Nothing check unless someone assigns Nothing.
        ''' </summary>
        Public Property Title As String = String.Empty
        Public Property MetaDescription As String = String.Empty
        Public Property PrimaryH1 As String = String.Empty

        ''' <summary>
        ''' 見出し一覧（H1〜H6 相当）。
        ''' </summary>
        Public Property Headings As New List(Of HeadingItem)()

        ''' <summary>
        ''' 本文テキスト（後方互換用の平文ビュー）。
        ''' </summary>
        Public Property BodyText As String = String.Empty

        ''' <summary>
        ''' 見出し・本文・画像キャプションを区別した構造化本文テキスト。
        ''' </summary>
        Public Property StructuredBodyText As String = String.Empty
        ''' <summary>
        ''' CharacterCount is a separate stored value and is not recomputed when BodyText or
        ''' StructuredBodyText change.
        ''' </summary>
        Public Property CharacterCount As Integer = 0

        ''' <summary>
        ''' このページで検出した画像一覧。
        ''' </summary>
        Public Property Images As New List(Of ImageAsset)()

        ''' <summary>
        ''' 画像件数（プロパティ）。グリッドなど UI での利便用です。
        ''' </summary>
        Public ReadOnly Property ImageCount As Integer
            Get
                ' Images is settable and can be assigned Nothing, so the count falls back to 0
                ' instead of throwing.
                Return If(Images Is Nothing, 0, Images.Count)
            End Get
        End Property

        Public Property DiscoveredLinks As New List(Of String)()

        Public Property RawHtml As String = String.Empty
        Public Property EncodingName As String = "UTF-8"

        ''' <summary>
        ''' StatusCode and StatusText default to 200 and "OK", so an asset whose status is never set
        ''' reads as a successful fetch.
        ''' </summary>
        Public Property StatusCode As Integer = 200
        Public Property StatusText As String = "OK"
        Public Property IsVirtualDirectory As Boolean = False

        ' 既存互換・保存用ファイル名
        Public Property SavedTextFileName As String = String.Empty
        Public Property SavedRawHtmlFileName As String = String.Empty

        Public Property LocalSourceFilePath As String = String.Empty
        ''' <summary>
        ''' This defaults to the local time at construction, not to when the page was fetched,
        ''' unless it is overwritten.
        ''' </summary>
        Public Property ExtractedAt As Date = Date.Now

    End Class

End Namespace
