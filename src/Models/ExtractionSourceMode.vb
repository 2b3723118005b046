Option Strict On
Option Explicit On

Namespace Models

    ''' <summary>
    ''' 本ツールは、公開中のWebサイトから回収する「オンラインURL方式」を標準として、
    ''' 手元に残っているHTMLファイル群（過去の公開フォルダ）から回収する「オフラインフォルダ方式」
    ''' を副次的に併用できる設計とする。
    ''' 本列挙型は両者を明示的に区別するためのモードです。
    ''' </summary>
    Public Enum ExtractionSourceMode

        ''' <summary>
        ''' オンラインURL方式。公開サイトをクロールして回収・復元します（推奨・主軸）。
        ''' </summary>
        OnlineUrl = 0

        ''' <summary>
        ''' オフラインフォルダ方式。ローカルフォルダに残っているHTML群から回収します（副次利用）。
        ''' </summary>
        OfflineFolder = 1

    End Enum

End Namespace
