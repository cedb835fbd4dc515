' Stand-in for the SMS sending company's HTTP gateway that MySMS posts to (www.altiria.net/api/http).
' An HttpListener on 127.0.0.1 that takes the form POST (cmd, domainId, login, passwd, dest, msg, senderId),
' keeps each request, and answers in the text form MySMS parses: "OK dest:<number>" per number sent and
' "OK credit(0):<n>" for getcredit, "ERROR errNum:020" when the account does not match.
Imports System.Collections.Specialized
Imports System.Net

Public Class SmsGateway
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly Peticiones As New List(Of NameValueCollection)
    Public Credito As Integer
    Private ReadOnly xDominio As String, xLogin As String, xPasswd As String
    Private ReadOnly oL As New HttpListener

    ' Serves one account (domain, login, password) holding the given credit, one credit per number sent.
    Public Sub New(port As Integer, dominio As String, login As String, passwd As String, credito As Integer)
        xDominio = dominio : xLogin = login : xPasswd = passwd : Me.Credito = credito
        Url = "http://127.0.0.1:" & port & "/api/http"
        oL.Prefixes.Add("http://127.0.0.1:" & port & "/api/")
        oL.Start()
        oL.BeginGetContext(AddressOf Atender, Nothing)
    End Sub

    Private Sub Atender(ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = oL.EndGetContext(ar)
        Catch
            Return
        End Try
        oL.BeginGetContext(AddressOf Atender, Nothing)
        Dim cuerpo As String
        Using r As New IO.StreamReader(ctx.Request.InputStream, Text.Encoding.UTF8)
            cuerpo = r.ReadToEnd()
        End Using
        Dim f As New NameValueCollection
        For Each par In cuerpo.Split("&"c).Where(Function(x) x <> "")
            Dim kv = (par & "=").Split("="c)
            f.Add(Uri.UnescapeDataString(kv(0).Replace("+", " ")), Uri.UnescapeDataString(kv(1).Replace("+", " ")))
        Next
        Dim resp As String
        SyncLock Peticiones
            Peticiones.Add(f)
            If f("domainId") <> xDominio OrElse f("login") <> xLogin OrElse f("passwd") <> xPasswd Then
                resp = "ERROR errNum:020"
            ElseIf f("cmd") = "getcredit" Then
                resp = "OK credit(0):" & Credito
            ElseIf f("cmd") = "sendsms" AndAlso f("dest") <> "" AndAlso f("msg") <> "" Then
                Dim nums = f("dest").Split(","c)
                If nums.Length > Credito Then
                    resp = "ERROR errNum:019"
                Else
                    Credito -= nums.Length
                    resp = String.Join(vbLf, nums.Select(Function(n) "OK dest:" & n.Trim)) & vbLf
                End If
            Else
                resp = "ERROR errNum:015"
            End If
        End SyncLock
        Dim b = Text.Encoding.UTF8.GetBytes(resp)
        ctx.Response.ContentType = "text/plain; charset=UTF-8"
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oL.Close()
    End Sub

End Class
