Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Keeps licence state in shared module fields. ActivateLicense sets LicenseeName, IsLicensed and
''' LicenseParts. PromptForLicense saves an accepted code and starts a thread for the two online
''' checks. CheckVersionList may set IsRevoked and clear the licence.
''' </summary>
Friend Module LicenseManager
    ''' <summary>
    ''' Only the key and IV lengths of this provider are read. Decryption always receives an
    ''' explicit key and IV.
    ''' </summary>
    Private _tripleDes As New TripleDESCryptoServiceProvider
    Private _sha256 As New SHA256Managed
    Public IsRevoked, IsLicensed As Boolean
    Public LicenseeName As String = ""
    ''' <summary>
    ''' Empty until a code decrypts. It then holds the fields split on the wildcard separator: the
    ''' resource name, the licensee, and a numeric licence count.
    ''' </summary>
    Public LicenseParts() As String = New String(-1) {}

    ''' <summary>
    ''' The cipher text arrives as the bytes of a Base64 string. It is decoded, then decrypted with
    ''' the given key and an IV made by hashing that same key down to the IV length. Any failure
    ''' returns Nothing. NUL characters are stripped because the output buffer is larger than the
    ''' plain text and its unused tail stays zero.
    ''' </summary>
    Private Function Decrypt(ByVal cipherText() As Byte, ByVal key() As Byte) As String
        Dim decryptor As ICryptoTransform = Nothing
        Try
            Dim buffer As Byte() = Convert.FromBase64String(Encoding.UTF8.GetString(cipherText))
            Using memoryStream As New MemoryStream(buffer)
                Dim plainBuffer As Byte() = New Byte(buffer.Length) {}
                decryptor = _tripleDes.CreateDecryptor(key, HashToLength(key, _tripleDes.IV.Length))
                Using cryptoStream As New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
                    cryptoStream.Read(plainBuffer, 0, plainBuffer.Length)
                End Using
                Return Encoding.UTF8.GetString(plainBuffer).Replace(ChrW(0), "")
            End Using
        Catch
            Return Nothing
        Finally
            If decryptor IsNot Nothing Then
                decryptor.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' A key that already has the cipher's key length is returned unchanged; a key of any other
    ''' length is replaced by leading bytes of its SHA-256 hash.
    ''' </summary>
    Private Function AdjustKey(ByVal key() As Byte) As Byte()
        Dim keyLength As Integer = _tripleDes.Key.Length
        If key.Length <> keyLength Then
            Dim adjusted As Byte() = New Byte(keyLength - 1) {}
            Array.Copy(_sha256.ComputeHash(key), adjusted, keyLength - 1)
            Return adjusted
        End If
        Return key
    End Function

    Private Function HashStringToLength(ByVal text As String, ByVal length As Integer) As Byte()
        Return HashToLength(Encoding.UTF8.GetBytes(text), length)
    End Function

    ''' <summary>
    ''' Derives a fixed-size value from the SHA-256 of data, so a given key always yields the same
    ''' IV.
    ''' </summary>
    Private Function HashToLength(ByVal data() As Byte, ByVal length As Integer) As Byte()
        Dim buffer As Byte() = New Byte(length - 1) {}
        Array.Copy(_sha256.ComputeHash(Encoding.UTF8.GetBytes(Encoding.UTF8.GetString(data))), buffer, length - 1)
        Return buffer
    End Function

    ''' <summary>
    ''' Resets the in-memory state and deletes the saved code. Errors, such as the setting not
    ''' existing, are swallowed so that callers can use this as a fallback.
    ''' </summary>
    Public Sub ClearLicense()
        Try
            IsLicensed = False
            LicenseeName = ""
            DeleteSetting(AppSettings2._resourceName, "设置", "LicenseCode")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Validation is purely local. The code is decrypted with a key derived from the resource name
    ''' and split, and it is accepted when field 0 equals that name and field 1 is not empty. Any
    ''' other result, or any exception such as a non-numeric count in CInt, calls ClearLicense,
    ''' which also erases a previously saved code.
    ''' </summary>
    Public Function ActivateLicense(ByVal licenseCode As String) As Boolean
        LicenseeName = ""
        IsLicensed = False
        If licenseCode = "" Then Return IsLicensed
        Try
            LicenseParts = Split(LicenseManager.Decrypt(Encoding.UTF8.GetBytes(licenseCode.Trim), LicenseManager.AdjustKey(Encoding.UTF8.GetBytes(AppSettings2._resourceName))), AppSettings2._wildcard)
            If LicenseParts.Length >= 3 AndAlso LicenseParts(0) = AppSettings2._resourceName AndAlso LicenseParts(1) <> "" Then
                ' Fields resource, "Name", "1" give "Name (1 license)". A count of 250 gives "Name
                ' (250+ licenses)".
                LicenseeName = LicenseParts(1) & " (" & LicenseParts(2) & IIf(CInt(LicenseParts(2)) >= 200, "+", "").ToString & " license" & IIf(CInt(LicenseParts(2)) > 1, "s", "").ToString & ")"
                IsLicensed = True
            Else
                LicenseManager.ClearLicense()
            End If
        Catch
            LicenseManager.ClearLicense()
        End Try
        Return IsLicensed
    End Function

    ''' <summary>
    ''' Loops back through the again label until the user enters a valid code or leaves the box
    ''' empty. A valid code is saved, and the online checks then run on their own thread so this
    ''' returns without waiting on the network.
    ''' </summary>
    Public Function PromptForLicense() As Boolean
again:
        Dim license As String = "What benefits are available if I purchase a commercial license?"
        license &= vbCrLf & "1) Use in commercial purpose"
        license &= vbCrLf & "2) Support the development of future versions"
        license &= vbCrLf & "3) Get a unique license name"
        license &= vbCrLf & "4) Lifetime Free Upgrades"
        license &= vbCrLf & "5) Additional features: "
        ' The feature list depends on the resource name; for an unlisted name only the heading
        ' line is shown.
        If AppSettings2._resourceName = "fishDatabase" Then
            license &= vbCrLf & "  > AutoComplete"
            license &= vbCrLf & "  > SQL Profiler"
            license &= vbCrLf & "  > Cell and Form Editor"
            license &= vbCrLf & "  > Database Diagram"
            license &= vbCrLf & "  > Data Visualization"
        ElseIf AppSettings2._resourceName = "fishDictionary" Then
            license &= vbCrLf & "  > Google+Bing (2-in-1)"
            license &= vbCrLf & "  > Autoplay (TTS)"
            license &= vbCrLf & "  > Word Recall and Alarm Clock"
            license &= vbCrLf & "  > SQLite Format"
            license &= vbCrLf & "  > Bing wallpaper"
        ElseIf AppSettings2._resourceName = "welleVik" Then
            license &= vbCrLf & "  > <none>"
        ElseIf AppSettings2._resourceName = "fishCapture" Then
            license &= vbCrLf & "  > Auto Capture"
        ElseIf AppSettings2._resourceName = "fishConvert" Then
            license &= vbCrLf & "  > 4-in-1 translation"
            license &= vbCrLf & "  > Text Suggestions"
            license &= vbCrLf & "  > XML and JSON Formatting"
        ElseIf AppSettings2._resourceName = "fishResource" Then
            license &= vbCrLf & "  > Multi-language Translation"
        ElseIf AppSettings2._resourceName = "fishVocabulary" Then
            license &= vbCrLf & "  > Test Mode"
            license &= vbCrLf & "  > Bilingual pronunciation"
        End If
        Dim licenseCode As String = InputBox("Please paste your license code for " & Application.ProductName & "." & vbCrLf & vbCrLf & license & vbCrLf & vbCrLf & vbCrLf & "License code:", Application.ProductName, "").Trim
        ' InputBox also returns an empty string on Cancel, so cancelling leads to the purchase
        ' offer and returns False.
        If licenseCode = "" Then
            ' purchase license
            Dim url As String = "http://vendor.example/Purchase2.htm"
            If MessageBox.Show("Purchase Commercial Use License?" & vbCrLf & url, "商业许可证" & Application.ProductName & "?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return False
            Process.Start(url)
            Return False
        End If
        Try
            ' Throwing sends an invalid code into the same Catch as any other failure, which shows
            ' the warning and goes back to the prompt.
            If Not ActivateLicense(licenseCode) Then Throw New Exception("")
            SaveSetting(AppSettings2._resourceName, "设置", "LicenseCode", licenseCode)
            ' RunOnlineChecks forces both checks, so they run even if they already ran today.
            Dim thread As New Threading.Thread(AddressOf RunOnlineChecks)
            thread.Start()
            Return True
        Catch
            MessageBox.Show("Invalid License", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GoTo again
        End Try
    End Function

    ''' <summary>
    ''' The revocation list is checked first. If it clears IsLicensed, the registration check that
    ''' follows returns at once.
    ''' </summary>
    Private Sub RunOnlineChecks()
        LicenseManager.CheckVersionList(True)
        LicenseManager.CheckRegistrationOnline(True)
    End Sub

    ''' <summary>
    ''' Reports the product, version and licensee name to the remote server at most once per
    ''' calendar day unless forced. The day of the month of the last successful call is stored under
    ''' Accessed1.
    ''' </summary>
    Public Sub CheckRegistrationOnline(Optional ByVal force As Boolean = False)
        If IsLicensed = False Then Return
        ' With nothing stored, the default is yesterday's day number, so the first call never
        ' matches. Only the day of the month is compared, so a call on the 5th after a success on
        ' the 5th of an earlier month is skipped too.
        If force = False AndAlso CInt(GetSetting(AppSettings2._resourceName, "设置", "Accessed1", Now.AddDays(-1).Day.ToString)) = Now.Day Then
            Return
        End If
        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Try
            request = CType(WebRequest.Create(New Uri("http://vendor.example/RegCheck.aspx?r=" & Application.ProductName & "/" & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "/" & LicenseeName)), HttpWebRequest)
            request.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip,deflate")
            ' The 4000 ms timeout bounds how long the background thread waits. The system proxy is
            ' used with the user's default credentials.
            request.Timeout = 4000
            request.KeepAlive = False
            request.Proxy = WebRequest.DefaultWebProxy
            request.Proxy.Credentials = CredentialCache.DefaultCredentials
            response = CType(request.GetResponse(), HttpWebResponse)
            If response.StatusCode <> HttpStatusCode.OK Then
                Return
            End If

            ' The day is recorded only after an OK response, so a failed call is retried on the
            ' next unforced call.
            SaveSetting(AppSettings2._resourceName, "设置", "Accessed1", Now.Day.ToString)
        Catch
        Finally
            ' Cleanup runs on every path and its own errors are ignored.
            Try
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                If request IsNot Nothing Then
                    request.Abort()
                    request = Nothing
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Downloads an XML revocation list, at most once a day unless forced (tracked under
    ''' Accessed2), and clears the licence when the licensee name appears in it.
    ''' </summary>
    Public Sub CheckVersionList(Optional ByVal force As Boolean = False)
        If IsLicensed = False Then Return
        If force = False AndAlso CInt(GetSetting(AppSettings2._resourceName, "设置", "Accessed2", Now.AddDays(-1).Day.ToString)) = Now.Day Then
            Return
        End If
        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Try
            Dim document As New XmlDocument

            request = CType(WebRequest.Create(New Uri("http://vendor.example/RegCheck.xml")), HttpWebRequest)
            request.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip,deflate")
            request.Timeout = 4000
            request.KeepAlive = False
            request.Proxy = WebRequest.DefaultWebProxy
            request.Proxy.Credentials = CredentialCache.DefaultCredentials
            response = CType(request.GetResponse(), HttpWebResponse)
            If Not response.StatusCode = HttpStatusCode.OK Then
                Return
            End If

            ' The day is stored before parsing, so an unreadable document still suppresses retries
            ' until the next day.
            SaveSetting(AppSettings2._resourceName, "设置", "Accessed2", Now.Day.ToString)
            document.Load(response.GetResponseStream)
            Dim versionNodes As XmlNodeList = document.SelectNodes("/Versions")
            ' Exactly one Versions root is required; otherwise nothing changes.
            If versionNodes.Count <> 1 Then Return
            ' The Version element's text goes through DecompressBase64 and then
            ' AppSettings2.DecryptString with a product-dependent last argument. The result is
            ' split on "|" and searched for the licensee field LicenseParts(1).
            IsRevoked = Array.IndexOf(AppSettings2.DecryptString(LicenseManager.DecompressBase64(versionNodes.Item(0).Item("Version").InnerText), Chr(255), IIf(AppSettings2._resourceName = "fishCapture", 1, 0)).Split("|"c), LicenseParts(1)) > -1
            ' Revocation sets IsLicensed to False and removes the saved code.
            If IsRevoked Then LicenseManager.ClearLicense()
        Catch
        Finally
            Try
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing
                End If

                If request IsNot Nothing Then
                    request.Abort()
                    request = Nothing
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Inflates raw deflate data from Base64 text, reading up to 100001 bytes at a time and
    ''' decoding each chunk as UTF-8. It returns when Read yields no more bytes.
    ''' </summary>
    Public Function DecompressBase64(ByVal text As String) As String
        Dim compressed As Byte() = Convert.FromBase64String(text)
        Dim deflateStream As New Compression.DeflateStream(New MemoryStream(compressed), Compression.CompressionMode.Decompress, True)
        Dim result As New StringBuilder
        Dim chunk As Byte() = New Byte(100000) {}
        Dim count As Integer
        Dim total As Integer = 0
        Do
            count = deflateStream.Read(chunk, 0, chunk.Length)
            If count <= 0 Then
                Return result.ToString
            End If
            total += count
            result.Append(Encoding.UTF8.GetString(chunk, 0, count))
        Loop
    End Function

    Public Sub ResetLicense()
        LicenseManager.ClearLicense()
    End Sub
End Module
