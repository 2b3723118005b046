' Decodes raw HTML bytes to a string and reports the chosen encoding's name through a ByRef
' argument. DecodeHtml runs the checks in a fixed order, and the first one that settles the
' encoding wins: a byte order mark, then a charset declaration in the first 4096 bytes, then the
' header charset, then a guess. ExtractCharsetFromHead finds the declared name with the two shared
' regexes, and TryResolveEncoding maps names to Encoding objects. When nothing is declared,
' GuessLegacyJapaneseEncoding and IsValidUtf8 together choose between UTF-8 and the legacy
' Japanese code pages 50220, 51932 and 932.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Services
    ''' <summary>
    '''   HTML 本文の生のバイト列を文字列へ復号する際の復号方式の選定を行う。
    '''   優先順位の高い順で以下の手段を行う。
    '''   <list type="number">
    '''     <item>BOM（Byte Order Mark)が存在するか検査</item>
    '''     <item>先頭4KB以内の&lt;meta charset&gt;、または XML 宣言(&lt;?xml encoding=?&gt;) を読み取る</item>
    '''     <item>HTTP の Content-Type で指定されていること</item>
    '''     <item>UTF-8 かそれ以外(日本語)に仮定</item>
    '''   </list>
    ''' </summary>
    Public NotInheritable Class HtmlEncodingDetector
        ''' <summary>
        ''' The private constructor stops instances from being created, and every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The [^&gt;]+ part lets the match span other attributes, so both &lt;meta
        ''' charset="utf-8"&gt; and &lt;meta http-equiv="Content-Type" content="text/html;
        ''' charset=Shift_JIS"&gt; yield the name in group 1. The opening quote is optional, and the
        ''' name stops at the first character outside letters, digits, underscore and hyphen.
        ''' </summary>
        Private Shared ReadOnly MetaCharsetRegex As New Regex(
            "<meta[^>]+charset\s*=\s*[""']?\s*([a-zA-Z0-9_\-]+)",
            RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ''' <summary>
        ''' Unlike the meta pattern, the name must be quoted on both sides, as in &lt;?xml
        ''' version="1.0" encoding="EUC-JP"?&gt;.
        ''' </summary>
        Private Shared ReadOnly XmlEncodingRegex As New Regex(
            "<\?xml[^>]+encoding\s*=\s*[""']([a-zA-Z0-9_\-]+)[""']",
            RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ''' <summary>
        '''   生のバイト列を、宣言された文字符号化方式を用いて文字列へ復号する。
        ''' </summary>
        ''' <param name="rawBytes">生のバイト列。</param>
        ''' <param name="headerCharset">charset に対する Content-Type ヘッダーの値。宣言が見つからない場合にそれに替わり使われる。宣言と異なる可能性があるので、優先順位は上記のとおり</param>
        ''' <param name="detectedEncodingName">採用された復号方式の正規の名称が入る。この関数が成功した場合、文字列として値が必ず入る。</param>
        ''' <returns>復号された文字列。<paramref name="rawBytes"/> が null の場合は空文字列が返る。</returns>
        Public Shared Function DecodeHtml(rawBytes As Byte(),
                                           headerCharset As String,
                                           ByRef detectedEncodingName As String) As String
            ' This is set before anything else so that even the empty-input return leaves the
            ' ByRef argument holding a value.
            detectedEncodingName = "UTF-8"
            If rawBytes Is Nothing OrElse rawBytes.Length = 0 Then Return String.Empty

            ' BOM による判定
            If rawBytes.Length >= 3 AndAlso rawBytes(0) = &HEF AndAlso rawBytes(1) = &HBB AndAlso rawBytes(2) = &HBF Then
                detectedEncodingName = "UTF-8 (BOM)"
                ' The three BOM bytes are skipped so the returned text does not start with U+FEFF,
                ' and a BOM overrides any declaration or header.
                Return Encoding.UTF8.GetString(rawBytes, 3, rawBytes.Length - 3)
            ElseIf rawBytes.Length >= 2 AndAlso rawBytes(0) = &HFF AndAlso rawBytes(1) = &HFE Then
                detectedEncodingName = "UTF-16LE"
                Return Encoding.Unicode.GetString(rawBytes, 2, rawBytes.Length - 2)
            ElseIf rawBytes.Length >= 2 AndAlso rawBytes(0) = &HFE AndAlso rawBytes(1) = &HFF Then
                detectedEncodingName = "UTF-16BE"
                Return Encoding.BigEndianUnicode.GetString(rawBytes, 2, rawBytes.Length - 2)
            End If

            ' メタ宣言・XML 宣言の検出と、指定がない場合の自動推定
            Dim headLength As Integer = Math.Min(rawBytes.Length, 4096)
            ' Decoding as ASCII turns every byte above 0x7F into '?', but the ASCII-range
            ' declaration text survives in ASCII-compatible encodings, so the regexes can read it
            ' before the real encoding is known.
            Dim asciiHead As String = Encoding.ASCII.GetString(rawBytes, 0, headLength)

            Dim detectedName As String = ExtractCharsetFromHead(asciiHead)
            Dim selectedEncoding As Encoding = Nothing

            ' An in-document declaration beats the header charset, and the header is consulted
            ' only when the declaration is missing or names an encoding TryResolveEncoding cannot
            ' map.
            If Not String.IsNullOrWhiteSpace(detectedName) Then
                selectedEncoding = TryResolveEncoding(detectedName)
            End If

            If selectedEncoding Is Nothing AndAlso Not String.IsNullOrWhiteSpace(headerCharset) Then
                selectedEncoding = TryResolveEncoding(headerCharset)
            End If

            If selectedEncoding Is Nothing Then
                ' 宣言がない場合、自動判定（UTF-8を優先。不正なら旧日本語符号化へ推定差し戻し）する
                ' ただし ISO-2022-JP は 7 ビットのみで UTF-8 としても正しいため、そのエスケープ列を先に調べる
                Dim legacyGuess As Encoding = GuessLegacyJapaneseEncoding(rawBytes)
                ' ISO-2022-JP text is pure 7-bit and would also pass the UTF-8 check, so an
                ' escape-sequence hit (code page 50220) wins over UTF-8. Otherwise any well-formed
                ' UTF-8, including plain ASCII, is taken as UTF-8, and anything else falls back to
                ' the Shift_JIS/EUC-JP guess.
                If legacyGuess.CodePage <> 50220 AndAlso IsValidUtf8(rawBytes) Then
                    selectedEncoding = Encoding.UTF8
                Else
                    selectedEncoding = legacyGuess
                End If
            End If

            ' The reported name comes from WebName in upper case, so it may differ in spelling
            ' from the name found in the document or header.
            detectedEncodingName = selectedEncoding.WebName.ToUpperInvariant()
            Return selectedEncoding.GetString(rawBytes)
        End Function

        ''' <summary>
        '''   ASCII 変換された HTML 先頭部分から、charset 宣言を抽出する。
        ''' </summary>
        Private Shared Function ExtractCharsetFromHead(asciiHead As String) As String
            Dim match = MetaCharsetRegex.Match(asciiHead)
            If match.Success AndAlso match.Groups.Count > 1 Then
                Return match.Groups(1).Value.Trim()
            End If
            Dim xmlMatch = XmlEncodingRegex.Match(asciiHead)
            If xmlMatch.Success AndAlso xmlMatch.Groups.Count > 1 Then
                Return xmlMatch.Groups(1).Value.Trim()
            End If
            Return String.Empty
        End Function

        ''' <summary>
        '''   文字符号化方式名を .NET の組込符号化方式 Encoding へ対応付ける。
        ''' </summary>
        ''' <returns>解決できる場合は符号化方式、解決できない場合は null が返る。</returns>
        Private Shared Function TryResolveEncoding(charsetName As String) As Encoding
            If String.IsNullOrWhiteSpace(charsetName) Then Return Nothing
            ' Surrounding quotes and semicolons are stripped and the name is lowercased, so a
            ' header value like "Shift_JIS"; still lands on the shift_jis case.
            Dim key As String = charsetName.Trim().Trim(""""c, "'"c, ";"c).ToLowerInvariant()
            Select Case key
                Case "utf-8", "utf8"
                    Return Encoding.UTF8
                Case "shift_jis", "shift-jis", "sjis", "x-sjis", "ms932", "windows-31j", "cp932"
                    Return Encoding.GetEncoding(932)
                Case "euc-jp", "euc_jp", "x-euc-jp"
                    Return Encoding.GetEncoding(51932)
                Case "iso-2022-jp", "jis"
                    Return Encoding.GetEncoding(50220)
                Case Else
                    Try
                        ' GetEncoding throws for names it does not know, and that failure is
                        ' turned into Nothing so the caller can move on to the next source.
                        Return Encoding.GetEncoding(key)
                    Catch
                        Return Nothing
                    End Try
            End Select
        End Function

        ''' <summary>
        '''   指定された生のバイト列を、厳格設定で UTF-8 復号した場合、不正がないかチェックする。
        ''' </summary>
        Private Shared Function IsValidUtf8(bytes As Byte()) As Boolean
            Try
                Dim strictUtf8 As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)
                ' Only the throwing behaviour matters, and the count is discarded. Any invalid
                ' byte sequence, including a multi-byte sequence cut off at the end of the array,
                ' raises an exception and gives False.
                strictUtf8.GetCharCount(bytes)
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        '''   文字符号化方式未指定の場合に、ISO-2022-JP のエスケープ列があるか、
        '''   Shift_JIS 系と EUC-JP 系のどちらがもっともらしいかを推定する。
        '''   Shift_JIS 系の 2 バイト文字列と EUC-JP 系の 2 バイト組から算出する独自推定方式。
        ''' </summary>
        Private Shared Function GuessLegacyJapaneseEncoding(bytes As Byte()) As Encoding
            ' 『ESC $』または『ESC (』のエスケープ列がどこかに含まれていれば、
            ' それを明確な根拠として ISO-2022-JP (コードページ50220) を採用する。
            For i As Integer = 0 To bytes.Length - 3
                ' ESC followed by '$' or '(' is enough to choose ISO-2022-JP. The scan covers the
                ' whole array, unlike the 8192-byte limit on the pair counting below.
                If bytes(i) = &H1B AndAlso
                   (bytes(i + 1) = &H24 OrElse bytes(i + 1) = &H28) Then
                    Return Encoding.GetEncoding(50220)
                End If
            Next

            Dim eucJpCandidateCount As Integer = 0
            Dim shiftJisCandidateCount As Integer = 0
            ' Pairs are (i, i+1), so the limit is one less than the length, capped at 8192 pairs,
            ' and a one-byte array scans nothing.
            Dim scanLimit As Integer = Math.Min(bytes.Length - 1, 8192)

            For i As Integer = 0 To scanLimit - 1
                Dim b1 As Byte = bytes(i)
                Dim b2 As Byte = bytes(i + 1)

                ' EUC-JP の漢字 2 バイト（0xA1～0xFE のバイトが 2 つ続く）
                If b1 >= &HA1 AndAlso b1 <= &HFE AndAlso b2 >= &HA1 AndAlso b2 <= &HFE Then
                    ' Pairs overlap, so a run of high bytes is counted at every position, and one
                    ' pair can add 2 to both counters when its lead byte is in 0xE0–0xEF.
                    eucJpCandidateCount += 2
                End If

                ' Shift_JIS 系の 2 バイト系
                If (b1 >= &H81 AndAlso b1 <= &H9F) OrElse (b1 >= &HE0 AndAlso b1 <= &HEF) Then
                    If (b2 >= &H40 AndAlso b2 <= &H7E) OrElse (b2 >= &H80 AndAlso b2 <= &HFC) Then
                        shiftJisCandidateCount += 2
                    End If
                End If
            Next

            ' EUC-JP must lead by more than 4. For example, three EUC-only pairs give 6 against 0
            ' and choose 51932, two give 4 and stay with 932, and a tie always goes to 932.
            If eucJpCandidateCount > shiftJisCandidateCount + 4 Then
                Return Encoding.GetEncoding(51932) ' EUC-JP（コードページ51932）とする
            End If

            ' 迷う場合は従来の既定の方式（Windows Code Page 932、Shift_JIS もどき ）とする
            Return Encoding.GetEncoding(932)
        End Function
    End Class
End Namespace
