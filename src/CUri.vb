Imports Microsoft.VisualBasic
Imports System


''' <summary>
''' Helper class to parse URLs / URIs
''' </summary>
Public Class CUri

	Private sURI As String
	Private sProtocol As String
	Private sHost As String
	Private sUser As String
	Private sPwd As String
	Private sRes As String
	Private iPort As Integer
	Private sResQuery as String

	Private bInit As Boolean

	Private Const CURI_DEFAULT_TCPPROTOCOL As String = "http"

	Public Sub New()
	End Sub

	''' <summary>
	''' Schemes not listed here fall through and return 0.
	''' </summary>
	Private Function getPortFromProtocol(ByVal sProtocol As String) As Integer
		Select Case LCase(sProtocol)
			Case CURI_DEFAULT_TCPPROTOCOL
				Return 80
			Case "https"
				Return 443
			Case "ftp"
				Return 21
			Case "telnet"
				Return 23
			Case "finger"
				Return 79
			Case "irc"
				Return 6667
		End Select
	End Function

	''' <summary>
	''' True if the object has been initialized via an Uri; false else
	''' </summary>
	Public ReadOnly Property Initialized() as Boolean
		Get
			Return bInit
		End Get
	End Property

	''' <summary>
	''' Get/Set an Uri to be parsed
	''' </summary>
	Public Property Uri As String
		Get
			Return sURI
		End Get
		Set(sURI As String)
			' Empty input, and Nothing, which compares equal to "", is ignored and keeps the
			' previous parse and Initialized state.
			If sURI = "" Then Return
			Me.sURI = sURI
			' Each parser works from the raw string on its own, so their order does not
			' matter; bInit is set last.
			sProtocol = parseProtocol(sURI)
			sHost = parseHost(sURI)
			sUser = parseUsername(sURI)
			sPwd = parsePassword(sURI)
			sRes = parseResource(sURI)
			iPort = parsePort(sURI)
			sResQuery = parseQuery(sURI)
			bInit = True
		End Set
	End Property

	''' <summary>
	''' Get the Uri protocol
	''' </summary>
	Public ReadOnly Property Protocol As String
		Get
			Return sProtocol
		End Get
	End Property

	''' <summary>
	''' Get the Uri host name
	''' </summary>
	Public ReadOnly Property Host As String
		Get
			Return sHost
		End Get
	End Property

	''' <summary>
	''' Get the Uri resource name
	''' </summary>
	Public ReadOnly Property Resource As String
		Get
			Return sRes
		End Get
	End Property

	''' <summary>
	''' Get the full Uri resource name, including its GET query, if any
	''' </summary>
	Public ReadOnly Property FullResource as String
		Get
			If Not sResQuery = "" Then
				Return sRes & "?" & sResQuery
			Else
				Return sRes
			End If
		End Get
	End Property

	''' <summary>
	''' Get the GET query, if any
	''' </summary>
	Public ReadOnly Property QueryString() As String
		Get
			Return sResQuery
		End Get
	End Property

	''' <summary>
	''' Get the Uri username, if given; null string else
	''' </summary>
	Public ReadOnly Property Username As String
		Get
			Return sUser
		End Get
	End Property

	''' <summary>
	''' Get the Uri password, if given; null string else
	''' </summary>
	Public ReadOnly Property Password As String
		Get
			Return sPwd
		End Get
	End Property

	''' <summary>
	''' Get the Uri port
	''' </summary>
	Public ReadOnly Property Port As Integer
		Get
			Return iPort
		End Get
	End Property

	Private Function parseProtocol(ByVal sURI As String)
		' Backslashes count as slashes, so positions agree with the other parsers.
		sURI = Replace(sURI, "\", "/")
		Dim iSlash As Integer = InStr(sURI, "/")
		Dim iColon As Integer = InStr(sURI, ":")
		Dim iPos As Integer
		' A colon counts as the scheme separator only if no slash comes before it, except the
		' slash right after it. With neither slash nor colon the input is a bare host and gets
		' the default scheme.
		If (iSlash = 0 And iColon = 0) Or (iSlash > 0 And iSlash <= iColon + 1) Then
			iPos = InStr(sURI, "://")
			If iPos > 0 And iPos <= iSlash - 1 Then
				Return Left(sURI, iPos - 1)
			Else
				Return CURI_DEFAULT_TCPPROTOCOL
			End If
		Else
			' Text before the colon holding a dot or "@" is a host or credentials, so
			' "example.com:8080" and "u@h:21" fall back to http.
			If InStr(Left(sURI, iColon), ".") > 0 Or InStr(Left(sURI, iColon), "@") > 0 Then
				iColon = 0
			End If
			iPos = iColon
			If iPos > 0 Then
				Return Left(sURI, iPos - 1)
			Else
				Return CURI_DEFAULT_TCPPROTOCOL
			End If
		End If
	End Function

	Private Function parseHost(ByVal sURI As String) As String

		Dim sParseHostUrl As String = parseHostUrl(sURI)
		Dim sHostUrl As String
		If InStr(sParseHostUrl, "@") > 0 Then
			' Credentials end at the first "@"; only the text after it holds host and port.
			sHostUrl = Right(sParseHostUrl, Len(sParseHostUrl) - InStr(sParseHostUrl, "@"))
		Else
			sHostUrl = sParseHostUrl
		End If

		If InStr(sHostUrl, ":") > 0 Then
			sHostUrl = Left(sHostUrl, InStr(sHostUrl, ":") - 1)
		End If

		Return sHostUrl
	End Function

	Private Function parseHostUrl(ByVal sURI As String)

		sURI = Replace(sURI, "\", "/")

		Dim sPrtc As String = parseProtocol(sURI)
		Dim iAdd As Integer
		If InStr(Len(sPrtc), sURI, "://") = Len(sPrtc) + 1 Then
			iAdd = 3
		ElseIf InStr(Len(sPrtc), sURI, ":") = Len(sPrtc) + 1 And Left(sURI, Len(sPrtc)) = sPrtc Then
			iAdd = 1
		Else
			' The scheme was defaulted rather than written, so this makes iPos1 zero and the
			' host part starts at the first character.
			iAdd = Len(sPrtc) * -1
		End If

		Dim iPos1 As Integer = Len(sPrtc) + iAdd
		Dim iPos2 As Integer = InStr(iPos1 + 1, sURI, "/")
		If Not iPos2 > 0 Then iPos2 = Len(sURI) + 1

		Return Mid(sURI, iPos1 + 1, iPos2 - iPos1 - 1)
	End Function

	Private Function parsePort(ByVal sURI As String) As Integer

		Dim iPort As Integer
		Dim sParseHostUrl As String = parseHostUrl(sURI)
		Dim sHostUrl As String
		If InStr(sParseHostUrl, "@") > 0 Then
			sHostUrl = Right(sParseHostUrl, Len(sParseHostUrl) - InStr(sParseHostUrl, "@"))
		Else
			sHostUrl = sParseHostUrl
		End If
		If InStr(sHostUrl, ":") > 0 Then
			sHostUrl = Right(sHostUrl, Len(sHostUrl) - InStr(sHostUrl, ":"))
			If Not sHostUrl = "" And IsNumeric(sHostUrl) Then
				iPort = CInt(sHostUrl)
			End If
		End If

		' Zero means no port, a non-numeric one or an explicit ":0". It is replaced by the
		' scheme's usual port.
		If iPort = 0 Then iPort = getPortFromProtocol(parseProtocol(sURI))

		Return iPort

	End Function

	Private Function parseResource(ByVal sURI As String) As String

		sURI = Replace(sURI, "\", "/")
		Dim sRes As String
		Dim iPos1 As Integer
		Dim sHostUrl As String = parseHostUrl(sURI)
		' The host part ends at a slash or the end and starts after a written "scheme://", so
		' iPos1 is the index of its last character even when its text also stands in the
		' scheme ("ftp://ftp/pub") or it is empty ("file:///etc").
		Dim sPrtc As String = parseProtocol(sURI)
		Dim iStart As Integer = 1
		If Left(sURI, Len(sPrtc) + 3) = sPrtc & "://" Then iStart = Len(sPrtc) + 4
		iPos1 = InStr(iStart, sURI & "/", sHostUrl & "/") + Len(sHostUrl) - 1
		If iPos1 < Len(sURI) Then
			sRes = Right(sURI, Len(sURI) - iPos1)
		Else
			' Nothing after the host means the root resource.
			sRes = "/"
		End If
		Dim iPos2 As Integer = InStr(sRes, "?")
		If iPos2 > 0 Then sRes = Left(sRes, iPos2 - 1)
		Return sRes

	End Function

	Private function parseQuery(ByVal sURI as String) as String

		sURI = Replace(sURI, "\", "/")
		Dim sRes as String
		Dim iPos1 as Integer
		dim sHostUrl as String = parseHostUrl(sURI)
		Dim sPrtc As String = parseProtocol(sURI)
		Dim iStart As Integer = 1
		If Left(sURI, Len(sPrtc) + 3) = sPrtc & "://" Then iStart = Len(sPrtc) + 4
		iPos1 = InStr(iStart, sURI & "/", sHostUrl & "/") + Len(sHostUrl) - 1
		if iPos1 < Len(sURI) Then
			sRes = Right(sURI, Len(sURI) - iPos1)
		Else
			sRes = "/"
		end if
		Dim iPos2 as Integer = InStr(sRes, "?")
		if iPos2 > 0 Then
			sRes = Right(sRes, Len(sRes) - iPos2)
		Else
			' Without "?" the query is empty, which lets FullResource leave out the "?".
			sRes = "" 
		End If
		Return sRes

	End Function

	Private Function parseUsername(ByVal sURI As String) As String

		Dim sUsername As String
		Dim sCredentials As String
		Dim sHostUrl As String = parseHostUrl(sURI)
		Dim iPos1 As Integer = InStr(sHostUrl, "@")
		' Without "@" there are no credentials and Nothing is returned.
		If iPos1 > 0 Then
			sCredentials = Left(sHostUrl, iPos1 - 1)
			Dim iPos2 As Integer = InStr(sCredentials, ":")
			If iPos2 > 0 Then
				sUsername = Left(sCredentials, iPos2 - 1)
			Else
				sUsername = sCredentials
			End If
		End If

		Return sUsername

	End Function

	Private Function parsePassword(ByVal sURI As String) As String

		Dim sPassword As String
		Dim sCredentials As String
		Dim sHostUrl As String = parseHostUrl(sURI)
		Dim iPos1 As Integer = InStr(sHostUrl, "@")
		If iPos1 > 0 Then
			sCredentials = Left(sHostUrl, iPos1 - 1)
			Dim iPos2 As Integer = InStr(sCredentials, ":")
			' The password is the text after the first colon before "@"; a user part with no
			' colon gives Nothing.
			If iPos2 > 0 Then
				sPassword = Right(sCredentials, Len(sCredentials) - iPos2)
			End If
		End If

		Return sPassword

	End Function

End Class
