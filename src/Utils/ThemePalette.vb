Namespace Utils

    ''' <summary>
    ''' アプリ全体で使う配色の単一定義。リンク色はライト用（明るいスキン上で読める濃い青）と
    ''' ダーク用（暗いスキン上で読める明るい青）を分け、状態色は文字色と、その下に敷く淡い背景色の組で持つ。
    ''' </summary>
    Public NotInheritable Class ThemePalette

        Private Sub New()
        End Sub

        ' 強調色（開始ボタン・保存ボタン）
        Public Shared ReadOnly AccentBlue As Color = Color.FromArgb(0, 99, 190)
        Public Shared ReadOnly AccentTeal As Color = Color.FromArgb(0, 128, 118)

        ' リンク色：明るいスキン用
        Public Shared ReadOnly LinkLightNormal As Color = Color.FromArgb(0, 84, 166)
        Public Shared ReadOnly LinkLightHover As Color = Color.FromArgb(0, 52, 120)

        ' リンク色：暗いスキン用
        Public Shared ReadOnly LinkDarkNormal As Color = Color.FromArgb(122, 184, 255)
        Public Shared ReadOnly LinkDarkHover As Color = Color.FromArgb(176, 214, 255)

        ' 補足テキスト
        Public Shared ReadOnly TextSecondary As Color = Color.FromArgb(104, 110, 118)

        ' 状態色（エラー：赤 / 注意：琥珀 / 成功：緑）。Back は Text の下に敷く淡い色。
        Public Shared ReadOnly StatusErrorText As Color = Color.FromArgb(190, 30, 45)
        Public Shared ReadOnly StatusErrorBack As Color = Color.FromArgb(253, 232, 234)
        Public Shared ReadOnly StatusWarningText As Color = Color.FromArgb(150, 96, 0)
        Public Shared ReadOnly StatusWarningBack As Color = Color.FromArgb(255, 244, 214)
        Public Shared ReadOnly StatusSuccessText As Color = Color.FromArgb(24, 120, 56)
        Public Shared ReadOnly StatusSuccessBack As Color = Color.FromArgb(230, 245, 234)

    End Class

End Namespace
