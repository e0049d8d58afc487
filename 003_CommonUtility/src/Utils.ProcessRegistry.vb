' Shared helpers that mostly turn failures into a fallback value rather than an exception: a free
' file name, the UI culture name, a process lookup, a child process's captured output, a free
' loopback port, per-user registry values, an embedded resource stream, and random or hashed
' bytes. GetRandomDataBase64Url relies on Base64UrlEncodeNoPadding, and GetOSUID delegates to
' GetUid.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Public Class Utils
	Public Shared Function GetNoDuplicateName(filepath As String) As String
		Try

			Dim exist As Boolean

			exist = File.Exists(filepath)


			If exist = False Then
				Return filepath
			End If

			Dim dirName = Path.GetDirectoryName(filepath)
			Dim name = Path.GetFileNameWithoutExtension(filepath)
			Dim extension = Path.GetExtension(filepath)

			Dim index As Integer
			index = 1

			' Reuses an existing counter, so "report(3).txt" continues at report(4).txt, while
			' "report.txt" starts at report(2).txt. At least one character must come before the
			' parenthesis.
			Dim match = Regex.Match(name, "^(.+)\((\d+)\)$")

			If match.Success Then
				name = match.Groups(1).Value

				' A counter too large for Integer throws here, and the catch then returns the path
				' unchanged.
				index = Integer.Parse(match.Groups(2).Value)
			End If

			Do
				System.Threading.Interlocked.Increment(index)

				filepath = Path.Combine(dirName, String.Format("{0}({1}){2}", name, index, extension))

				exist = File.Exists(filepath)
			Loop While exist

		Catch ex As Exception

			' Returns the path as it stood when the failure happened.
			Return filepath
		End Try

		Return filepath
	End Function

	Public Shared Function GetOSLanguage() As String
		Dim CultureName As String

		CultureName = String.Empty

		Try
			CultureName = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
		Catch e As Exception
		End Try


		' An empty name, such as that of the invariant culture, falls back to the installed UI
		' culture, and then to "".
		If String.IsNullOrWhiteSpace(CultureName) Then
			Try
				CultureName = System.Globalization.CultureInfo.InstalledUICulture.Name
			Catch e As Exception
			End Try
		End If


		If String.IsNullOrWhiteSpace(CultureName) Then
			CultureName = ""
		End If

		Return CultureName
	End Function

	Public Shared Function GetOSUID() As String
		Return Utils.GetUid()
	End Function


	Public Shared Function GetProcessByID(id As String) As Process
		Dim result As Process
		Dim foundProcess As Process
		foundProcess = Nothing

		If Not String.IsNullOrWhiteSpace(id) Then
			Try
				' A non-numeric id, or no running process with that id, throws and yields Nothing.
				foundProcess = Process.GetProcessById(Integer.Parse(id))
				Return foundProcess
			Catch e As Exception
				result = foundProcess
			End Try
		Else
			result = foundProcess
		End If

		Return result
	End Function

	Public Shared Function GetProcessByName(name As String) As Process
		Dim foundProcess As Process
		foundProcess = Nothing

		Try
			Dim processList = Process.GetProcessesByName(name)

			If processList IsNot Nothing AndAlso processList.Length > 0 Then
				' Only the first of possibly several same-named processes is returned.
				foundProcess = processList(0)
			End If
		Catch e As Exception
		End Try


		Return foundProcess
	End Function

	Public Shared Function GetProcessOutput(fileName As String, args As String, Optional ByRef exception As Exception = Nothing) As String
		Dim output As String

		Try
			Dim proc = New Process()
			proc.StartInfo.UseShellExecute = False
			proc.StartInfo.RedirectStandardOutput = True
			proc.StartInfo.RedirectStandardError = True
			proc.StartInfo.FileName = fileName
			proc.StartInfo.Arguments = args
			proc.StartInfo.CreateNoWindow = True

			proc.Start()

			' stderr is read alongside stdout, so neither pipe fills and blocks the child.
			Dim standardErrorTask = proc.StandardError.ReadToEndAsync()
			Dim standardOutput As String = proc.StandardOutput.ReadToEnd()
			Dim standardError As String = standardErrorTask.Result

			proc.WaitForExit()

			' Stdout comes before stderr in the result, so the two streams are not interleaved.
			output = standardOutput & "" & standardError

		Catch e As Exception
			' Only a failure writes the caller's ByRef exception. On success it keeps whatever
			' value it already had.
			exception = e

			output = String.Empty
		End Try

		Return output
	End Function

	Public Shared Function GetRandomDataBase64Url(length As UInt32) As String
		Dim rng = New System.Security.Cryptography.RNGCryptoServiceProvider()
		' A length of 0 gives an empty array and so an empty string.
		Dim bytes = New Byte(length - 1) {}
		rng.GetBytes(bytes)
		Return Utils.Base64UrlEncodeNoPadding(bytes)
	End Function


	Public Shared Function GetRandomUnusedPort() As Integer
		Return GetRandomUnusedPort(Nothing)
	End Function

	Public Shared Function GetRandomUnusedPort(Ports As Integer()) As Integer
		Dim freePort As Integer
		Dim retryCount As Integer

		If Ports Is Nothing Then
			retryCount = 0
			Do
				Try
					' Port 0 makes the OS pick a free port. The listener is stopped before
					' returning, so the port is only known to be free at that moment.
					Dim listener = New TcpListener(IPAddress.Loopback, 0)

					listener.Start()
					freePort = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
					listener.[Stop]()

					Return freePort
				Catch e As Exception
					retryCount += 1
				End Try
			Loop While retryCount <= 10
		Else
			' Listed ports are tried in order, and the first one that binds is returned.
			For Each port As Integer In Ports
				Try
					Dim listener = New TcpListener(IPAddress.Loopback, port)

					listener.Start()
					freePort = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
					listener.[Stop]()

					Return freePort
				Catch e As Exception
				End Try
			Next
		End If

		Return 54321
	End Function


	Public Shared Function GetRegistry(AppName As String, Key As String, Optional DefaultValue As String = "") As String
		Dim result As String
		Dim registryValue As String
		Dim value As Object
		Dim flag As Boolean

		Try
			Dim subKey As Object
			Dim subKeyPath As String = "Software\" & AppName
			subKey = My.Computer.Registry.CurrentUser.OpenSubKey(subKeyPath)

			If subKey Is Nothing Then
				' A missing key is created, so even a read leaves HKCU\Software\AppName behind.
				subKey = My.Computer.Registry.CurrentUser.CreateSubKey(subKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
			End If

			value = DirectCast(subKey, RegistryKey).GetValue(Key)
			flag = (value Is Nothing)

			If flag = True Then
				registryValue = DefaultValue
			Else
				registryValue = value.ToString()
			End If

		Catch e As Exception
			' Any failure, like a missing value, yields DefaultValue.
			registryValue = DefaultValue
		End Try


		result = registryValue

		Return result
	End Function

	Public Shared Function GetRegistryValue(registryKey As RegistryKey, keyName As String) As String
		Dim value As Object

		Try
			' A Nothing key or a blank name returns an empty string without reading.
			If registryKey IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(keyName) Then
				value = registryKey.GetValue(keyName)
				If value IsNot Nothing Then
					Return value.ToString()
				End If
			End If
		Catch e As Exception
		End Try

		Return String.Empty
	End Function

	Public Shared Function GetResource(fileName As String, Optional assembly As Assembly = Nothing) As Stream
		'https://stackoverflow.com/questions/3314140/how-to-read-embedded-resource-text-file
		Try
			If assembly Is Nothing Then
				' When no assembly is given, the entry assembly is searched. Any failure,
				' including a null entry assembly, returns Nothing.
				assembly = Assembly.GetEntryAssembly()
			End If

			Dim resourcePath As String = String.Format("", assembly.GetName().Name, fileName)

			Return assembly.GetManifestResourceStream(resourcePath)
		Catch e As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function GetSHA256(inputStirng As String) As Byte()
		' ASCII encoding replaces each non-ASCII character with "?" before hashing.
		Dim inputBytes = Encoding.ASCII.GetBytes(inputStirng)
		Return New SHA256Managed().ComputeHash(inputBytes)
	End Function

	Public Shared Function Base64UrlEncodeNoPadding(buffer As Byte()) As String
		' Produces URL-safe base64 with no padding, for example bytes FB FF give "+/8=", which
		' becomes "-_8".
		Return Convert.ToBase64String(buffer).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
	End Function

End Class
