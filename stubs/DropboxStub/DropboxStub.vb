' Stands in for the Dropbox web API (api.dropbox.com, api.dropboxapi.com, content.dropboxapi.com)
' and its sign-in (www.dropbox.com/oauth2/authorize, oauth2/token), for runs and tests on this
' machine. It answers only the calls that dalrelio's clsDropbox makes, over plain HTTP on
' 127.0.0.1: DropboxStub.exe PORT DATAFOLDER [ACCOUNT_EMAIL].
' The account's files are real files under DATAFOLDER/files; every saved version of a file is kept
' under DATAFOLDER/revisions/<lower-case path>/<rev>. Sign-in is plain: the authorize page shows a
' code, and any code gives tokens for the one configured account. Tokens live while it runs.
Imports System.Net
Imports System.Web.Script.Serialization

Module DropboxStub
    Private Root As String, RevRoot As String, Email As String
    Private ReadOnly Access As New HashSet(Of String), Refresh As New HashSet(Of String)
    Private ReadOnly Json As New JavaScriptSerializer
    Private Const PageSize As Integer = 100

    Sub Main(ByVal args As String())
        Root = Path.GetFullPath(Path.Combine(args(1), "files"))
        RevRoot = Path.GetFullPath(Path.Combine(args(1), "revisions"))
        Email = If(args.Length > 2, args(2), "user@localhost")
        Directory.CreateDirectory(Root)
        Directory.CreateDirectory(RevRoot)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Dropbox stand-in on http://127.0.0.1:" & args(0) & "/ for " & Email & ", files in " & Root)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Handle(ctx)
                ctx.Response.Close()
            Catch ex As Exception
                Console.WriteLine(ctx.Request.Url.AbsolutePath & ": " & ex.Message)
                ctx.Response.Abort()
            End Try
        Loop
    End Sub

    Private Sub Handle(ByVal ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        Dim q As Specialized.NameValueCollection = req.QueryString
        Select Case req.Url.AbsolutePath
            Case "/oauth2/authorize"
                Dim page As Byte() = Text.Encoding.UTF8.GetBytes("<html><body>Dropbox stand-in: sign-in for " & Email &
                    ". Paste this code into the program: <b>" & Guid.NewGuid().ToString("N") & "</b></body></html>")
                ctx.Response.ContentType = "text/html; charset=utf-8"
                ctx.Response.OutputStream.Write(page, 0, page.Length)
                Return
            Case "/oauth2/token"
                Dim tokens As New Dictionary(Of String, Object)
                If q("grant_type") = "authorization_code" AndAlso q("code") <> "" Then
                    tokens("refresh_token") = Guid.NewGuid().ToString("N")
                    Refresh.Add(tokens("refresh_token"))
                ElseIf Not (q("grant_type") = "refresh_token" AndAlso Refresh.Contains(q("refresh_token"))) Then
                    Reply(ctx, 400, New Dictionary(Of String, Object) From {{"error", "invalid_grant"}})
                    Return
                End If
                tokens("access_token") = Guid.NewGuid().ToString("N")
                tokens("token_type") = "bearer"
                tokens("expires_in") = 14400
                Access.Add(tokens("access_token"))
                Reply(ctx, 200, tokens)
                Return
        End Select

        If Not Access.Contains(Mid("" & req.Headers("Authorization"), 8)) Then
            Fail(ctx, 401, "invalid_access_token/")
            Return
        End If
        Dim argText As String = req.Headers("Dropbox-API-Arg")
        If argText Is Nothing Then argText = New StreamReader(req.InputStream, Text.Encoding.UTF8).ReadToEnd()
        Dim arg As Dictionary(Of String, Object) = TryCast(If(argText = "null", Nothing, Json.DeserializeObject(argText)), Dictionary(Of String, Object))
        Dim local As String = If(arg IsNot Nothing AndAlso arg.ContainsKey("path"), ToLocal(arg("path")), Root)

        Select Case req.Url.AbsolutePath
            Case "/2/users/get_current_account"
                ' The account id, country and referral link are fixed values here, and the display
                ' name is the configured email, whereas Dropbox returns the signed-in account's
                ' own details.
                Reply(ctx, 200, New Dictionary(Of String, Object) From {{"account_id", "dbid:stand-in"},
                    {"name", New Dictionary(Of String, Object) From {{"display_name", Email}}},
                    {"email", Email}, {"country", "JP"}, {"referral_link", ""}})
            Case "/2/users/get_space_usage"
                Dim used As Long = 0
                For Each f As String In Directory.GetFiles(Root, "*", SearchOption.AllDirectories)
                    used += New FileInfo(f).Length
                Next
                ' The allocation is always 2147483648 bytes however much is stored, whereas
                ' Dropbox reports the account's real quota.
                Reply(ctx, 200, New Dictionary(Of String, Object) From {{"used", used},
                    {"allocation", New Dictionary(Of String, Object) From {{".tag", "individual"}, {"allocated", 2147483648L}}}})
            Case "/2/files/list_folder", "/2/files/list_folder/continue"
                Dim start As Integer = 0
                If arg.ContainsKey("cursor") Then
                    Dim cursor As String = arg("cursor")
                    start = CInt(Left(cursor, InStr(cursor, "|") - 1))
                    local = ToLocal(Mid(cursor, InStr(cursor, "|") + 1))
                End If
                If Not Directory.Exists(local) Then
                    Fail(ctx, 409, "path/not_found/")
                    Return
                End If
                ' Only the folder's direct children are listed; the recursive argument, which
                ' Dropbox honours, is ignored here.
                Dim all As New List(Of String)(Directory.GetDirectories(local))
                all.AddRange(Directory.GetFiles(local))
                Dim page As New List(Of Object)
                For index As Integer = start To Math.Min(all.Count, start + PageSize) - 1
                    page.Add(Meta(all(index)))
                Next
                Reply(ctx, 200, New Dictionary(Of String, Object) From {{"entries", page},
                    {"cursor", (start + PageSize) & "|" & ToVirtual(local)}, {"has_more", all.Count > start + PageSize}})
            Case "/2/files/create_folder"
                If Directory.Exists(local) OrElse File.Exists(local) Then
                    Fail(ctx, 409, "path/conflict/folder/")
                    Return
                End If
                Directory.CreateDirectory(local)
                Reply(ctx, 200, Meta(local))
            Case "/2/files/delete"
                If Not Exists(ctx, local) Then Return
                Dim info As Dictionary(Of String, Object) = Meta(local)
                If Directory.Exists(local) Then Directory.Delete(local, True) Else File.Delete(local)
                Reply(ctx, 200, info)
            Case "/2/files/move"
                ' The autorename argument is ignored, so a target path that is already taken is
                ' always a conflict, whereas Dropbox can pick a free name instead.
                local = ToLocal(arg("from_path"))
                Dim target As String = ToLocal(arg("to_path"))
                If Not Exists(ctx, local) Then Return
                If (Directory.Exists(target) OrElse File.Exists(target)) AndAlso LCase(target) <> LCase(local) Then
                    Fail(ctx, 409, "to/conflict/")
                    Return
                End If
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                If Directory.Exists(local) Then Directory.Move(local, target) Else File.Move(local, target)
                If Directory.Exists(RevDir(local)) AndAlso Not Directory.Exists(RevDir(target)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(RevDir(target)))
                    Directory.Move(RevDir(local), RevDir(target))
                End If
                Reply(ctx, 200, Meta(target))
            Case "/2/files/upload"
                Directory.CreateDirectory(Path.GetDirectoryName(local))
                ' The mode and autorename arguments are ignored and an existing file is always
                ' overwritten, whereas Dropbox's default add mode does not overwrite an existing
                ' file.
                Using outFile As FileStream = File.Create(local)
                    req.InputStream.CopyTo(outFile)
                End Using
                Reply(ctx, 200, Meta(local))
            Case "/2/files/download"
                If Not File.Exists(local) Then
                    Fail(ctx, 409, "path/not_found/")
                    Return
                End If
                ' As Dropbox does, the header's JSON escapes every non-ASCII character.
                ctx.Response.Headers("Dropbox-API-Result") = Text.RegularExpressions.Regex.Replace(Json.Serialize(Meta(local)),
                    "[^\x00-\x7F]", Function(c) "\u" & AscW(c.Value).ToString("x4"))
                ctx.Response.ContentType = "application/octet-stream"
                Using inFile As FileStream = File.OpenRead(local)
                    ctx.Response.ContentLength64 = inFile.Length
                    inFile.CopyTo(ctx.Response.OutputStream)
                End Using
            Case "/2/files/list_revisions"
                If Not File.Exists(local) Then
                    Fail(ctx, 409, "path/not_found/")
                    Return
                End If
                Meta(local)
                ' Every kept version is listed and any limit argument is ignored, whereas Dropbox
                ' returns at most ten entries by default.
                Dim revs As New List(Of String)(Directory.GetFiles(RevDir(local)))
                revs.Sort()
                revs.Reverse()
                Dim entries As New List(Of Object)
                For Each revFile As String In revs
                    Dim entry As Dictionary(Of String, Object) = Meta(local)
                    Dim fi As New FileInfo(revFile)
                    entry("rev") = fi.Name
                    entry("size") = fi.Length
                    entry("client_modified") = fi.LastWriteTimeUtc.ToString("s") & "Z"
                    entry("server_modified") = entry("client_modified")
                    entries.Add(entry)
                Next
                Reply(ctx, 200, New Dictionary(Of String, Object) From {{"is_deleted", False}, {"entries", entries}})
            Case "/2/files/restore"
                Dim revFile As String = Path.Combine(RevDir(local), "" & arg("rev"))
                If Not File.Exists(revFile) Then
                    Fail(ctx, 409, "invalid_revision/")
                    Return
                End If
                Directory.CreateDirectory(Path.GetDirectoryName(local))
                File.Copy(revFile, local, True)
                File.SetLastWriteTimeUtc(local, DateTime.UtcNow)
                Reply(ctx, 200, Meta(local))
            Case Else
                Fail(ctx, 404, "not_found/")
        End Select
    End Sub

    ''' <summary>The local path of a Dropbox path; names are matched ignoring case, as Dropbox does.</summary>
    Private Function ToLocal(ByVal dropboxPath As String) As String
        Dim local As String = Root
        For Each part As String In dropboxPath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim found As String = Nothing
            If Directory.Exists(local) Then
                found = Array.Find(Directory.GetFileSystemEntries(local), Function(e) LCase(Path.GetFileName(e)) = LCase(part))
            End If
            local = If(found, Path.Combine(local, part))
        Next
        Return local
    End Function

    Private Function ToVirtual(ByVal local As String) As String
        Return "/" & local.Substring(Root.Length).Replace("\", "/").TrimStart("/"c)
    End Function

    Private Function RevDir(ByVal local As String) As String
        Return Path.Combine(RevRoot, ToVirtual(local).Substring(1).ToLowerInvariant())
    End Function

    ''' <summary>
    ''' Dropbox metadata of a folder or file. A file's rev is its newest kept version; a file whose
    ''' content differs from that (uploaded, restored or changed by hand) is kept as a new version.
    ''' </summary>
    Private Function Meta(ByVal local As String) As Dictionary(Of String, Object)
        Dim vpath As String = ToVirtual(local)
        Dim m As New Dictionary(Of String, Object) From {{".tag", If(Directory.Exists(local), "folder", "file")},
            {"name", Path.GetFileName(local)}, {"path_lower", vpath.ToLowerInvariant()}, {"path_display", vpath}}
        If Directory.Exists(local) Then Return m
        Dim fi As New FileInfo(local)
        Directory.CreateDirectory(RevDir(local))
        Dim revs As String() = Directory.GetFiles(RevDir(local))
        Array.Sort(revs)
        Dim rev As String = If(revs.Length = 0, "", Path.GetFileName(revs(revs.Length - 1)))
        Dim content As Byte() = File.ReadAllBytes(local)
        If rev = "" OrElse Not content.SequenceEqual(File.ReadAllBytes(revs(revs.Length - 1))) Then
            Dim ticks As Long = DateTime.UtcNow.Ticks
            Do
                rev = ticks.ToString("x16")
                ticks += 1
            Loop While File.Exists(Path.Combine(RevDir(local), rev))
            File.WriteAllBytes(Path.Combine(RevDir(local), rev), content)
        End If
        m("client_modified") = fi.LastWriteTimeUtc.ToString("s") & "Z"
        m("server_modified") = m("client_modified")
        m("rev") = rev
        m("size") = fi.Length
        Return m
    End Function

    Private Function Exists(ByVal ctx As HttpListenerContext, ByVal local As String) As Boolean
        If Directory.Exists(local) OrElse File.Exists(local) Then Return True
        Fail(ctx, 409, "path_lookup/not_found/")
        Return False
    End Function

    Private Sub Fail(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal summary As String)
        Reply(ctx, status, New Dictionary(Of String, Object) From {{"error_summary", summary},
            {"error", New Dictionary(Of String, Object) From {{".tag", Left(summary, InStr(summary, "/") - 1)}}}})
    End Sub

    Private Sub Reply(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal body As Object)
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(Json.Serialize(body))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
