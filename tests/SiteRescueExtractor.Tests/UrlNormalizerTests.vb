Imports SiteRescueExtractor.Models
Imports SiteRescueExtractor.Utils

''' <summary>
''' The tests pin exact output strings, so any change in how UrlNormalizer normalizes, names or
''' places pages shows up here as a text mismatch.
''' </summary>
Public Class UrlNormalizerTests

    ''' <summary>
    ''' Each row holds the input and the expected AbsoluteUri, where Nothing means the call must
    ''' fail. A missing scheme gets https, the fragment drops, the host lowercases, a non-default
    ''' port stays and an empty path becomes "/". Blanks, ftp, and a scheme with no host are
    ''' refused.
    ''' </summary>
    <Theory>
    <InlineData("  example.com/menu/#top ", "https://example.com/menu/")>
    <InlineData("HTTP://Example.COM:8080/a?b=1#x", "http://example.com:8080/a?b=1")>
    <InlineData("localhost:8080", "https://localhost:8080/")>
    <InlineData("   ", Nothing)>
    <InlineData("ftp://example.com/", Nothing)>
    <InlineData("http://", Nothing)>
    Public Sub TryNormalizeStartUrl_AddsHttpsDropsFragmentOrExplains(input As String, expected As String)
        ' The out values start as Nothing, so the asserts show that the method itself sets uri to
        ' Nothing on failure and message to empty on success.
        Dim uri As Uri = Nothing
        Dim message As String = Nothing
        Dim ok As Boolean = UrlNormalizer.TryNormalizeStartUrl(input, uri, message)

        ' On failure the message must contain the Japanese prompt. On success it must be exactly
        ' String.Empty, not Nothing.
        If expected Is Nothing Then
            Assert.False(ok)
            Assert.Null(uri)
            Assert.Contains("URLを入力してください", message)
        Else
            Assert.True(ok)
            Assert.Equal(expected, uri.AbsoluteUri)
            Assert.Equal(String.Empty, message)
        End If
    End Sub

    <Fact>
    Public Sub IsSameSiteHost_IgnoresCaseAndLeadingWwwOnly()
        Assert.True(UrlNormalizer.IsSameSiteHost("example.com", "WWW.Example.COM"))
        Assert.True(UrlNormalizer.IsSameSiteHost("www.example.com", "example.com"))
        Assert.False(UrlNormalizer.IsSameSiteHost("example.com", "shop.example.com"))
        Assert.False(UrlNormalizer.IsSameSiteHost("example.com", "example.com.evil.test"))
        Assert.False(UrlNormalizer.IsSameSiteHost("", ""))
    End Sub

    <Fact>
    Public Sub CanonicalizeUri_And_GetRelativePathFromUrl_GiveOneFormPerPage()
        ' Port 80 is http's default, so it drops. Scheme and host lowercase. Percent escapes come
        ' back uppercase (%e3 becomes %E3), and the fragment goes, so one page gets one key.
        Assert.Equal("http://www.example.com/", UrlNormalizer.CanonicalizeUri(New Uri("HTTP://WWW.Example.com:80")))
        Assert.Equal("https://example.com:8443/a%E3%81%82/b?q=1",
                     UrlNormalizer.CanonicalizeUri(New Uri("https://Example.com:8443/a%e3%81%82/b?q=1#frag")))

        ' The relative path is the decoded path plus the query, with "/" for a bare host. The
        ' escaped segment in the third case returns as its Japanese text.
        Assert.Equal("/", UrlNormalizer.GetRelativePathFromUrl("https://example.com"))
        Assert.Equal("/menu/suisi/index.html", UrlNormalizer.GetRelativePathFromUrl("https://example.com/menu/suisi/index.html"))
        Assert.Equal("/お知らせ/?p=2", UrlNormalizer.GetRelativePathFromUrl("https://example.com/%E3%81%8A%E7%9F%A5%E3%82%89%E3%81%9B/?p=2"))
    End Sub

    <Fact>
    Public Sub TryResolveCrawlablePageUrl_FollowsOnlyPagesOfTheSameSite()
        ' baseUri resolves relative links and rootUri decides the site. The www form of the root
        ' host is still accepted, and a fragment is stripped after resolving.
        Dim baseUri As New Uri("http://example.com/menu/index.html")
        Dim rootUri As New Uri("http://example.com/")
        Dim accepted As New Dictionary(Of String, String) From {
            {"suisi/a.html#part2", "http://example.com/menu/suisi/a.html"},
            {"/about.html?lang=ja", "http://example.com/about.html?lang=ja"},
            {"https://www.example.com/news/", "https://www.example.com/news/"}
        }
        For Each pair In accepted
            Dim normalized As String = Nothing
            ' pair.Key is the assert message, so a failing case names its link.
            Assert.True(UrlNormalizer.TryResolveCrawlablePageUrl(baseUri, rootUri, pair.Key, normalized), pair.Key)
            Assert.Equal(pair.Value, normalized)
        Next

        ' Refused are other hosts, non-http schemes, a bare fragment, and links whose extension
        ' marks an image, stylesheet, script, PDF, archive or video. The uppercase .JPG shows that
        ' the extension test ignores case.
        Dim rejected As String() = {
            "http://other.example/page.html", "mailto:info@example.com", "javascript:void(0)", "tel:0120-000-000",
            "data:text/html,hi", "#top", "/img/photo.JPG", "/css/site.css", "/js/app.js", "/files/menu.pdf",
            "/files/all.zip", "/movie/intro.mp4"
        }
        For Each link In rejected
            ' normalized starts non-empty, so each refusal must reset it to String.Empty.
            Dim normalized As String = "unchanged"
            Assert.False(UrlNormalizer.TryResolveCrawlablePageUrl(baseUri, rootUri, link, normalized), link)
            Assert.Equal(String.Empty, normalized)
        Next
    End Sub

    <Fact>
    Public Sub TryResolveImageUrl_MakesHttpSourcesAbsoluteWithoutFragment()
        ' "../" climbs out of /menu/ to /img/. A scheme-relative "//cdn..." source takes the
        ' page's http scheme, and the query survives while the fragment drops.
        Dim page As New Uri("http://example.com/menu/index.html")
        Dim url As String = Nothing

        Assert.True(UrlNormalizer.TryResolveImageUrl(page, "../img/a.png#x", url))
        Assert.Equal("http://example.com/img/a.png", url)
        Assert.True(UrlNormalizer.TryResolveImageUrl(page, "//cdn.example/b.gif?v=2", url))
        Assert.Equal("http://cdn.example/b.gif?v=2", url)

        ' data and ftp sources fail, and so does a missing page Uri. Only the last call's url is
        ' checked, and it must be empty.
        Assert.False(UrlNormalizer.TryResolveImageUrl(page, "data:image/png;base64,AAAA", url))
        Assert.False(UrlNormalizer.TryResolveImageUrl(page, "ftp://example.com/a.png", url))
        Assert.False(UrlNormalizer.TryResolveImageUrl(Nothing, "/img/a.png", url))
        Assert.Equal(String.Empty, url)
    End Sub

    ''' <summary>
    ''' The columns are path, node id, parent id, depth and display segment. An index.html page
    ''' takes its folder's id, so /menu/suisi/index.html becomes /menu/suisi/ at depth 2 under
    ''' /menu/. The root has an empty parent and depth 0, and a query stays in the segment.
    ''' </summary>
    <Theory>
    <InlineData("/", "/", "", 0, "/")>
    <InlineData("/menu/suisi/index.html", "/menu/suisi/", "/menu/", 2, "suisi/")>
    <InlineData("/menu/a.html", "/menu/a.html", "/menu/", 2, "a.html")>
    <InlineData("/news/?page=2", "/news/?page=2", "/news/", 2, "?page=2")>
    Public Sub AssignSinglePageHierarchy_PlacesPageByItsPath(path As String, nodeId As String, parentId As String, depth As Integer, segment As String)
        Dim page As New PageAsset With {.RelativePath = path}
        UrlNormalizer.AssignSinglePageHierarchy(page)
        Assert.Equal(nodeId, page.NodeId)
        Assert.Equal(parentId, page.ParentNodeId)
        Assert.Equal(depth, page.Depth)
        Assert.Equal(segment, page.DisplaySegment)
    End Sub

    Private Shared Function NewPage(index As Integer, path As String) As PageAsset
        ' The hierarchy is assigned before the page is returned, because BuildTreeBindableList
        ' reads NodeId and ParentNodeId from its input.
        Dim page As New PageAsset With {.Index = index, .RelativePath = path, .Title = "p" & index}
        UrlNormalizer.AssignSinglePageHierarchy(page)
        Return page
    End Function

    <Fact>
    Public Sub BuildTreeBindableList_ShowsFoldersUnderTheRootAndIsRepeatable()
        Dim root = NewPage(1, "/")
        Dim leaf = NewPage(2, "/menu/suisi/a.html")
        Dim about = NewPage(3, "/about.html")
        Dim suisi = NewPage(4, "/menu/suisi/index.html")
        Dim pages As New List(Of PageAsset) From {root, leaf, about, suisi}

        Dim tree = UrlNormalizer.BuildTreeBindableList(pages)
        ' shape writes each entry as parent>node, with * for a virtual folder, so one string
        ' checks both order and structure.
        Dim shape = Function(list As List(Of PageAsset)) String.Join(" ", list.Select(Function(p) $"{p.ParentNodeId}>{p.NodeId}{If(p.IsVirtualDirectory, "*", "")}"))
        ' No page sits at /menu/, so a virtual folder is added there. /menu/suisi/ is filled by
        ' the index page itself, hence tree(3) is suisi. pages still has 4 items, so the folders
        ' go into a new list, not the input.
        Assert.Equal(">/ />/about.html />/menu/* /menu/>/menu/suisi/ /menu/suisi/>/menu/suisi/a.html", shape(tree))
        Assert.Same(root, tree(0))
        Assert.Same(suisi, tree(3))
        Assert.Equal(4, pages.Count)

        ' Called again, as the live list is rebound: the same tree, the same page objects, no extra folders.
        Dim again = UrlNormalizer.BuildTreeBindableList(tree)
        ' The output fed back in, virtual folder included, must not gain another folder and must
        ' still hold exactly four real pages.
        Assert.Equal(shape(tree), shape(again))
        Assert.Equal(4, again.Where(Function(p) Not p.IsVirtualDirectory).Count())

        ' After a page is removed its folder becomes a virtual one.
        pages.Remove(suisi)
        ' Once its index page is gone, /menu/suisi/ is needed only as the parent of a.html, so it
        ' returns as a virtual folder.
        Assert.Equal(">/ />/about.html />/menu/* /menu/>/menu/suisi/* /menu/suisi/>/menu/suisi/a.html",
                     shape(UrlNormalizer.BuildTreeBindableList(pages)))
    End Sub

    <Fact>
    Public Sub BuildTreeBindableList_AddsVirtualRootAndKeepsDuplicatePathsApart()
        Dim first = NewPage(1, "/a.html")
        Dim second = NewPage(2, "/a.html")
        ' The pages are passed in reverse but come out ordered by Index. With no page at "/", a
        ' virtual root is put at position 0.
        Dim tree = UrlNormalizer.BuildTreeBindableList(New List(Of PageAsset) From {second, first})

        Assert.Equal(3, tree.Count)
        Assert.True(tree(0).IsVirtualDirectory)
        Assert.Equal("/", tree(0).NodeId)
        Assert.Same(first, tree(1))
        Assert.Same(second, tree(2))
        ' The later duplicate gets "#" plus its Index to stay unique and keeps "/" as its parent.
        ' The next line checks that every NodeId in the tree is distinct.
        Assert.Equal("/a.html#2", second.NodeId)
        Assert.Equal("/", second.ParentNodeId)
        Assert.Equal(tree.Count, tree.Select(Function(p) p.NodeId).Distinct().Count())
    End Sub

    <Fact>
    Public Sub BuildSafePageFileBaseName_NumbersAndFlattensThePath()
        ' The name is the index padded to four digits, then the flattened path. "/" and folder
        ' paths gain "index", ".html" drops, and "/", "?", "&" and characters invalid in file
        ' names become "_". For example, /news/?id=5&p=2 gives 0003_news_index_id=5_p=2.
        Assert.Equal("0001_index", UrlNormalizer.BuildSafePageFileBaseName(1, "/"))
        Assert.Equal("0002_menu_suisi_index", UrlNormalizer.BuildSafePageFileBaseName(2, "/menu/suisi/index.html"))
        Assert.Equal("0003_news_index_id=5_p=2", UrlNormalizer.BuildSafePageFileBaseName(3, "/news/?id=5&p=2"))
        Assert.Equal("0004_お知らせ_a_b_c", UrlNormalizer.BuildSafePageFileBaseName(4, "/お知らせ/a:b*c.html"))

        ' Forty long folder names far exceed the bound. The result must keep its numbered prefix,
        ' stay within 10 to 100 characters and contain no forbidden character.
        Dim longName = UrlNormalizer.BuildSafePageFileBaseName(12, "/" & String.Join("/", Enumerable.Repeat("とても長いフォルダ名", 40)) & "/x.html")
        Assert.StartsWith("0012_", longName)
        Assert.InRange(longName.Length, 10, 100)
        Assert.Equal(-1, longName.IndexOfAny("<>:""/\|?*".ToCharArray()))
    End Sub

    ''' <summary>
    ''' The name is decoded, loses query and fragment, and gets a lowercased extension. A .php
    ''' source takes .png from image/png unless referenceOnly keeps it, and no file name gives
    ''' "image". In a local path "%41" is not decoded, and "%" becomes "_". The reserved name con
    ''' gains a leading "_".
    ''' </summary>
    <Theory>
    <InlineData("https://example.com/img/%E5%86%99%E7%9C%9F.JPG?w=100#x", "", False, "写真.jpg")>
    <InlineData("https://example.com/photo.php?id=3", "image/png", False, "photo.png")>
    <InlineData("https://example.com/photo.php?id=3", "image/png", True, "photo.php")>
    <InlineData("https://example.com/a.jpeg", "image/jpeg", False, "a.jpeg")>
    <InlineData("https://example.com/", "", False, "image")>
    <InlineData("img/a<b>|c.gif?v=1", "", False, "a_b_c.gif")>
    <InlineData("C:\site\img\a%41.png", "", False, "a_41.png")>
    <InlineData("https://example.com/con.png", "", False, "_con.png")>
    Public Sub SanitizeImageFileName_GivesASafeNameWithTheRightExtension(source As String, mediaType As String, referenceOnly As Boolean, expected As String)
        Assert.Equal(expected, UrlNormalizer.SanitizeImageFileName(source, mediaType, referenceOnly))
    End Sub

    <Fact>
    Public Sub SanitizeImageFileName_BoundsTheLength()
        ' A 300-character stem must be cut while ".png" survives and the whole stays within 100
        ' characters.
        Dim name = UrlNormalizer.SanitizeImageFileName("https://example.com/" & New String("x"c, 300) & ".png", "", False)
        Assert.EndsWith(".png", name)
        Assert.InRange(name.Length, 5, 100)
    End Sub

    <Fact>
    Public Sub EnsureUniqueFileName_NumbersBeforeTheExtension()
        ' used ignores case, so A.PNG clashes with a.png and a_2.png and becomes A_3.PNG in its
        ' own case. A name without an extension takes its number at the end. Every returned name
        ' joins used, giving 5.
        Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Assert.Equal("a.png", UrlNormalizer.EnsureUniqueFileName("a.png", used))
        Assert.Equal("a_2.png", UrlNormalizer.EnsureUniqueFileName("a.png", used))
        Assert.Equal("A_3.PNG", UrlNormalizer.EnsureUniqueFileName("A.PNG", used))
        Assert.Equal("logo", UrlNormalizer.EnsureUniqueFileName("logo", used))
        Assert.Equal("logo_2", UrlNormalizer.EnsureUniqueFileName("logo", used))
        Assert.Equal(5, used.Count)
    End Sub

    <Fact>
    Public Sub LocalPathChecks_KeepToImagesInsideTheRoot()
        ' A GUID folder keeps runs apart, and Finally deletes it even when an assert fails.
        Dim temp = Path.Combine(Path.GetTempPath(), "srx_paths_" & Guid.NewGuid().ToString("N"))
        Dim root = Path.Combine(temp, "site")
        Try
            Directory.CreateDirectory(Path.Combine(root, "img"))
            ' site2 begins with the same text as site, so being inside must be judged by whole
            ' path segments, not by string prefix.
            Directory.CreateDirectory(Path.Combine(temp, "site2"))
            Dim inside = Path.Combine(root, "img", "a.png")
            Dim textFile = Path.Combine(root, "notes.txt")
            Dim sibling = Path.Combine(temp, "site2", "b.png")
            File.WriteAllBytes(inside, {1, 2, 3})
            File.WriteAllText(textFile, "x")
            File.WriteAllBytes(sibling, {1})

            ' A trailing separator, or a backslash, is dropped from the full path. The Substring
            ' check shows the root ends just before the separator.
            Dim normalizedRoot = UrlNormalizer.NormalizeFolderPath(root & Path.DirectorySeparatorChar)
            Assert.Equal(Path.GetFullPath(root), normalizedRoot)
            Assert.Equal(normalizedRoot, UrlNormalizer.NormalizeFolderPath(root & "\"))
            Assert.Equal(Path.DirectorySeparatorChar & "img" & Path.DirectorySeparatorChar & "a.png", inside.Substring(normalizedRoot.Length))

            ' The root counts as inside itself. The ".." path is resolved into site2 first, so it
            ' is outside.
            Assert.True(UrlNormalizer.IsPathInsideFolder(inside, root))
            Assert.True(UrlNormalizer.IsPathInsideFolder(root, root))
            Assert.False(UrlNormalizer.IsPathInsideFolder(sibling, root))
            Assert.False(UrlNormalizer.IsPathInsideFolder(Path.Combine(root, "..", "site2", "b.png"), root))

            ' The extension test ignores case and any folder part, and an empty name is no image.
            Assert.True(UrlNormalizer.IsSupportedImageExtension("x.JPEG"))
            Assert.True(UrlNormalizer.IsSupportedImageExtension("dir/x.avif"))
            Assert.False(UrlNormalizer.IsSupportedImageExtension("x.txt"))
            Assert.False(UrlNormalizer.IsSupportedImageExtension(""))

            ' All three conditions must hold: a supported extension, an existing file (none.png is
            ' absent) and a place inside the root. An empty root refuses even a real image.
            Assert.True(UrlNormalizer.IsLocalImageInsideRoot(inside, root))
            Assert.False(UrlNormalizer.IsLocalImageInsideRoot(textFile, root))
            Assert.False(UrlNormalizer.IsLocalImageInsideRoot(sibling, root))
            Assert.False(UrlNormalizer.IsLocalImageInsideRoot(Path.Combine(root, "img", "none.png"), root))
            Assert.False(UrlNormalizer.IsLocalImageInsideRoot(inside, ""))
        Finally
            Directory.Delete(temp, True)
        End Try
    End Sub

End Class
