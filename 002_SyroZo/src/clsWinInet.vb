''' <summary>
''' HTTP transfers of syrozo.exe. As in clsNETHTTP, the body goes to LocalFile and the result line
''' "url,ctype,IsLM,ok,SaveFlg,cachefile" to the value ExeKey under Software\Evdeza\DalreLio\Temp;
''' a failure writes an error page to LocalFile and reports it with ok -1.
''' </summary>
Public Class clsWinInet

    Public Function GetHTTPFile(ByVal URL As String, ByVal RefURL As String, ByVal LocalFile As String, _
                                ByVal Agent As String, ByVal ExeKey As String, _
                                ByVal SaveLinkFlg As Boolean, ByVal RegGetFlg As Boolean) As Boolean

        Dim ContentType As String = ""
        Dim RedirectURL As String = ""
        Dim IsLM As Boolean = False

        InfoErrorLog("HNSUB:WI:GHF(" & URL & "," & LocalFile & "," & ExeKey & ")")

        Try
            Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(CrackURL(URL))
            req.UserAgent = Agent
            If RefURL <> "" Then req.Referer = RefURL
            ' HttpTimeOutTime is in seconds.
            req.Timeout = pEnvValue.HttpTimeOutTime * 1000
            ' The proxy user comes from the settings, or from the save-link command line.
            If putConf.strProxyUserName <> "" And Not (req.Proxy Is Nothing) Then
                req.Proxy.Credentials = New System.Net.NetworkCredential(putConf.strProxyUserName, putConf.strProxyPassword)
            End If
            ' /regethttp and the re-get field (field 8) ask for a fresh copy, not a cached one.
            If pbolWantReload Or RegGetFlg Then
                req.Headers.Add("Pragma", "no-cache")
                req.Headers.Add("Cache-Control", "no-cache")
            End If

            Using res As System.Net.HttpWebResponse = req.GetResponse()
                IsLM = pclsNETHTTP.IsLastModified(res)
                RedirectURL = res.ResponseUri.ToString
                ContentType = res.ContentType

                Dim Total As Long = res.ContentLength       ' -1 when the server sends no length
                Dim aData As New System.IO.MemoryStream
                Dim data(1024) As Byte
                Dim ReadLen As Integer
                Using ResponseStream As System.IO.Stream = res.GetResponseStream()
                    Do
                        ReadLen = ResponseStream.Read(data, 0, data.Length)
                        If ReadLen = 0 Then Exit Do
                        aData.Write(data, 0, ReadLen)
                        If SaveLinkFlg Then ShowProgress(aData.Length, Total)
                        ' A stop writes no file and reports the transfer as not done.
                        If pclsNETHTTP.CheckStopFlg(ExeKey) Then
                            pclsNETHTTP.SaveGHMes(ExeKey, ConvMacro(RedirectURL, ",", ChrW(1)) & "," & _
                                ContentType & "," & CInt(IsLM) & "," & CInt(False) & "," & CInt(False) & ",")
                            Return True
                        End If
                    Loop
                End Using

                If pclsFS.CheckFile(LocalFile) Then
                    pclsFS.DeleteFile(LocalFile, clsFileSystem.FILEDELETEMODE.NoMessage)
                End If
                My.Computer.FileSystem.WriteAllBytes(LocalFile, aData.ToArray(), False)
            End Using

            pclsNETHTTP.SaveGHMes(ExeKey, ConvMacro(RedirectURL, ",", ChrW(1)) & "," & _
                ContentType & "," & CInt(IsLM) & "," & CInt(True) & "," & CInt(False) & ",")
            Return True

        Catch ex As Exception

            InfoErrorLog("HNSUB:WI:GHF(ERROR" & ex.Message & ")")
            WriteErrorPage(URL, RefURL, LocalFile, Agent, ExeKey, IsLM, _
                "syrozo.exe でエラーが発生しました。" & vbCrLf & "ERROR=" & ex.Message)
            Return True

        End Try

    End Function

    ''' <summary>
    ''' PostData is the text of &lt;ExeKey&gt;.sdf that basMainCode read; clsNETHTTP reads and
    ''' sends the same file.
    ''' </summary>
    Public Function PostHTTPFile(ByVal URL As String, ByVal RefURL As String, ByVal PostData As String, _
                                 ByVal LocalFile As String, ByVal Agent As String, ByVal ExeKey As String) As Boolean

        Return pclsNETHTTP.PostHTTPFile(URL, RefURL, LocalFile, Agent, ExeKey)

    End Function

    ''' <summary>
    ''' Fills SaveLinkWin's progress: the bar and percentage when the length is known, otherwise the
    ''' received bytes in the text box that lies over the bar.
    ''' </summary>
    Private Sub ShowProgress(ByVal RecvLen As Long, ByVal Total As Long)

        With SaveLinkWin
            If Total > 0 Then
                .TextPB.Visible = False
                .PB.Maximum = 100
                .PB.Value = CInt(Math.Min(100, RecvLen * 100 \ Total))
                .SizeInfo.Text = .PB.Value & "%"
            Else
                .TextPB.Text = Format(RecvLen, "#,##0") & " バイト"
            End If
        End With

    End Sub

    ''' <summary>
    ''' The error page and result line of clsNETHTTP's failure paths.
    ''' </summary>
    Private Sub WriteErrorPage(ByVal URL As String, ByVal RefURL As String, ByVal LocalFile As String, _
                               ByVal Agent As String, ByVal ExeKey As String, ByVal IsLM As Boolean, ByVal Message As String)

        Dim msgData As String

        msgData = "<HTML>" & vbCrLf
        msgData = msgData & "<head><META HTTP-EQUIV=""Content-type"" CONTENT=""text/html;charset=x-sjis""></head>" & vbCrLf
        msgData = msgData & "<BR>" & vbCrLf
        msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(Agent) & "</P><BR><BR>" & vbCrLf
        msgData = msgData & "　指定されたURL"
        msgData = msgData & "<A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(URL) & """>" & System.Web.HttpUtility.HtmlEncode(URL) & "</A>"
        msgData = msgData & "を開くことが出来ませんでした。<BR>" & vbCrLf
        msgData = msgData & "<P>" & System.Web.HttpUtility.HtmlEncode(Message) & "</P>" & vbCrLf
        If RefURL <> "" Then
            msgData = msgData & "<P><A HREF=""" & System.Web.HttpUtility.HtmlAttributeEncode(RefURL) & """>戻る</A></P>" & vbCrLf
        End If
        msgData = msgData & "</HTML>"

        pclsFS.TextFileWrite(LocalFile, msgData, False, clsFileSystem.FILEENCODETYPE.UTF8)

        pclsNETHTTP.SaveGHMes(ExeKey, ConvMacro(URL, ",", ChrW(1)) & ",text/html," & CInt(IsLM) & "," & CInt(True) & "," & CInt(False) & ",")

    End Sub

End Class
