' Holds the application's names and public web addresses as constants, and offers shared helpers
' that report the assembly version, open web pages or shell targets, and load the window icon.
' Every open request goes through TryStartShell, which hands the target to the shell's file
' association. When that fails, the caller shows an information box that repeats the target so the
' user can open it by hand. The icon is looked up under a lock on the first call, and the result
' is cached for all later calls, including a Nothing result.
Imports System.IO
Imports System.Reflection

Namespace Utils

    ''' <summary>アプリ名・アイコン・公式 URL などの単一定義</summary>
    Public NotInheritable Class AppBranding

        Public Const OfficialName As String = "公開サイト丸ごと救出・引っ越し素材ツール by WELDALIA"
        Public Const ShortName As String = "公開サイト丸ごと救出・引っ越し素材ツール"
        Public Const OnlineManualUrl As String = "https://vendor.example/help/site-rescue-extractor.html"
        Public Const LatestVersionUrl As String = "https://vendor.example/freesoft/"
        Public Const DalrilinOfficialUrl As String = "https://vendor.example/"

        Public Const StatusCreditText As String = "提供：HP作成ソフト WELDALIA（https://vendor.example/）"

        ''' <summary>
        ''' The private constructor prevents instances; every member is shared.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function GetDisplayVersion() As String
            Dim ver As Version = Assembly.GetExecutingAssembly().GetName().Version
            If ver Is Nothing Then
                Return "1.0.0"
            End If
            Return $"{ver.Major}.{ver.Minor}.{ver.Build}"
        End Function

        Public Shared Sub OpenOnlineManualPage()
            OpenWebPage(OnlineManualUrl)
        End Sub

        Public Shared Sub OpenLatestVersionPage()
            OpenWebPage(LatestVersionUrl)
        End Sub

        Public Shared Sub OpenDalrilinOfficialSite()
            OpenWebPage(DalrilinOfficialUrl)
        End Sub

        ''' <summary>URL、フォルダ、ローカルファイルなどを Windows の関連付けで開く</summary>
        Public Shared Sub OpenShellTarget(target As String)
            ' Blank or whitespace targets are ignored silently, with no message shown.
            If String.IsNullOrWhiteSpace(target) Then Return
            If Not TryStartShell(target) Then
                ShowOpenFailedMessage($"次の場所を開けませんでした。エクスプローラー等から直接開いてください。{Environment.NewLine}{Environment.NewLine}{target}")
            End If
        End Sub

        Private Shared Sub OpenWebPage(url As String)
            If Not TryStartShell(url) Then
                ShowOpenFailedMessage($"ブラウザーを起動できませんでした。お使いのブラウザーのアドレス欄に次のURLを入力して開いてください。{Environment.NewLine}{Environment.NewLine}{url}")
            End If
        End Sub

        Private Shared Function TryStartShell(target As String) As Boolean
            Try
                ' UseShellExecute lets the shell choose the program by association, so a URL opens
                ' in the default browser and a folder opens in the file explorer.
                Dim psi = New ProcessStartInfo(target) With {.UseShellExecute = True}
                ' The returned Process can be Nothing when the shell reuses an existing process,
                ' and it is disposed at once; the launched program keeps running.
                Using p As Process = Process.Start(psi)
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Shared Sub ShowOpenFailedMessage(message As String)
            Try
                ' Form.ActiveForm can be Nothing when none of this application's forms is active;
                ' errors from showing the box are swallowed, so a failed open never reaches the
                ' caller.
                DevExpress.XtraEditors.XtraMessageBox.Show(
                    Form.ActiveForm,
                    message,
                    ShortName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
            Catch
            End Try
        End Sub

        Private Shared ReadOnly _iconLock As New Object()
        Private Shared _cachedAppIcon As Icon = Nothing
        Private Shared _iconLoadAttempted As Boolean = False

        ''' <summary>
        ''' アプリケーション／関連フォームのタイトルバーに表示するアイコン。
        ''' 埋め込みリソース（XXX.app.ico）を優先、なければ実行ファイルから関連付けアイコンを取得する。
        ''' </summary>
        Public Shared Function GetApplicationIcon() As Icon
            SyncLock _iconLock
                ' The flag is set before the load is tried, so a failed load is never retried and
                ' later calls return the cached Nothing.
                If _iconLoadAttempted Then
                    Return _cachedAppIcon
                End If
                _iconLoadAttempted = True

                Try
                    Dim asm As Assembly = Assembly.GetExecutingAssembly()
                    Dim resourceName As String = Nothing

                    ' リソース名を自動検索（末尾で比較・大文字小文字無視）
                    For Each name In asm.GetManifestResourceNames()
                        If name.EndsWith(".app.ico", StringComparison.OrdinalIgnoreCase) Then
                            resourceName = name
                            Exit For
                        End If
                    Next

                    If Not String.IsNullOrEmpty(resourceName) Then
                        Using stream As Stream = asm.GetManifestResourceStream(resourceName)
                            If stream IsNot Nothing Then
                                _cachedAppIcon = New Icon(stream)
                                Return _cachedAppIcon
                            End If
                        End Using
                    End If
                Catch
                End Try

                Try
                    ' This is the fallback: the icon associated with the running executable file.
                    If Not String.IsNullOrEmpty(Application.ExecutablePath) AndAlso File.Exists(Application.ExecutablePath) Then
                        _cachedAppIcon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
                    End If
                Catch
                End Try

                Return _cachedAppIcon
            End SyncLock
        End Function

    End Class

End Namespace
