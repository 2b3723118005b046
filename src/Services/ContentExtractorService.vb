' Turns one page's raw HTML into a PageAsset holding its title, meta description, links, images,
' headings, plain and tagged body text and a count of non-whitespace characters. ExtractPage
' parses the HTML twice. The first, untouched parse feeds the title, description, base URI, links
' and images. The second parse has noise removed, then a main-content node is chosen as a
' boilerplate-stripped clone, and headings and text are read from that node. The shared helpers
' CleanSingleLine, NormalizeMultiLineText and CountEffectiveCharacters keep every extracted string
' in the same whitespace form.
Imports System.Text
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack
Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

Namespace Services
    Public Class ContentExtractorService

        ''' <summary>
        ''' Depth cap passed to HtmlAgilityPack; a document nested deeper makes LoadHtml throw,
        ''' which ExtractPage catches on the first parse.
        ''' </summary>
        Private Const MaxNestedChildNodes As Integer = 1000

        ''' <summary>
        ''' Elements dropped in every cleaning pass, together with their whole subtree.
        ''' </summary>
        Private Shared ReadOnly NoiseTagNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "script", "style", "noscript", "svg", "iframe", "canvas", "template", "object", "embed"
        }

        ''' <summary>
        ''' Layout elements dropped only when boilerplate removal is requested; main, article and
        ''' body are never tested against this or the two sets below.
        ''' </summary>
        Private Shared ReadOnly BoilerplateTagNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "nav", "header", "footer", "aside"
        }

        Private Shared ReadOnly BoilerplateRoles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "navigation", "banner", "contentinfo", "complementary", "search"
        }

        ''' <summary>
        ''' Matched against an element's id and class joined by a space; a token counts only when
        ''' bounded by the string ends, '-', '_' or whitespace, so "site-header-inner" matches but
        ''' "mynavbar" does not.
        ''' </summary>
        Private Shared ReadOnly BoilerplateTokenRegex As New Regex(
            "(^|[\-_\s])(gnav|globalnav|navbar|nav\-menu|menu\-container|breadcrumb|breadcrumbs|pankuzu|topicpath|sidebar|side\-bar|sub\-column|widget\-area|site\-header|site\-footer|l\-header|l\-footer|l\-sidebar|cookie\-banner|share\-buttons|sns\-share|pagination|pager)($|[\-_\s])",
            RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ''' <summary>
        ''' Tags that get a line break both before and after their content in
        ''' BuildCleanTextRecursive.
        ''' </summary>
        Private Shared ReadOnly BlockBreakTags As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "p", "div", "section", "article", "blockquote", "pre",
            "ul", "ol", "li", "dl", "dt", "dd",
            "table", "tr",
            "h1", "h2", "h3", "h4", "h5", "h6",
            "hr", "figcaption"
        }

        ''' <summary>
        ''' Three or more line breaks, each possibly followed by whitespace, collapse to one blank
        ''' line; a single blank line is left as is.
        ''' </summary>
        Private Shared ReadOnly MultiBlankLineRegex As New Regex("(\r?\n\s*){3,}", RegexOptions.Compiled)

        ''' <summary>
        ''' Includes the ideographic space U+3000 so full-width spacing collapses like ASCII spaces.
        ''' </summary>
        Private Shared ReadOnly InlineWhitespaceRegex As New Regex("[ \t\u3000]+", RegexOptions.Compiled)

        ''' <summary>
        ''' Status is set to 200/OK up front and is changed only when parsing fails; RawHtml is kept
        ''' only on request.
        ''' </summary>
        Public Function ExtractPage(rawHtml As String, pageUrl As String, relativePath As String, encodingName As String, keepRawHtml As Boolean) As PageAsset
            Dim asset As New PageAsset With {
                .Url = pageUrl,
                .RelativePath = relativePath,
                .EncodingName = encodingName,
                .RawHtml = If(keepRawHtml, rawHtml, String.Empty),
                .StatusCode = 200,
                .StatusText = "OK",
                .ExtractedAt = DateTime.Now
            }

            ' Runs before the empty-input check, so even a page with no HTML gets its hierarchy
            ' fields.
            UrlNormalizer.AssignSinglePageHierarchy(asset)

            If String.IsNullOrWhiteSpace(rawHtml) Then Return asset

            Dim doc As New HtmlDocument With {
                .OptionMaxNestedChildNodes = MaxNestedChildNodes
            }
            ' A parse failure, such as exceeding MaxNestedChildNodes, returns the asset with an
            ' explanatory title and status and no extracted content.
            Try
                doc.LoadHtml(rawHtml)
            Catch ex As Exception
                asset.Title = "(HTML解析エラー: タグの入れ子が深すぎる等の理由で本文を抽出できませんでした)"
                asset.StatusText = "解析エラー"
                Return asset
            End Try
            asset.Title = ExtractTitle(doc)
            asset.MetaDescription = ExtractMetaDescription(doc)
            ' Resolved from the untouched parse so a base element is still found before any nodes
            ' are removed.
            Dim baseUri As Uri = ResolveEffectiveBaseUri(doc, pageUrl)
            ExtractLinksAndImages(doc, baseUri, asset)
            ' A second parse is used for text because noise removal changes the tree in place, and
            ' the links and images above must come from the full document.
            Dim extractionDoc As New HtmlDocument With {
                .OptionMaxNestedChildNodes = MaxNestedChildNodes
            }
            extractionDoc.LoadHtml(rawHtml)
            RemoveScriptAndStyleNodes(extractionDoc.DocumentNode)
            ' mainRoot is usually a detached clone with boilerplate already stripped, so headings
            ' and text below ignore navigation, headers and footers.
            Dim mainRoot As HtmlNode = SelectMainContentNode(extractionDoc)
            ExtractHeadings(extractionDoc, mainRoot, asset)
            Dim plainSb As New StringBuilder()
            Dim structuredSb As New StringBuilder()
            BuildCleanTextRecursive(mainRoot, plainSb, structuredSb)
            asset.BodyText = NormalizeMultiLineText(plainSb.ToString())
            asset.StructuredBodyText = NormalizeMultiLineText(structuredSb.ToString())
            asset.CharacterCount = CountEffectiveCharacters(asset.BodyText)

            Return asset
        End Function

        ''' <summary>
        ''' Prefers a title inside head, then any title element; the result is collapsed to a single
        ''' trimmed line.
        ''' </summary>
        Private Shared Function ExtractTitle(doc As HtmlDocument) As String
            Dim titleNode As HtmlNode = doc.DocumentNode.SelectSingleNode("//head/title")
            If titleNode Is Nothing Then
                titleNode = doc.DocumentNode.SelectSingleNode("//title")
            End If
            If titleNode Is Nothing Then Return String.Empty
            Return CleanSingleLine(HtmlEntity.DeEntitize(titleNode.InnerText))
        End Function

        ''' <summary>
        ''' The first meta name="description" wins at once, even when its content is empty;
        ''' otherwise the first og:description seen is returned, or an empty string.
        ''' </summary>
        Private Shared Function ExtractMetaDescription(doc As HtmlDocument) As String
            Dim nodes As HtmlNodeCollection = doc.DocumentNode.SelectNodes("//meta")
            If nodes Is Nothing Then Return String.Empty
            Dim fallbackOg As String = String.Empty
            For Each node As HtmlNode In nodes
                Dim nameAttr As String = node.GetAttributeValue("name", String.Empty).Trim()
                Dim propAttr As String = node.GetAttributeValue("property", String.Empty).Trim()
                Dim contentAttr As String = node.GetAttributeValue("content", String.Empty)
                If String.Equals(nameAttr, "description", StringComparison.OrdinalIgnoreCase) Then
                    Return CleanSingleLine(HtmlEntity.DeEntitize(contentAttr))
                End If
                If String.IsNullOrEmpty(fallbackOg) AndAlso String.Equals(propAttr, "og:description", StringComparison.OrdinalIgnoreCase) Then
                    fallbackOg = CleanSingleLine(HtmlEntity.DeEntitize(contentAttr))
                End If
            Next
            Return fallbackOg
        End Function

        ''' <summary>
        ''' A relative base href is resolved against the page URL; if the page URL is not absolute,
        ''' the href is used only when it is absolute by itself. The result falls back to the page
        ''' URI, which is Nothing for a non-absolute page URL.
        ''' </summary>
        Private Shared Function ResolveEffectiveBaseUri(doc As HtmlDocument, pageUrl As String) As Uri
            Dim pageUri As Uri = Nothing
            Uri.TryCreate(pageUrl, UriKind.Absolute, pageUri)

            Dim baseNode As HtmlNode = doc.DocumentNode.SelectSingleNode("//head/base[@href]")
            If baseNode IsNot Nothing Then
                Dim href As String = baseNode.GetAttributeValue("href", String.Empty).Trim()
                If Not String.IsNullOrEmpty(href) Then
                    Dim combined As Uri = Nothing
                    If pageUri IsNot Nothing AndAlso Uri.TryCreate(pageUri, href, combined) Then
                        Return combined
                    End If
                    If Uri.TryCreate(href, UriKind.Absolute, combined) Then
                        Return combined
                    End If
                End If
            End If

            Return pageUri
        End Function

        ''' <summary>
        ''' Links are stored as raw de-entitized hrefs, unresolved and de-duplicated
        ''' case-sensitively. Images are resolved and de-duplicated case-insensitively on the final
        ''' source string.
        ''' </summary>
        Private Shared Sub ExtractLinksAndImages(doc As HtmlDocument, baseUri As Uri, asset As PageAsset)
            Dim anchorNodes As HtmlNodeCollection = doc.DocumentNode.SelectNodes("//a[@href]")
            If anchorNodes IsNot Nothing Then
                Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
                For Each a As HtmlNode In anchorNodes
                    Dim href As String = HtmlEntity.DeEntitize(a.GetAttributeValue("href", String.Empty)).Trim()
                    If String.IsNullOrEmpty(href) Then Continue For
                    If seen.Add(href) Then
                        asset.DiscoveredLinks.Add(href)
                    End If
                Next
            End If

            Dim imgNodes As HtmlNodeCollection = doc.DocumentNode.SelectNodes("//img")
            If imgNodes IsNot Nothing Then
                Dim seenImage As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each imgNode As HtmlNode In imgNodes
                    Dim srcRaw As String = PickBestImageSrc(imgNode)
                    If String.IsNullOrWhiteSpace(srcRaw) Then Continue For
                    srcRaw = HtmlEntity.DeEntitize(srcRaw).Trim()
                    Dim canonicalSrc As String = srcRaw
                    ' Only an http or https base allows resolution; if the resolver rejects the
                    ' source, the image is skipped.
                    If baseUri IsNot Nothing AndAlso (String.Equals(baseUri.Scheme, "http", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(baseUri.Scheme, "https", StringComparison.OrdinalIgnoreCase)) Then
                        Dim absoluteSrc As String = String.Empty
                        If Not UrlNormalizer.TryResolveImageUrl(baseUri, srcRaw, absoluteSrc) Then
                            Continue For
                        End If
                        canonicalSrc = absoluteSrc
                    ElseIf srcRaw.StartsWith("data:", StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If
                    If seenImage.Add(canonicalSrc) Then
                        Dim altText As String = CleanSingleLine(HtmlEntity.DeEntitize(imgNode.GetAttributeValue("alt", String.Empty)))
                        ' The canonical source serves as the de-duplication key, the stored key
                        ' and the basis for both file names.
                        Dim fileName As String = UrlNormalizer.SanitizeImageFileName(canonicalSrc, String.Empty, False)
                        Dim newImg As New ImageAsset With {
                            .SourceUrl = canonicalSrc,
                            .NormalizedKey = canonicalSrc,
                            .OriginalFileName = fileName,
                            .SavedFileName = fileName,
                            .AltText = altText,
                            .ReferrerPageUrl = asset.Url
                        }
                        asset.Images.Add(newImg)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Lazy-load attributes are checked before src because src often holds a placeholder; any
        ''' value that starts with "data:" is passed over. For srcset "a.jpg 1x, b.jpg 2x" the
        ''' result is "a.jpg": the URL part of the first candidate.
        ''' </summary>
        Private Shared Function PickBestImageSrc(imgNode As HtmlNode) As String
            Dim attrs As String() = {"data-src", "data-lazy-src", "data-original", "src"}
            For Each attr As String In attrs
                Dim v As String = imgNode.GetAttributeValue(attr, String.Empty).Trim()
                If Not String.IsNullOrEmpty(v) AndAlso Not v.StartsWith("data:", StringComparison.OrdinalIgnoreCase) Then
                    Return v
                End If
            Next
            Dim sset As String = imgNode.GetAttributeValue("srcset", String.Empty).Trim()
            If Not String.IsNullOrEmpty(sset) Then
                Dim first As String = sset.Split(","c)(0).Trim()
                Dim sp As Integer = first.IndexOf(" "c)
                Return If(sp > 0, first.Substring(0, sp), first)
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Strips comments and NoiseTagNames only, leaving layout boilerplate for
        ''' SelectMainContentNode to judge.
        ''' </summary>
        Private Shared Sub RemoveScriptAndStyleNodes(root As HtmlNode)
            If root Is Nothing Then Return
            Dim toRemove As New List(Of HtmlNode)()
            CollectNoiseNodes(root, toRemove, includeBoilerplate:=False)
            For Each n As HtmlNode In toRemove
                n.Remove()
            Next
        End Sub

        ''' <summary>
        ''' Removal runs after collection so the child lists being walked are not changed during the
        ''' loop.
        ''' </summary>
        Private Shared Sub RemoveBoilerplateNodes(root As HtmlNode)
            If root Is Nothing Then Return
            Dim toRemove As New List(Of HtmlNode)()
            CollectNoiseNodes(root, toRemove, includeBoilerplate:=True)
            For Each n As HtmlNode In toRemove
                n.Remove()
            Next
        End Sub

        ''' <summary>
        ''' Collected nodes are not descended into, since removing them takes their subtree too.
        ''' Comments are always collected, and non-element nodes such as text are skipped.
        ''' </summary>
        Private Shared Sub CollectNoiseNodes(current As HtmlNode, bucket As List(Of HtmlNode), includeBoilerplate As Boolean)
            If current Is Nothing Then Return
            For Each child As HtmlNode In current.ChildNodes
                If child.NodeType = HtmlNodeType.Comment Then
                    bucket.Add(child)
                    Continue For
                End If
                If child.NodeType <> HtmlNodeType.Element Then
                    Continue For
                End If
                Dim tag As String = child.Name
                If NoiseTagNames.Contains(tag) Then
                    bucket.Add(child)
                    Continue For
                End If
                If includeBoilerplate AndAlso
                   Not String.Equals(tag, "main", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(tag, "article", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(tag, "body", StringComparison.OrdinalIgnoreCase) Then
                    If BoilerplateTagNames.Contains(tag) Then
                        bucket.Add(child)
                        Continue For
                    End If
                    Dim roleValue As String = child.GetAttributeValue("role", String.Empty).Trim()
                    If Not String.IsNullOrEmpty(roleValue) AndAlso BoilerplateRoles.Contains(roleValue) Then
                        bucket.Add(child)
                        Continue For
                    End If
                    Dim combined As String = (child.GetAttributeValue("id", String.Empty) & " " & child.GetAttributeValue("class", String.Empty)).Trim()
                    If Not String.IsNullOrEmpty(combined) AndAlso BoilerplateTokenRegex.IsMatch(combined) Then
                        ' 内側に main を含む場合は除去しない
                        If child.SelectSingleNode(".//main") Is Nothing Then
                            bucket.Add(child)
                            Continue For
                        End If
                    End If
                End If
                ' Exempt tags (main, article, body) and elements that matched nothing are searched
                ' further down.
                CollectNoiseNodes(child, bucket, includeBoilerplate)
            Next
        End Sub

        ''' <summary>
        ''' Tries the XPath groups from most to least specific. Each candidate is cloned and
        ''' stripped of boilerplate before its non-whitespace characters are counted, and the
        ''' longest clone is kept. bestCandidate carries over between groups, so a later group wins
        ''' only by being longer.
        ''' </summary>
        Private Shared Function SelectMainContentNode(cleanDoc As HtmlDocument) As HtmlNode
            Dim bodyNode As HtmlNode = cleanDoc.DocumentNode.SelectSingleNode("//body")
            If bodyNode Is Nothing Then bodyNode = cleanDoc.DocumentNode

            Dim xpaths As String() = {
                "//main",
                "//*[@role='main']",
                "//article",
                "//*[@id='main' or @id='content' or @id='contents' or @id='primary' or @id='main-content']",
                "//*[contains(concat(' ', normalize-space(@class), ' '), ' main-content ') or contains(concat(' ', normalize-space(@class), ' '), ' entry-content ') or contains(concat(' ', normalize-space(@class), ' '), ' post-content ') or contains(concat(' ', normalize-space(@class), ' '), ' article-body ')]"
            }

            Dim bestCandidate As HtmlNode = Nothing
            Dim bestLength As Integer = 0

            For Each xp As String In xpaths
                Dim coll As HtmlNodeCollection = cleanDoc.DocumentNode.SelectNodes(xp)
                If coll Is Nothing Then Continue For
                For Each candidate As HtmlNode In coll
                    Dim cloned As HtmlNode = candidate.CloneNode(True)
                    RemoveBoilerplateNodes(cloned)
                    Dim estimatedLen As Integer = CountEffectiveCharacters(HtmlEntity.DeEntitize(cloned.InnerText))
                    If estimatedLen > bestLength Then
                        bestLength = estimatedLen
                        bestCandidate = cloned
                    End If
                Next
                ' The first group whose best length reaches 80 is accepted without looking at
                ' later groups or the body.
                If bestCandidate IsNot Nothing AndAlso bestLength >= 80 Then
                    Return bestCandidate
                End If
            Next

            Dim bodyClone As HtmlNode = bodyNode.CloneNode(True)
            RemoveBoilerplateNodes(bodyClone)
            Dim bodyLen As Integer = CountEffectiveCharacters(HtmlEntity.DeEntitize(bodyClone.InnerText))

            ' With no candidate at 80, the best one still wins if it holds at least half the
            ' stripped body's text: a 60-character candidate against a 100-character body passes
            ' because 60 >= 100 \ 2 = 50.
            If bestCandidate IsNot Nothing AndAlso bestLength >= bodyLen \ 2 AndAlso bestLength > 0 Then
                Return bestCandidate
            End If

            ' An empty stripped body falls back to the original body node, which has had noise
            ' removed but still keeps its boilerplate.
            Return If(bodyLen > 0, bodyClone, bodyNode)
        End Function

        ''' <summary>
        ''' Headings come from the main root; when it has no H1, the first h1 anywhere in the
        ''' noise-stripped document is put first, and PrimaryH1 takes the first level-1 heading.
        ''' </summary>
        Private Shared Sub ExtractHeadings(cleanDoc As HtmlDocument, mainRoot As HtmlNode, asset As PageAsset)
            Dim headingNodes As HtmlNodeCollection = mainRoot.SelectNodes(".//h1|.//h2|.//h3")
            If headingNodes IsNot Nothing Then
                For Each hNode As HtmlNode In headingNodes
                    AddHeadingIfValid(hNode, asset)
                Next
            End If

            If Not asset.Headings.Any(Function(h) h.Level = 1) Then
                Dim titleH1 As HtmlNode = cleanDoc.DocumentNode.SelectSingleNode("//h1")
                If titleH1 IsNot Nothing Then
                    Dim h1Text As String = CleanSingleLine(HtmlEntity.DeEntitize(titleH1.InnerText))
                    If Not String.IsNullOrWhiteSpace(h1Text) Then
                        asset.Headings.Insert(0, New HeadingItem With {.Level = 1, .TagName = "H1", .Text = h1Text})
                    End If
                End If
            End If

            Dim firstH1 As HeadingItem = asset.Headings.FirstOrDefault(Function(h) h.Level = 1)
            If firstH1 IsNot Nothing Then
                asset.PrimaryH1 = firstH1.Text
            End If
        End Sub

        ''' <summary>
        ''' Empty headings are skipped. Level defaults to 1, and ExtractHeadings only passes h1 to
        ''' h3, so H1 maps to 1.
        ''' </summary>
        Private Shared Sub AddHeadingIfValid(hNode As HtmlNode, asset As PageAsset)
            Dim hText As String = CleanSingleLine(HtmlEntity.DeEntitize(hNode.InnerText))
            If String.IsNullOrWhiteSpace(hText) Then Return
            Dim tagName As String = hNode.Name.ToUpperInvariant()
            Dim level As Integer = 1
            Select Case tagName
                Case "H2" : level = 2
                Case "H3" : level = 3
            End Select
            asset.Headings.Add(New HeadingItem With {.Level = level, .TagName = tagName, .Text = hText})
        End Sub

        Private Shared Sub BuildCleanTextRecursive(node As HtmlNode, plainSb As StringBuilder, structuredSb As StringBuilder)
            If node Is Nothing Then Return

            If node.NodeType = HtmlNodeType.Text Then
                Dim text As String = HtmlEntity.DeEntitize(node.InnerText)
                If Not String.IsNullOrEmpty(text) Then
                    ' Source line breaks inside text nodes become spaces; lines in the output come
                    ' only from tags.
                    Dim cleaned As String = text.Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ")
                    cleaned = InlineWhitespaceRegex.Replace(cleaned, " ")
                    plainSb.Append(cleaned)
                    structuredSb.Append(cleaned)
                End If
                Return
            End If

            If node.NodeType <> HtmlNodeType.Element Then
                For Each child As HtmlNode In node.ChildNodes
                    BuildCleanTextRecursive(child, plainSb, structuredSb)
                Next
                Return
            End If

            Dim tag As String = node.Name.ToLowerInvariant()

            If tag = "br" Then
                plainSb.AppendLine()
                structuredSb.AppendLine()
                Return
            End If

            ' Heading text is taken whole from InnerText and its children are not visited. It is
            ' framed by blank lines, and the structured copy is prefixed with a tag label such as
            ' "[H2]".
            If tag = "h1" OrElse tag = "h2" OrElse tag = "h3" Then
                Dim headingText As String = CleanSingleLine(HtmlEntity.DeEntitize(node.InnerText))
                If Not String.IsNullOrWhiteSpace(headingText) Then
                    plainSb.AppendLine()
                    plainSb.AppendLine(headingText)
                    plainSb.AppendLine()
                    structuredSb.AppendLine()
                    structuredSb.AppendFormat("[{0}] {1}", tag.ToUpperInvariant(), headingText)
                    structuredSb.AppendLine()
                    structuredSb.AppendLine()
                End If
                Return
            End If

            ' A list item starts a new line with a fixed marker character; because li is also in
            ' BlockBreakTags, a line break follows its content.
            If tag = "li" Then
                plainSb.AppendLine()
                plainSb.Append(ChrW(&H30FB))
                structuredSb.AppendLine()
                structuredSb.Append(ChrW(&H30FB))
            ElseIf tag = "td" OrElse tag = "th" Then
                ' Only plainSb is checked, and both builders get the same separator. A cell right
                ' after the row's line break gets no separator, so cells A and B give "A | B".
                If plainSb.Length > 0 AndAlso plainSb(plainSb.Length - 1) <> ControlChars.Lf AndAlso plainSb(plainSb.Length - 1) <> ControlChars.Tab Then
                    plainSb.Append(" | ")
                    structuredSb.Append(" | ")
                End If
            ElseIf BlockBreakTags.Contains(tag) Then
                plainSb.AppendLine()
                structuredSb.AppendLine()
            End If

            For Each child As HtmlNode In node.ChildNodes
                BuildCleanTextRecursive(child, plainSb, structuredSb)
            Next

            If BlockBreakTags.Contains(tag) Then
                plainSb.AppendLine()
                structuredSb.AppendLine()
            End If
        End Sub

        ''' <summary>
        ''' Flattens CR, LF and tabs into spaces, collapses runs of spaces, and trims; null or
        ''' whitespace-only input gives an empty string.
        ''' </summary>
        Private Shared Function CleanSingleLine(input As String) As String
            If String.IsNullOrWhiteSpace(input) Then Return String.Empty
            Dim s As String = input.Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ").Replace(ControlChars.Tab, " ")
            s = InlineWhitespaceRegex.Replace(s, " ")
            Return s.Trim()
        End Function

        ''' <summary>
        ''' Each line is trimmed and rejoined with Environment.NewLine. Runs of blank lines then
        ''' shrink to one, so line, three blanks, line becomes line, one blank, line.
        ''' </summary>
        Private Shared Function NormalizeMultiLineText(input As String) As String
            If String.IsNullOrWhiteSpace(input) Then Return String.Empty
            Dim lines As String() = input.Split(New String() {ControlChars.CrLf, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.None)
            Dim sb As New StringBuilder()
            For Each line As String In lines
                sb.AppendLine(line.Trim())
            Next
            Dim result As String = sb.ToString()
            result = MultiBlankLineRegex.Replace(result, Environment.NewLine & Environment.NewLine)
            Return result.Trim()
        End Function

        ''' <summary>
        ''' Counts non-whitespace characters only, so "a b\nc" gives 3; this measure ranks content
        ''' candidates and fills CharacterCount.
        ''' </summary>
        Private Shared Function CountEffectiveCharacters(text As String) As Integer
            If String.IsNullOrEmpty(text) Then Return 0
            Dim count As Integer = 0
            For Each ch As Char In text
                If Not Char.IsWhiteSpace(ch) Then count += 1
            Next
            Return count
        End Function

    End Class
End Namespace
