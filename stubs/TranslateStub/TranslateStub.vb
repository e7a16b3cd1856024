' Stand-in for the two online translation services that the Translate button calls. This machine
' reaches neither, so this small HTTP proxy on 127.0.0.1 answers both request forms in the formats
' frmMain.Button1_Click parses. It cannot translate: the answer is the request's text marked with
' the target language, as "[de] Hello world". Start it, then start the program with
' http_proxy=http://127.0.0.1:<port> (Mono's default web proxy follows that variable).
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Web

Public Class TranslateStub
    Private ReadOnly _listener As TcpListener

    Public Sub New(ByVal port As Integer)
        _listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub Start()
        _listener.Start()
        Dim worker As New Threading.Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Stop()
    End Sub

    Private Sub Serve()
        Try
            While True
                Using client As TcpClient = _listener.AcceptTcpClient()
                    Answer(client.GetStream())
                End Using
            End While
        Catch ex As SocketException
            ' The listener was stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ' Reads the request head; a proxy request names the whole address on its first line.
    Private Sub Answer(ByVal stream As NetworkStream)
        Dim head As New StringBuilder()
        Dim buffer(4095) As Byte
        Do
            Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
            If count <= 0 Then Exit Do
            head.Append(Encoding.ASCII.GetString(buffer, 0, count))
        Loop Until head.ToString().Contains(vbCrLf & vbCrLf)
        Dim requestLine As String() = head.ToString().Split(New String() {vbCrLf}, StringSplitOptions.None)(0).Split(" "c)
        Dim status As String = "200 OK"
        Dim body As String = ""
        Dim address As Uri = Nothing
        If requestLine.Length < 2 OrElse Not Uri.TryCreate(requestLine(1), UriKind.Absolute, address) Then
            status = "400 Bad Request"
        Else
            Dim query As Specialized.NameValueCollection = HttpUtility.ParseQueryString(address.Query)
            If address.AbsolutePath = "/translate_a/t" AndAlso query("q") IsNot Nothing AndAlso query("langpair") IsNot Nothing Then
                body = """" & Translate(query("q"), query("langpair").Split("|"c)(1)).Replace("\", "\\").Replace("""", "\""") & """"
            ElseIf address.AbsolutePath = "/v2/Http.svc/Translate" AndAlso query("text") IsNot Nothing AndAlso query("to") IsNot Nothing Then
                body = "<string xmlns=""http://schemas.microsoft.com/2003/10/Serialization/"">" & HttpUtility.HtmlEncode(Translate(query("text"), query("to"))) & "</string>"
            Else
                status = "404 Not Found"
            End If
        End If
        Dim content As Byte() = Encoding.UTF8.GetBytes(body)
        Dim response As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(response, 0, response.Length)
        stream.Write(content, 0, content.Length)
    End Sub

    Public Shared Function Translate(ByVal text As String, ByVal language As String) As String
        Return "[" & language & "] " & text
    End Function

    ' TranslateStub [port]: serves until Enter is pressed, or until ended when there is no console.
    Public Shared Sub Main(ByVal args As String())
        Dim stub As New TranslateStub(If(args.Length > 0, CInt(args(0)), 8118))
        stub.Start()
        Console.WriteLine("Translation stand-in on http://127.0.0.1:" & stub.Port & "/")
        If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        stub.Stop()
    End Sub
End Class
