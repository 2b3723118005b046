' Parses robots.txt text into flat disallow and allow lists plus a crawl delay, for one bot token,
' and then answers whether a URI may be fetched. Parse keeps the rules of every group whose
' User-agent is "*" or contains the token, so rules from several groups are merged. Parse must run
' before IsAllowed, and each call replaces the previous state. IsAllowed gives the longest
' matching rule priority, tries each rule against both the escaped and the percent-decoded path,
' and uses PathMatchesRule for the '*' and '$' handling.
Imports System.Globalization

Namespace Services
    ''' <summary>
    '''   サイトの robots.txt の内容を解析し、取得が禁じられていないかどうかを確認する。
    '''   対応範囲は通常の取得に必要な部分、すなわち対象となる利用者種別（User-agent）と
    '''   disallow・allow のパスの既定だけである。ワイルドカードは robots.txt の標準的な意味で解釈
    '''   する。allow と disallow のパスが重なる場合は、文字数のより長い方しか適用されない。
    '''   取得間隔設定（Crawl-delay遅延）は、取得の間隔に適用される。
    '''   同じホストへの連続する要求に備えて、長くなりすぎないよう30秒で打ち切る。
    ''' </summary>
    Public Class RobotsTxtGuard
        ''' <summary>
        ''' Longer Crawl-delay values are cut down to this many seconds.
        ''' </summary>
        Private Const MaxCrawlDelaySeconds As Double = 30

        Private ReadOnly _disallowRules As New List(Of String)
        Private ReadOnly _allowRules As New List(Of String)

        ''' <summary>
        ''' The largest delay over all applicable groups, in milliseconds. For example, "0.5" gives
        ''' 500 and "45" is capped to 30000.
        ''' </summary>
        Public Property CrawlDelayMilliseconds As Integer = 0

        Public Sub Parse(robotsContent As String, botToken As String)
            _disallowRules.Clear()
            _allowRules.Clear()
            CrawlDelayMilliseconds = 0
            If String.IsNullOrWhiteSpace(robotsContent) Then Return

            Dim applies = False
            Dim inGroup = False
            For Each rawLine In robotsContent.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
                Dim commentIndex = rawLine.IndexOf("#"c)
                Dim line = (If(commentIndex >= 0, rawLine.Substring(0, commentIndex), rawLine)).Trim()
                If String.IsNullOrEmpty(line) Then
                    inGroup = False
                    Continue For
                End If

                Dim colon = line.IndexOf(":"c)
                If colon <= 0 Then Continue For
                Dim field = line.Substring(0, colon).Trim().ToLowerInvariant()
                Dim value = line.Substring(colon + 1).Trim()

                Select Case field
                    Case "user-agent"
                        ' Consecutive User-agent lines form one group, so applies is reset only at
                        ' the first of them, and the group applies if any of its agents matches.
                        ' Blank lines and any other field end the run.
                        If Not inGroup Then applies = False
                        ' The token is matched as a case-insensitive substring of the User-agent
                        ' value, not as an exact name.
                        If value = "*" OrElse (Not String.IsNullOrEmpty(botToken) AndAlso value.IndexOf(botToken, StringComparison.OrdinalIgnoreCase) >= 0) Then
                            applies = True
                        End If
                        inGroup = True

                    Case Else
                        inGroup = False
                        ' Rule lines that follow a non-matching group, or appear before any
                        ' User-agent line, are dropped.
                        If Not applies Then Continue For
                        Select Case field
                            Case "disallow"
                                ' An empty Disallow or Allow adds nothing, so it never blocks or
                                ' frees any path.
                                If String.IsNullOrEmpty(value) Then Continue For
                                _disallowRules.Add(value)
                            Case "allow"
                                If String.IsNullOrEmpty(value) Then Continue For
                                _allowRules.Add(value)
                            Case "crawl-delay"
                                Dim seconds As Double = 0
                                If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, seconds) AndAlso seconds > 0 Then
                                    Dim capped = Math.Min(seconds, MaxCrawlDelaySeconds)
                                    CrawlDelayMilliseconds = Math.Max(CrawlDelayMilliseconds, CInt(capped * 1000))
                                End If
                        End Select
                End Select
            Next
        End Sub

        Public Function IsAllowed(uri As Uri) As Boolean
            ' With no disallow rules nothing can block a URI, so the allow list is not consulted.
            If uri Is Nothing OrElse _disallowRules.Count = 0 Then Return True
            Dim pathAndQuery As String = uri.PathAndQuery
            ' The decoded form lets a rule written with raw characters match a path that Uri has
            ' percent-escaped, and the reverse.
            Dim decodedPath As String = System.Uri.UnescapeDataString(pathAndQuery)

            Dim bestDisallow As Integer = -1
            Dim bestAllow As Integer = -1
            For Each rule In _disallowRules
                If MatchesRuleInEitherForm(pathAndQuery, decodedPath, rule) Then
                    bestDisallow = Math.Max(bestDisallow, rule.Length)
                End If
            Next
            If bestDisallow < 0 Then Return True

            For Each rule In _allowRules
                If MatchesRuleInEitherForm(pathAndQuery, decodedPath, rule) Then
                    bestAllow = Math.Max(bestAllow, rule.Length)
                End If
            Next

            ' Rule length is the length of the raw rule text, including '*' and '$', and ties go
            ' to allow. With Disallow /private (8) and Allow /private/open (13), /private/open/x
            ' is allowed because 13 ≥ 8.
            Return bestAllow >= bestDisallow
        End Function

        Private Shared Function MatchesRuleInEitherForm(escapedPath As String, decodedPath As String, rule As String) As Boolean
            If PathMatchesRule(escapedPath, rule) Then Return True
            ' The rule is decoded too, so both strings are compared in the same form.
            Return PathMatchesRule(decodedPath, Uri.UnescapeDataString(rule))
        End Function

        ''' <summary>
        '''   リクエストの経路が、robots.txt の記述と一致するかを調べる。
        '''   記述はパターンであり、先頭からの一致が既定である。
        '''   以下の特殊な記法がある。
        '''   <list type="bullet">
        '''     <item><description><c>*</c> — 0 文字以上の任意の文字（正規表現の .* にあたる）。</description></item>
        '''     <item>
        '''       <description>
        '''         <c>$</c> — パターンの末尾に付いている場合、URL の末端にアンカーする。
        '''         付いていない場合、<c>$</c> は単なる文字として扱う。
        '''       </description>
        '''     </item>
        '''   </list>
        ''' </summary>
        Private Shared Function PathMatchesRule(pathAndQuery As String, rule As String) As Boolean
            If String.IsNullOrEmpty(rule) Then Return False
            Dim pattern = rule
            Dim anchored = pattern.EndsWith("$", StringComparison.Ordinal)
            If anchored Then pattern = pattern.Substring(0, pattern.Length - 1)

            ' Without '*' the rule is a plain prefix, or an exact match of the whole path and
            ' query when it ends in '$'.
            If Not pattern.Contains("*") Then
                Return If(anchored,
                          String.Equals(pathAndQuery, pattern, StringComparison.Ordinal),
                          pathAndQuery.StartsWith(pattern, StringComparison.Ordinal))
            End If

            ' Empty segments from a leading, trailing or doubled '*' are skipped. A rule starting
            ' with '*' therefore never reaches the segment-0 start check.
            Dim segments = pattern.Split({"*"c}, StringSplitOptions.None)
            Dim lastSegmentIndex = segments.Length - 1
            Dim searchFrom = 0
            For segmentIndex = 0 To lastSegmentIndex
                Dim segment = segments(segmentIndex)
                If String.IsNullOrEmpty(segment) Then Continue For

                Dim matchIndex As Integer
                If anchored AndAlso segmentIndex = lastSegmentIndex Then
                    matchIndex = pathAndQuery.Length - segment.Length
                    If matchIndex < searchFrom OrElse Not pathAndQuery.EndsWith(segment, StringComparison.Ordinal) Then
                        Return False
                    End If
                Else
                    matchIndex = pathAndQuery.IndexOf(segment, searchFrom, StringComparison.Ordinal)
                    If matchIndex < 0 Then Return False
                End If

                ' The first segment must sit at position 0, which keeps the rule a match from the
                ' start of the path.
                If segmentIndex = 0 AndAlso matchIndex <> 0 Then Return False
                searchFrom = matchIndex + segment.Length
            Next
            Return True
        End Function
    End Class
End Namespace
