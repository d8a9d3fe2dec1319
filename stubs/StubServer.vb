' Stand-ins for the servers Gxtractor talks to, which cannot be had here, on one HttpListener:
' - /licence: the licence server. It refuses every key; it never grants a licence.
' - /maps/...: Google Maps. From places.txt it serves the search results for a query ("keyword in
'   town, ..."), each place page and, under /site/..., each business's own website with its email,
'   in the markup that Services.GoogleMapsScraper reads.
' Usage: Stubs.exe PORT (binds 127.0.0.1:PORT)
Imports System.IO
Imports System.Text
Imports System.Text.Json
Imports System.Threading

Public Module StubServer
    Private ReadOnly Places As String()() = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "places.txt")).
        Skip(1).Select(Function(line) line.Split("|"c)).ToArray()

    Sub Main(args As String())
        Start(CInt(args(0))).Join()
    End Sub

    ''' <summary>Starts serving on a background thread, which is returned.</summary>
    Public Function Start(port As Integer) As Thread
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Dim worker As New Thread(Sub()
                                     While True
                                         Dim context = listener.GetContext()
                                         Try
                                             Serve(context)
                                         Catch
                                             context.Response.Abort() ' an unknown place or site
                                         End Try
                                     End While
                                 End Sub) With {.IsBackground = True}
        worker.Start()
        Return worker
    End Function

    Private Sub Serve(context As HttpListenerContext)
        Dim path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
        Dim parts = path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim body = "<html><body>Not found</body></html>"
        Dim type = "text/html"
        If path.StartsWith("/licence") Then
            type = "application/json"
            body = JsonSerializer.Serialize(New With {.IsExsist = False, .Response = CType(Nothing, Object),
                .ErrorDescription = $"License key '{context.Request.QueryString("key")}' is not recognised for this device."})
        ElseIf path.StartsWith("/maps/search/") Then
            body = SearchPage(parts(2))
        ElseIf path.StartsWith("/maps/place/") Then
            body = PlacePage(Places.First(Function(p) p(0) = parts(2)))
        ElseIf path.StartsWith("/site/") Then
            Dim p = Places.First(Function(x) x(5) = parts(1))
            body = $"<html><body><h1>{Html(p(0))}</h1><p>Write to us: <a href=""mailto:{p(6)}"">{p(6)}</a></p></body></html>"
        End If
        Dim bytes = Encoding.UTF8.GetBytes(body)
        context.Response.ContentType = type & "; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ' "keyword in town, state, country": places whose category holds the keyword and whose town is named
    Private Function SearchPage(query As String) As String
        Dim words = query.Split({" in "}, 2, StringSplitOptions.None)
        Dim links = Places.Where(Function(p) p(1).IndexOf(words(0).Trim(), StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
                                     (words.Length = 1 OrElse words(1).IndexOf(p(2), StringComparison.OrdinalIgnoreCase) >= 0)).
            Select(Function(p) $"<div><a class=""hfpxzc"" aria-label=""{Html(p(0))}"" href=""/maps/place/{Uri.EscapeDataString(p(0))}/@{p(9)},{p(10)},17z""></a>{Html(p(0))}</div>")
        Return $"<html><body><div role=""feed"">{String.Concat(links)}</div></body></html>"
    End Function

    Private Function PlacePage(p As String()) As String
        Dim page As New StringBuilder($"<html><body><h1>{Html(p(0))}</h1><button jsaction=""pane.rating.category"">{Html(p(1))}</button>")
        page.Append($"<div class=""F7nice""><span aria-hidden=""true"">{p(7)}</span><span role=""img"" aria-label=""{p(8)} reviews""></span></div>")
        page.Append($"<button data-item-id=""address"" aria-label=""Address: {Html(p(3))}"">{Html(p(3))}</button>")
        If p(4) <> "" Then page.Append($"<button data-item-id=""phone:tel:{p(4)}"" aria-label=""Phone: {Html(p(4))}"">{Html(p(4))}</button>")
        If p(5) <> "" Then page.Append($"<a data-item-id=""authority"" href=""/site/{p(5)}"">{p(5)}</a>")
        page.Append($"<div aria-label=""Opening hours: {Html(p(11))}"">{Html(p(11))}</div></body></html>")
        Return page.ToString()
    End Function

    Private Function Html(text As String) As String
        Return WebUtility.HtmlEncode(text)
    End Function
End Module
