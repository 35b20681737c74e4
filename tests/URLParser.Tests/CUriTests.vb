Public Class CUriTests

	Private Function Parse(ByVal sUri As String) As CUri
		Dim oUri As New CUri()
		oUri.Uri = sUri
		Return oUri
	End Function

	' The written scheme, else http; text before the colon holding "." or "@" is a host.
	<Theory>
	<InlineData("https://example.com/", "https")>
	<InlineData("mailto:someone@example.com", "mailto")>
	<InlineData("example.com", "http")>
	<InlineData("example.com:8080/x", "http")>
	<InlineData("user@host.com:21", "http")>
	Public Sub ProtocolIsTheWrittenSchemeElseHttp(ByVal sUri As String, ByVal sProtocol As String)
		Assert.Equal(sProtocol, Parse(sUri).Protocol)
	End Sub

	<Fact>
	Public Sub HostAndPortComeWithoutCredentials()
		Dim oUri As CUri = Parse("ftp://user:pass@ftp.example.com:2121/pub/file.txt")
		Assert.Equal("ftp.example.com", oUri.Host)
		Assert.Equal(2121, oUri.Port)
	End Sub

	<Theory>
	<InlineData("http://example.com:abc/", 80)>
	<InlineData("irc://irc.example.net:0/chan", 6667)>
	<InlineData("gopher://g.example.com/", 0)>
	Public Sub PortFallsBackToTheSchemesPort(ByVal sUri As String, ByVal iPort As Integer)
		Assert.Equal(iPort, Parse(sUri).Port)
	End Sub

	<Fact>
	Public Sub CredentialsComeFromBeforeTheAt()
		Dim oUri As CUri = Parse("ftp://user:pass@ftp.example.com/")
		Assert.Equal("user", oUri.Username)
		Assert.Equal("pass", oUri.Password)
		oUri.Uri = "ftp://anon@ftp.example.com/"
		Assert.Equal("anon", oUri.Username)
		Assert.Null(oUri.Password)
		oUri.Uri = "ftp://ftp.example.com/"
		Assert.Null(oUri.Username)
		Assert.Null(oUri.Password)
	End Sub

	<Fact>
	Public Sub ResourceAndQuerySplitAtTheQuestionMark()
		Dim oUri As CUri = Parse("https://example.com/dir?x=1")
		Assert.Equal("/dir", oUri.Resource)
		Assert.Equal("x=1", oUri.QueryString)
		Assert.Equal("/dir?x=1", oUri.FullResource)
		oUri.Uri = "https://example.com"
		Assert.Equal("/", oUri.Resource)
		Assert.Equal("", oUri.QueryString)
		Assert.Equal("/", oUri.FullResource)
	End Sub

	<Fact>
	Public Sub BackslashesCountAsSlashes()
		Dim oUri As CUri = Parse("https:\\example.com\dir\f?q=1")
		Assert.Equal("https", oUri.Protocol)
		Assert.Equal("example.com", oUri.Host)
		Assert.Equal("/dir/f", oUri.Resource)
	End Sub

	<Fact>
	Public Sub ResourceFollowsAHostThatAlsoStandsInTheScheme()
		Assert.Equal("/pub", Parse("ftp://ftp/pub").Resource)
		Assert.Equal("/etc/x", Parse("file:///etc/x").Resource)
	End Sub

	<Fact>
	Public Sub EmptyUriKeepsThePreviousParse()
		Dim oUri As New CUri()
		Assert.False(oUri.Initialized)
		oUri.Uri = ""
		Assert.False(oUri.Initialized)
		oUri.Uri = "https://example.com/dir"
		Assert.True(oUri.Initialized)
		oUri.Uri = ""
		oUri.Uri = Nothing
		Assert.True(oUri.Initialized)
		Assert.Equal("https://example.com/dir", oUri.Uri)
		Assert.Equal("example.com", oUri.Host)
	End Sub

End Class
