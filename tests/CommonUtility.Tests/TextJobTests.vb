Imports System.Collections.Specialized
Imports CommonUtility
Imports Newtonsoft.Json.Linq

Public Class TextJobTests

    <Fact>
    Public Sub JsonQueryRegexHtmlAndXmlHelpersGiveTheirResults()
        Dim json As JObject = Utils.ParseJson("{""user"":{""name"":""Ann"",""age"":7}}")
        ' The array of keys walks down through nested objects, user and then name.
        Assert.Equal("Ann", Utils.GetJsonValueFromKey(json, New String() {"user", "name"}, "none"))
        ' The single-key overload works on any JToken, here the inner object.
        Assert.Equal(7, CInt(Utils.GetJsonValueFromKey(json("user"), "age")))

        ' Parsed values are URL-decoded, so %20 becomes a space.
        Dim dict = Utils.ParseQueryStringToDictionary("a=1&b=x%20y")
        Assert.Equal("x y", dict("b"))
        ' Re-encoding writes a space as "+".
        Assert.Equal("a=1&b=x+y", Utils.ParseQueryStringFromDictionary(dict))
        Assert.Equal("{""a"":""1"",""b"":""x y""}", Utils.SerializeDictionaryToJsonString(dict))
        Dim nvc As New NameValueCollection From {{"k", "v w"}}
        ' The NameValueCollection version leaves "v w" as it is, without encoding it.
        Assert.Equal("k=v w", Utils.ParseQueryStringFromNameValueCollection(nvc))
        Assert.Equal("{""k"":""v w""}", Utils.SerializeNameValueCollectionToJsonString(nvc))

        ' The patterns apply in turn: the first picks "id=42" from the text, and the second pulls
        ' "42" out of that match.
        Assert.Equal("42", Utils.RegexGet("x id=42 y", New String() {"id=\d+", "\d+"}))
        Assert.Equal({"1", "22"}, Utils.RegexGetAll("a1b22", "\d+"))
        ' Index 2 is the second capture group; index 0 would be the whole match.
        Assert.Equal("b", Utils.RegexGetGroups("a=b", "(\w)=(\w)")(2).Value)
        Assert.Equal("Hi there", Utils.RemoveHtmlTags("<p>Hi <b>there</b></p>"))
        Assert.Equal("Tom &amp; &#39;Jerry&#39;", Utils.GetHtmlTitle("<html><title>Tom & ""Jerry""</title></html>"))
        ' All five predefined XML entities are encoded, and XMLDecode reverses them.
        Assert.Equal("&lt;a&gt; &amp; &apos;&quot;", Utils.XMLEncode("<a> & '"""))
        Assert.Equal("<a> & '""", Utils.XMLDecode("&lt;a&gt; &amp; &apos;&quot;"))
        ' Named HTML entities beyond XML's, such as &eacute;, are decoded too.
        Assert.Equal("<é>", Utils.HtmlDecode("&lt;&eacute;&gt;"))
    End Sub

    <Fact>
    Public Sub BadOrMissingJsonGivesNothingOrTheDefault()
        ' Broken JSON, a top-level array and an empty string each give Nothing.
        Assert.Null(Utils.ParseJson("{bad"))
        Assert.Null(Utils.ParseJson("[1,2]"))
        Assert.Null(Utils.ParseJson(""))
        Dim json As JObject = Utils.ParseJson("{""a"":{""b"":1}}")
        Assert.Equal("none", Utils.GetJsonValueFromKey(json, New String() {"a", "x"}, "none"))
        ' A path that goes past a leaf value (b is 1) gives the default.
        Assert.Equal("none", Utils.GetJsonValueFromKey(json, New String() {"a", "b", "c"}, "none"))
        Assert.Equal("dflt", Utils.GetJsonValueFromKey(json, "missing", "dflt"))
        ' The Object overload without a default gives Nothing for a missing path.
        Assert.Null(Utils.GetJsonValueFromKey(CObj(json), New String() {"x", "y"}))
    End Sub

    <Fact>
    Public Sub RegexHelpersReturnEmptyOnNoMatchOrABadPattern()
        Assert.Equal("", Utils.RegexGet("abc", "\d"))
        ' A bad pattern gives "" here, while RegexGetAll throws an ArgumentException for the same
        ' pattern.
        Assert.Equal("", Utils.RegexGet("abc", "("))
        Assert.Equal("", Utils.RegexGetGroup("abc", "(b)", -1))
        Assert.Equal("B", Utils.RegexGetGroup("aBc", "(b)", 1))
        ' With False as the fourth argument, the lower-case pattern no longer matches the capital
        ' B that it matches by default.
        Assert.Equal("", Utils.RegexGetGroup("aBc", "(b)", 1, False))
        ' No match gives Nothing, not an empty collection.
        Assert.Null(Utils.RegexGetGroups("abc", "\d"))
        Assert.ThrowsAny(Of ArgumentException)(Sub() Utils.RegexGetAll("abc", "("))
    End Sub

    <Fact>
    Public Sub ForceCanonicalPathAndQueryFindsTheUriFlags()
        Dim uri As New Uri("http://example.test/a/b?q=1")
        ' True reports that the Uri flags were found and set; the path and query are left
        ' unchanged.
        Assert.True(Utils.ForceCanonicalPathAndQuery(uri))
        Assert.Equal("/a/b?q=1", uri.PathAndQuery)
    End Sub

    <Fact>
    Public Sub InArrayPassesOverANothingElement()
        ' A Nothing element is passed over without throwing.
        Assert.True(Utils.InArray("b", New String() {"a", Nothing, "b"}))
        Assert.False(Utils.InArray("c", New String() {"a", Nothing, "b"}))
    End Sub

    <Fact>
    Public Sub XmlHelperReadsUpdatesInsertsAndDeletes()
        Dim file As String = Path.Combine(Path.GetTempPath(), "cu-xml-" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            IO.File.WriteAllText(file, "<root><item id=""1"">old</item></root>")
            ' An empty attribute name targets the node's text; a non-empty one targets that
            ' attribute.
            Assert.True(XmlHelper.Update(file, "/root/item", "", "new"))
            Assert.True(XmlHelper.Update(file, "/root/item", "id", "2"))
            ' A non-empty element name adds a child element with the given text; an empty element
            ' name with an attribute name sets an attribute on the node instead.
            Assert.True(XmlHelper.Insert(file, "/root", "child", "", "text"))
            Assert.True(XmlHelper.Insert(file, "/root", "", "ver", "3"))
            Assert.Equal("new", XmlHelper.Read(file, "/root/item", ""))
            Assert.Equal("2", XmlHelper.Read(file, "/root/item", "id"))
            Assert.Equal("text", XmlHelper.Read(file, "/root/child", ""))
            Assert.Equal("3", XmlHelper.Read(file, "/root", "ver"))
            ' Delete with an attribute name removes only that attribute; with "" it removes the
            ' whole node.
            XmlHelper.Delete(file, "/root/item", "id")
            Assert.Equal("", XmlHelper.Read(file, "/root/item", "id"))
            XmlHelper.Delete(file, "/root/child", "")
            Assert.Equal("", XmlHelper.Read(file, "/root/child", ""))
            ' A missing node or file leaves the file as it is, reports the failure and reads as empty.
            Assert.False(XmlHelper.Update(file, "/root/none", "", "x"))
            Assert.False(XmlHelper.Update(file & ".missing", "/root", "", "x"))
            Assert.False(XmlHelper.Insert(file, "/root/none", "child", "", "x"))
            Assert.False(XmlHelper.Insert(file, "/root", "bad name", "", "x"))
            Assert.False(XmlHelper.Delete(file, "/root/none", ""))
            ' Whitespace between tags is collapsed before comparing, because the saved file may be
            ' indented; root keeps ver="3", item has lost id, and child is gone.
            Assert.Equal("<root ver=""3""><item>new</item></root>", Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(file), ">\s+<", "><"))
            Assert.Equal("", XmlHelper.Read(file & ".missing", "/root", ""))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
