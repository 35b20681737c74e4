Module Program

	Sub Main(ByVal args As String())
		Dim oUri As New CUri()
		For Each sArg As String In args
			oUri.Uri = sArg
			Console.WriteLine("Uri:          " & sArg)
			Console.WriteLine("Initialized:  " & oUri.Initialized)
			Console.WriteLine("Protocol:     " & oUri.Protocol)
			Console.WriteLine("Host:         " & oUri.Host)
			Console.WriteLine("Port:         " & oUri.Port)
			Console.WriteLine("Username:     " & oUri.Username)
			Console.WriteLine("Password:     " & oUri.Password)
			Console.WriteLine("Resource:     " & oUri.Resource)
			Console.WriteLine("QueryString:  " & oUri.QueryString)
			Console.WriteLine("FullResource: " & oUri.FullResource)
			Console.WriteLine()
		Next
	End Sub

End Module
