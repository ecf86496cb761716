' Stand-in for Microsoft Graph's OneDrive calls (https://graph.microsoft.com/v1.0/) and the
' Microsoft account sign-in (https://login.microsoftonline.com/common/oauth2/v2.0/authorize and
' token, https://login.live.com/oauth20_logout.srf), as pelnevex.SkyDrive makes them. It is no
' Graph: it answers only those calls, keeps the drive as real files in a folder, and signs in
' plainly (any authorization code or refresh token gets a new access token; nothing is asked).
'   GraphStub.exe PORT FOLDER      serves http://127.0.0.1:PORT/ until it is ended
' An item's id is made from its path when the item is first seen, so ids stay the same across
' restarts, and an item keeps its id through a rename while the stand-in runs, as on OneDrive.
' A share link (createLink) is served at http://127.0.0.1:PORT/s/<link id> until it is removed.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq

Module Server
    Private Root As String
    Private BaseUrl As String
    Private ReadOnly Paths As New Dictionary(Of String, String)       ' id -> path under Root, "a/b.txt"
    Private ReadOnly Tokens As New HashSet(Of String)
    Private ReadOnly Links As New Dictionary(Of String, String())     ' link id -> {item id, type, scope}

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: GraphStub.exe PORT FOLDER")
            Return 2
        End If
        Root = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Root)
        BaseUrl = "http://127.0.0.1:" & CInt(args(0))
        Dim listener As New HttpListener()
        listener.Prefixes.Add(BaseUrl & "/")
        listener.Start()
        Console.WriteLine("GraphStub: " & BaseUrl & "/ serves " & Root)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Reply(ctx, 500, Fault("generalException", ex.Message))
            End Try
        Loop
    End Function

    Private Sub Answer(ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        Dim p As String = Uri.UnescapeDataString(req.Url.AbsolutePath)
        Do While p.Contains("//")
            p = p.Replace("//", "/")
        Loop
        Dim data As Byte()
        Using ms As New MemoryStream()
            req.InputStream.CopyTo(ms)
            data = ms.ToArray()
        End Using
        Dim body As String = Encoding.UTF8.GetString(data)
        Console.WriteLine(req.HttpMethod & " " & p)

        ' Sign-in: the authorization page lets anyone in and sends the code to the redirect URL.
        If p = "/common/oauth2/v2.0/authorize" Then
            Dim redirect As String = req.QueryString("redirect_uri")
            ctx.Response.Redirect(redirect & If(redirect.Contains("?"), "&", "?") & "code=" & NewId())
            ctx.Response.Close()
            Return
        End If
        If p = "/common/oauth2/nativeclient" Then
            Reply(ctx, 200, New JObject From {{"code", req.QueryString("code")}})
            Return
        End If
        If p = "/common/oauth2/v2.0/token" AndAlso req.HttpMethod = "POST" Then
            Dim form = Web.HttpUtility.ParseQueryString(body)
            If (form("grant_type") = "authorization_code" AndAlso form("code") <> "") OrElse
               (form("grant_type") = "refresh_token" AndAlso form("refresh_token") <> "") Then
                Dim token As String = NewId()
                ' The token stays valid until the stub ends, and the expires_in it reports is
                ' never enforced, whereas a Microsoft access token stops working once it expires.
                Tokens.Add(token)
                Reply(ctx, 200, New JObject From {{"token_type", "Bearer"}, {"scope", form("scope")},
                    {"expires_in", 3600}, {"access_token", token}, {"refresh_token", NewId()}})
            Else
                Reply(ctx, 400, New JObject From {{"error", "invalid_grant"}})
            End If
            Return
        End If
        If p = "/oauth20_logout.srf" Then
            ' Sign-out answers with an empty JSON object and leaves every issued token valid,
            ' whereas the Microsoft sign-out page ends the browser session.
            Reply(ctx, 200, New JObject)
            Return
        End If
        ' A share link opens the shared file.
        If p.StartsWith("/s/") Then
            Dim link As String() = Nothing
            Dim sharedPath As String = Nothing
            If Links.TryGetValue(p.Substring(3), link) Then sharedPath = PathOf(link(0))
            If sharedPath IsNot Nothing AndAlso File.Exists(Local(sharedPath)) Then
                ReplyBytes(ctx, 200, File.ReadAllBytes(Local(sharedPath)))
            Else
                Reply(ctx, 404, Fault("itemNotFound", "The link does not exist."))
            End If
            Return
        End If

        If Not p.StartsWith("/v1.0/") Then
            Reply(ctx, 400, Fault("invalidRequest", "Not a call this stand-in answers."))
            Return
        End If
        Dim auth As String = If(req.Headers("Authorization"), "")
        If Not (auth.StartsWith("Bearer ") AndAlso Tokens.Contains(auth.Substring(7))) Then
            Reply(ctx, 401, Fault("InvalidAuthenticationToken", "Access token is empty or not valid."))
            Return
        End If
        Dim rest As String = p.Substring(6)
        Dim json As JObject = Nothing
        If body.StartsWith("{") Then json = JObject.Parse(body)

        If rest = "me/drive/root" AndAlso req.HttpMethod = "GET" Then
            Reply(ctx, 200, Item(""))
            Return
        End If
        If Not rest.StartsWith("me/drive/items/") Then
            ' DeleteShare's call: PUT <id> with shared_with "Just me" takes every link off the item.
            Dim target As String = PathOf(rest)
            If req.HttpMethod = "PUT" AndAlso target IsNot Nothing AndAlso json IsNot Nothing AndAlso
               CStr(json.SelectToken("shared_with.access")) = "Just me" Then
                For Each linkId As String In Links.Where(Function(l) l.Value(0) = rest).Select(Function(l) l.Key).ToList()
                    Links.Remove(linkId)
                Next
                Reply(ctx, 200, Item(target))
            Else
                Reply(ctx, 404, Fault("itemNotFound", "The resource could not be found."))
            End If
            Return
        End If
        rest = rest.Substring(15)

        ' PUT items/{parent}:/{name}:/content uploads a whole file.
        If rest.Contains(":/") AndAlso rest.EndsWith(":/content") AndAlso req.HttpMethod = "PUT" Then
            Dim parent As String = PathOf(rest.Substring(0, rest.IndexOf(":/")))
            Dim name As String = rest.Substring(rest.IndexOf(":/") + 2)
            name = name.Substring(0, name.Length - ":/content".Length)
            If parent Is Nothing OrElse Not Directory.Exists(Local(parent)) Then
                Reply(ctx, 404, Fault("itemNotFound", "The parent folder does not exist."))
                Return
            End If
            Dim rel As String = Child(parent, name)
            Dim created As Boolean = Not File.Exists(Local(rel))
            ' The query string is never read, so a @microsoft.graph.conflictBehavior given on the
            ' upload is ignored and an existing file is always replaced, whereas Graph honours
            ' fail or rename there.
            File.WriteAllBytes(Local(rel), data)
            Reply(ctx, If(created, 201, 200), Item(rel))
            Return
        End If

        Dim parts As String() = rest.Split("/"c)
        Dim target2 As String = PathOf(parts(0))
        If target2 Is Nothing Then
            Reply(ctx, 404, Fault("itemNotFound", "The resource could not be found."))
            Return
        End If
        Dim action As String = If(parts.Length > 1, parts(1), "")
        Dim full As String = Local(target2)

        Select Case req.HttpMethod & " " & action
            Case "GET "
                Reply(ctx, 200, Item(target2))
            Case "GET children"
                ' 200 children a page, as Graph gives by default; @odata.nextLink names the next page.
                Dim entries As String() = Directory.GetFileSystemEntries(full).OrderBy(Function(e) e).ToArray()
                ' The $skiptoken here is a plain count of entries already sent, and $top is not
                ' read, so every page holds up to 200 entries, whereas Graph honours $top on
                ' children.
                Dim skip As Integer = CInt(Val(req.QueryString("$skiptoken")))
                Dim list As New JArray()
                For Each entry As String In entries.Skip(skip).Take(200)
                    list.Add(Item(Child(target2, Path.GetFileName(entry))))
                Next
                Dim page As New JObject From {{"value", list}}
                If skip + 200 < entries.Length Then page("@odata.nextLink") = BaseUrl & "/v1.0/me/drive/items/" & parts(0) & "/children?$skiptoken=" & (skip + 200)
                Reply(ctx, 200, page)
            Case "GET content"
                ReplyBytes(ctx, 200, File.ReadAllBytes(full))
            Case "POST children"
                If json Is Nothing OrElse json("folder") Is Nothing OrElse CStr(json("name")) = "" Then
                    Reply(ctx, 400, Fault("invalidRequest", "Only folders are made here."))
                    Return
                End If
                Dim name As String = CStr(json("name"))
                Dim n As Integer = 0
                Do While Exists(Child(target2, name)) AndAlso CStr(json("@microsoft.graph.conflictBehavior")) = "rename"
                    n += 1
                    name = CStr(json("name")) & " " & n
                Loop
                If Exists(Child(target2, name)) Then
                    Reply(ctx, 409, Fault("nameAlreadyExists", "The name is already used."))
                    Return
                End If
                Directory.CreateDirectory(Local(Child(target2, name)))
                Reply(ctx, 201, Item(Child(target2, name)))
            Case "PATCH "
                ' Only the name is taken from the body, so an item is only renamed in its own
                ' folder; a parentReference, which Graph uses to move an item elsewhere, is
                ' ignored.
                Dim renamed As String = Child(Parent(target2), CStr(json("name")))
                If target2 = "" OrElse Exists(renamed) Then
                    Reply(ctx, 409, Fault("nameAlreadyExists", "The name is already used."))
                    Return
                End If
                If Directory.Exists(full) Then Directory.Move(full, Local(renamed)) Else File.Move(full, Local(renamed))
                ' The item and everything under it keep their ids.
                For Each id As String In Paths.Keys.ToList()
                    If Paths(id) = target2 Then
                        Paths(id) = renamed
                    ElseIf Paths(id).StartsWith(target2 & "/") Then
                        Paths(id) = renamed & Paths(id).Substring(target2.Length)
                    End If
                Next
                Reply(ctx, 200, Item(renamed))
            Case "DELETE "
                If target2 = "" Then
                    Reply(ctx, 403, Fault("accessDenied", "The root cannot be deleted."))
                    Return
                End If
                ' The item is removed from disk for good, whereas OneDrive moves a deleted item to
                ' its recycle bin.
                If Directory.Exists(full) Then Directory.Delete(full, True) Else File.Delete(full)
                For Each id As String In Paths.Keys.ToList()
                    If Paths(id) = target2 OrElse Paths(id).StartsWith(target2 & "/") Then Paths.Remove(id)
                Next
                For Each linkId As String In Links.Where(Function(l) Not Paths.ContainsKey(l.Value(0))).Select(Function(l) l.Key).ToList()
                    Links.Remove(linkId)
                Next
                ReplyBytes(ctx, 204, New Byte() {})
            Case "POST createLink"
                Dim linkType As String = CStr(json("type"))
                Dim scope As String = CStr(json("scope"))
                Dim found = Links.FirstOrDefault(Function(l) l.Value(0) = parts(0) AndAlso l.Value(1) = linkType AndAlso l.Value(2) = scope)
                Dim linkId As String = found.Key
                If linkId Is Nothing Then
                    linkId = NewId()
                    Links.Add(linkId, New String() {parts(0), linkType, scope})
                End If
                Reply(ctx, If(found.Key Is Nothing, 201, 200), New JObject From {{"id", linkId},
                    {"roles", New JArray(If(linkType = "edit", "write", "read"))},
                    {"link", New JObject From {{"type", linkType}, {"scope", scope}, {"webUrl", BaseUrl & "/s/" & linkId}}}})
            Case Else
                Reply(ctx, 400, Fault("invalidRequest", "Not a call this stand-in answers."))
        End Select
    End Sub

    ''' <summary>The Graph item of a path under Root ("" is the drive's root).</summary>
    Private Function Item(rel As String) As JObject
        Dim full As String = Local(rel)
        ' Only these fields are filled in; Graph's driveItem also carries fields such as webUrl,
        ' eTag and createdDateTime, which this stub leaves out.
        Dim o As New JObject From {{"id", IdOf(rel)}, {"name", If(rel = "", "root", Path.GetFileName(rel))}}
        If Directory.Exists(full) Then
            o("lastModifiedDateTime") = Directory.GetLastWriteTimeUtc(full).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'")
            o("folder") = New JObject From {{"childCount", Directory.GetFileSystemEntries(full).Length}}
            If rel = "" Then o("root") = New JObject
        Else
            Dim fi As New FileInfo(full)
            o("size") = fi.Length
            o("lastModifiedDateTime") = fi.LastWriteTimeUtc.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'")
            o("file") = New JObject
        End If
        If rel <> "" Then o("parentReference") = New JObject From {{"id", IdOf(Parent(rel))}, {"path", "/drive/root:/" & Parent(rel)}}
        Dim link = Links.Values.FirstOrDefault(Function(l) l(0) = CStr(o("id")))
        If link IsNot Nothing Then o("shared") = New JObject From {{"scope", link(2)}}
        Return o
    End Function

    Private Function IdOf(rel As String) As String
        If rel = "" Then Return "root"
        For Each kv In Paths
            If kv.Value = rel Then Return kv.Key
        Next
        Dim id As String
        Using md5 As MD5 = MD5.Create()
            id = BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(rel))).Replace("-", "").Substring(0, 16)
        End Using
        ' The id of a renamed item stays with it; a new item at its old path gets a new id.
        If Paths.ContainsKey(id) Then id = NewId()
        Paths.Add(id, rel)
        Return id
    End Function

    ''' <summary>The path of an id, or Nothing. Ids not seen since the start are looked up in the folder.</summary>
    Private Function PathOf(id As String) As String
        If id = "root" Then Return ""
        If Not Paths.ContainsKey(id) Then
            For Each entry As String In Directory.GetFileSystemEntries(Root, "*", SearchOption.AllDirectories)
                IdOf(entry.Substring(Root.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c))
            Next
        End If
        If Paths.ContainsKey(id) AndAlso Exists(Paths(id)) Then Return Paths(id)
        Return Nothing
    End Function

    Private Function Local(rel As String) As String
        Return If(rel = "", Root, Path.Combine(Root, rel.Replace("/"c, Path.DirectorySeparatorChar)))
    End Function

    Private Function Exists(rel As String) As Boolean
        Return File.Exists(Local(rel)) OrElse Directory.Exists(Local(rel))
    End Function

    Private Function Child(folder As String, name As String) As String
        Return If(folder = "", name, folder & "/" & name)
    End Function

    Private Function Parent(rel As String) As String
        Return If(rel.Contains("/"), rel.Substring(0, rel.LastIndexOf("/"c)), "")
    End Function

    Private Function NewId() As String
        Return Guid.NewGuid().ToString("N").ToUpperInvariant()
    End Function

    Private Function Fault(code As String, message As String) As JObject
        Return New JObject From {{"error", New JObject From {{"code", code}, {"message", message}}}}
    End Function

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, json As JObject)
        ctx.Response.ContentType = "application/json"
        ReplyBytes(ctx, status, Encoding.UTF8.GetBytes(json.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

    Private Sub ReplyBytes(ctx As HttpListenerContext, status As Integer, data As Byte())
        ctx.Response.StatusCode = status
        If status <> 204 Then
            ctx.Response.ContentLength64 = data.Length
            ctx.Response.OutputStream.Write(data, 0, data.Length)
        End If
        ctx.Response.Close()
    End Sub
End Module
