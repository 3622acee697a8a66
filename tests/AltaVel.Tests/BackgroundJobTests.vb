' The background work frmMain sets going: opt-out processing (EmailProcessor), new mail and the
' toolbar's actions through the Outlook Express hook (OEAddInClass on the ExpressHook stand-in).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

Public Class BackgroundJobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path, with the spool inside it and the hook's
    ''' "store" folder beside it (see FromStore), so Dispose can remove both by deleting the parent.
    ''' </summary>
    Private ReadOnly mstrSpool As String = Path.Combine(Path.GetTempPath(), "oe" & Guid.NewGuid().ToString("N"), "spool")
    ''' <summary>
    ''' Numbers the dropped files 1, 2, 3 and so on, whatever their extension. It starts at 0 for
    ''' each test because xUnit creates a new instance of the class for every test.
    ''' </summary>
    Private mintDrop As Integer

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable keeps later tests in the same process from pointing the hook at a
        ' folder that is about to be deleted.
        Environment.SetEnvironmentVariable("EXPRESSHOOK_SPOOL", Nothing)
        ' The check is on the spool folder, but the parent folder is deleted, so the store beside
        ' the spool goes with it.
        If Directory.Exists(mstrSpool) Then Directory.Delete(Path.GetDirectoryName(mstrSpool), True)
    End Sub

    ''' <summary>
    ''' Polls the condition with Pump(50) between checks until it holds or intMs passes (15 s by
    ''' default). The last call to f() is the result, so a condition that turns true just at the
    ''' deadline still passes.
    ''' </summary>
    Private Shared Function WaitFor(ByVal f As Func(Of Boolean), Optional ByVal intMs As Integer = 15000) As Boolean
        Dim dtEnd As Date = Now.AddMilliseconds(intMs)
        Do Until f() OrElse Now > dtEnd
            Pump(50)
        Loop
        Return f()
    End Function

    Private Function StartMain() As AltaVel.frmMain
        ' KeepServiceLocal runs before the form is constructed, so anything the constructor or
        ' load code reads already sees it.
        KeepServiceLocal()
        Dim frm As New AltaVel.frmMain
        frm.Show()
        ' The pump after Show lets the form's start-up work run before the caller starts
        ' asserting.
        Pump()
        Return frm
    End Function

    ''' <summary>Puts a file into the hook's spool as Outlook Express would, and waits until it is taken.</summary>
    Private Sub Drop(ByVal strExt As String, ByVal strText As String)
        mintDrop += 1
        Dim strFile As String = Path.Combine(mstrSpool, mintDrop & strExt)
        ' The text goes to a ".tmp" name first and is then renamed. The final name only appears
        ' once the text is complete, and a ".tmp" name never matches ".eml" or ".act".
        File.WriteAllText(strFile & ".tmp", strText)
        File.Move(strFile & ".tmp", strFile)
        ' The hook taking the file is detected as the file disappearing from the spool. The
        ' failure message names the file.
        Assert.True(WaitFor(Function() Not File.Exists(strFile)), "the hook took " & strFile)
        Pump()
    End Sub

    ''' <summary>The last message dropped, as the hook wrote it to the store.</summary>
    Private Function FromStore() As String
        ' The stored copy is always "<n>.eml" in the "store" folder beside the spool, with n taken
        ' from mintDrop, whatever extension was dropped.
        Dim strFile As String = Path.Combine(mstrSpool, "..", "store", mintDrop & ".eml")
        Assert.True(WaitFor(Function() File.Exists(strFile)))
        Return File.ReadAllText(strFile)
    End Function

    Private Shared Function Message(ByVal strFrom As String, ByVal strSubject As String) As String
        ' A new Message-ID on every call makes two messages with the same sender and subject
        ' differ, so a byte-for-byte comparison with FromStore checks this exact message. Headers
        ' end in CRLF, and an empty line separates them from the body.
        Return "Message-ID: <" & Guid.NewGuid().ToString("N") & "@mail.example>" & vbCrLf & "Date: Tue, 1 Dec 2026 10:00:00 +0000" & vbCrLf &
            "From: " & strFrom & vbCrLf & "To: me@home.example" & vbCrLf & "Subject: " & strSubject & vbCrLf & vbCrLf & "See you at noon." & vbCrLf
    End Function

    <Fact>
    Public Sub OptOut_OneStartVisitsEachLinkPostsTheFormsMailsRemoveAndRecordsThem()
        UseService(ServiceUrl())
        Using objPages As New PageServer, objSink As New SmtpSink
            ' The first page has a GET form with a single empty text field named "email". The
            ' second has a POST form whose only field is hidden and already holds the member's
            ' address.
            objPages.Pages("/unsub.html") = "<html>To remove your address enter it: <form action=/unsub method=get ><input type=text name=email ><input type=submit value=go></form></html>"
            objPages.Pages("/optout.html") = "<html>Remove me@home.example: <form action=""/optout"" method=""post"" ><input type=""hidden"" name=""addr"" value=""me@home.example""><input type=""submit"" value=""remove""></form></html>"
            Environment.SetEnvironmentVariable("ANSMTP_RELAY", objSink.Relay)
            Dim objService As New AltaVel.OptOutServices.OptOutNotifier
            ' There are three reports, each with one kind of opt-out: a link to the GET page, a
            ' link to the POST page, and a mailto to a "remove" address.
            For Each strBody As String In {"Stop at " & objPages.Url & "unsub.html" & vbLf, "No more: " & objPages.Url & "optout.html" & vbLf, "Write to <mailto:remove@watches.example?subject=x> now"}
                ' Report text is "from:[sender]", "[MEMBERID:n]" and then the body, joined by LF.
                objService.reportSpamByMemberID("me@home.example", "from:[s@bad.example]" & vbLf & "[MEMBERID:5101]" & vbLf & strBody)
            Next
            Seed("MemberID", 5101)
            ' MaxOptOut 5 is above the three reports, so none is held back by it. The three
            ' counters start at 0 so the later totals come from this run alone.
            Seed("AutoOptOut", "True")
            Seed("MaxOptOut", 5)
            For Each strCounter As String In {"EmailsProcessed", "URLSVisited", "OptOutsPosted"}
                Seed(strCounter, 0)
            Next

            Dim frm As AltaVel.frmMain = StartMain()
            Try
                ' The wait needs both conditions: all three reports processed, and the one mailto
                ' delivered to the sink.
                Assert.True(WaitFor(Function() CInt(Support.Stored("EmailsProcessed")) = 3 AndAlso objSink.Recipients.Count = 1))
                ' Each page is fetched and then its form is sent. The GET form gets the address in
                ' its query string (%40 is "@"). The POST is recorded as method, path and the body
                ' exactly as sent, which begins with "&".
                Assert.Equal({"GET /unsub.html", "GET /unsub?email=me%40home.example", "GET /optout.html", "POST /optout &addr=me%40home.example"}, objPages.Requests)
                Assert.Equal({"remove@watches.example"}, objSink.Recipients)
                ' Two sites were visited (the mailto visits none), and three opt-outs were posted:
                ' two forms and one mail.
                Assert.Equal({2, 3}, {CInt(Support.Stored("URLSVisited")), CInt(Support.Stored("OptOutsPosted"))})
                Assert.Equal("Emails processed: 3    Sites visited: 2    Opt-outs posted: 3", Find(Of Label)(frm, "lblStatus").Text)
                Click(frm, "cmdReports")
                Click(frm.frmPanel, "cmdBuildReport")
                ' SubItems(4) is the fifth column of each report row. All three reports read
                ' "Successful".
                Assert.Equal({"Successful", "Successful", "Successful"}, Find(Of ListView)(frm.frmPanel, "lvSpamReport").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(4).Text))
            Finally
                ' Closing in Finally keeps a failed assert from leaving the form open for the code
                ' below and for later tests.
                frm.Close()
            End Try

            ' With AutoOptOut "False" a start leaves a new report alone.
            objService.reportSpamByMemberID("me@home.example", "from:[s@bad.example]" & vbLf & "[MEMBERID:5101]" & vbLf & "Stop at " & objPages.Url & "unsub.html" & vbLf)
            Seed("AutoOptOut", "False")
            StartMain().Close()
            ' The four requests are those from the first start only. The new report's link was
            ' never fetched.
            Assert.Equal(4, objPages.Requests.Count)
            Assert.Equal(3, CInt(Support.Stored("EmailsProcessed")))
        End Using
    End Sub

    <Fact>
    Public Sub Hook_NewMailComesBackCleanOrMarkedCountedAndAlerted()
        UseService(ServiceUrl())
        ' The hook finds its spool through this variable. Dispose clears it again.
        Environment.SetEnvironmentVariable("EXPRESSHOOK_SPOOL", mstrSpool)
        Seed("BlackList", "blocked@bad.example")
        Seed("Whitelist", "")
        Seed("SafeSendersOnly", "False")
        Seed("OnlyConfiguredEmail", "False")
        ' These settings leave only the blacklist able to mark a message. Status 1 lets the
        ' messages be checked and counted, unlike 2 below.
        Seed("AlertNewSpamFound", "True")
        Seed("MemberStatusID", "1")
        Seed("SpamFound", 0)
        Seed("MessagesProcessed", 0)
        ' Holds the name of every form seen open at any tick, so an alert that closes again
        ' quickly is still caught.
        Dim colSeen As New HashSet(Of String)
        Dim frm As AltaVel.frmMain = StartMain()
        ' This is a Windows Forms timer, so it only ticks while messages are pumped, which Drop
        ' and WaitFor do.
        Using tmrWatch As New Timer With {.Interval = 50, .Enabled = True}
            AddHandler tmrWatch.Tick, Sub() colSeen.UnionWith(Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Name))
            Try
                Dim strClean As String = Message("pal@good.example", "lunch")
                Drop(".eml", strClean)
                ' A clean message comes back byte for byte as it was dropped, and no alert form
                ' opens for it.
                Assert.Equal(strClean, FromStore())
                Assert.DoesNotContain("frmShowAlert", colSeen)

                Drop(".eml", Message("blocked@bad.example", "offer"))
                ' The blacklisted sender's message comes back with "[SPAM] " put before the
                ' subject text.
                Assert.Contains("Subject: [SPAM] offer", FromStore())
                Assert.True(WaitFor(Function() colSeen.Contains("frmShowAlert")))
                ' SpamFound counts only the marked message. MessagesProcessed counts both
                ' messages, clean and marked.
                Assert.Equal({1, 2}, {CInt(Support.Stored("SpamFound")), CInt(Support.Stored("MessagesProcessed"))})

                ' Members with status 2 or 5 get every message back unchanged and uncounted.
                Seed("MemberStatusID", "2")
                Dim strSpam As String = Message("blocked@bad.example", "offer")
                Drop(".eml", strSpam)
                ' With status 2 the blacklisted message comes back unmarked, and MessagesProcessed
                ' stays at the 2 reached above.
                Assert.Equal(strSpam, FromStore())
                Assert.Equal(2, CInt(Support.Stored("MessagesProcessed")))
            Finally
                frm.Close()
            End Try
        End Using
        ' Closed, the window has disabled the hook: new mail stays where it is.
        File.WriteAllText(Path.Combine(mstrSpool, "late.eml"), Message("a@b.example", "late"))
        ' 600 ms of pumping gives the hook time to take the file if it were still active.
        Pump(600)
        Assert.True(File.Exists(Path.Combine(mstrSpool, "late.eml")))
    End Sub

    <Fact>
    Public Sub Hook_ActionsShowThePanelsAndListTheClipboardText()
        UseService(ServiceUrl())
        Environment.SetEnvironmentVariable("EXPRESSHOOK_SPOOL", mstrSpool)
        Seed("BlackList", "a@bad.example")
        Seed("WhiteList", "")
        Dim frm As AltaVel.frmMain = StartMain()
        Try
            Clipboard.SetText("x@bad.example")
            ' Action 1 brings up the blocked-list panel.
            Drop(".act", "1")
            Assert.IsType(Of AltaVel.frmBlocked)(frm.frmPanel)
            Drop(".act", "1")
            ' After the two action 1 drops, the clipboard address appears once in BlackList,
            ' joined with "^" after the seeded entry, and also in the panel's list.
            Assert.Equal("a@bad.example^x@bad.example", Support.Stored("BlackList"))
            Assert.Equal({"a@bad.example", "x@bad.example"}, Find(Of ListBox)(frm.frmPanel, "lstBlackList").Items.Cast(Of String)())

            Clipboard.SetText("pal@good.example")
            Drop(".act", "2")
            ' Action 2 brings up the safe list panel and puts the clipboard address into
            ' WhiteList, which was empty.
            Assert.IsType(Of AltaVel.frmSafeList)(frm.frmPanel)
            Assert.Equal("pal@good.example", Support.Stored("WhiteList"))
            Assert.Equal({"pal@good.example"}, Find(Of ListBox)(frm.frmPanel, "lstWhiteList").Items.Cast(Of String)())

            ' Actions 3, 4 and 5 each replace the panel with the form type paired with them here.
            For Each objCase In {Tuple.Create("3", GetType(AltaVel.frmConfig)), Tuple.Create("4", GetType(AltaVel.frmReport)), Tuple.Create("5", GetType(AltaVel.frmSafeList))}
                Drop(".act", objCase.Item1)
                Assert.IsType(objCase.Item2, frm.frmPanel)
            Next
            ' An unknown action, and 1 with no text on the clipboard, raise nothing.
            Dim frmBefore As Form = frm.frmPanel
            Drop(".act", "9")
            ' Assert.Same compares references, so this proves that the panel instance was not even
            ' replaced by a new form of the same type.
            Assert.Same(frmBefore, frm.frmPanel)
            ' The clipboard is empty, so action 1 has no address to add and the panel stays as it
            ' was.
            Clipboard.Clear()
            Drop(".act", "1")
            Assert.Same(frmBefore, frm.frmPanel)
        Finally
            frm.Close()
        End Try
    End Sub

    ' The forms it fills and posts are in the OptOut tests; these are the ones it must leave alone.
    <Theory>
    <InlineData("<form action=/out method=get ><input type=text name=email ><input type=submit></form>", True)>
    <InlineData("<form action=/out method=get ><input type=text name=email ><input type=submit></form> or subscribe to more.", False)>
    <InlineData("<form action=/out method=get ><input type=text name=email ><input type=text name=name ></form>", False)>
    <InlineData("<form action=""/out"" method=""post"" ><input type=""hidden"" name=""addr"" value=""12""></form>", False)>
    Public Sub FindForm_PostsOnlyARemoveFormItCanFillForATrustedSender(ByVal strForm As String, ByVal bolUntrusted As Boolean)
        UseService(ServiceUrl())
        Using objPages As New PageServer
            objPages.Pages("/page.html") = "<html>To remove your address: " & strForm & "</html>"
            ' The EmailProcessor is built with Nothing and only the two fields the check needs.
            Dim ep As New AltaVel.EmailProcessor(Nothing) With {.strOptOutEmail = "me@home.example", .bolUntrusted = bolUntrusted}
            ep.checkURL(objPages.Url & "page.html")
            ' In every case only the page itself is fetched and no form is sent.
            Assert.Equal({"GET /page.html"}, objPages.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub OptOut_EndsALinkAtTheSpaceAfterItAndPostsBesideThePageItRedirectsTo()
        UseService(ServiceUrl())
        Using objPages As New PageServer
            ' A page value starting with "/" makes PageServer redirect to that path.
            objPages.Pages("/go") = "/list/page.html"
            objPages.Pages("/list/page.html") = "<html>To remove your address: <form action=out method=get ><input type=text name=email ><input type=submit></form></html>"
            Dim ep As New AltaVel.EmailProcessor(Nothing) With {.strOptOutEmail = "me@home.example"}
            ' The link ends at the space, so "today" is not part of the URL that is fetched.
            ep.parseTextData("Stop at " & objPages.Url & "go today")
            ' The form's relative action "out" is resolved against the page reached through the
            ' redirect, giving /list/out rather than /out.
            Assert.Equal({"GET /go", "GET /list/page.html", "GET /list/out?email=me%40home.example"}, objPages.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub Hook_NewMailComesBackUnchangedWhenTheURIListCannotBeRead()
        ' The cache file holds truncated XML, so it cannot be read as a URI list. Today's update
        ' date makes the cache the source rather than the service.
        File.WriteAllText(Path.Combine(ExeFolder, "urilist.dst"), "<dstURI><UR><ID>1</ID>")
        Seed("URIUpdateDate", Now.ToShortDateString)
        Seed("MemberStatusID", "1")
        ' Clearing the module's shared violator list forces it to be loaded again from the broken
        ' cache.
        ModFunctions().GetField("mobjdstViolators").SetValue(Nothing, Nothing)
        ' The handle keeps the add-in object alive and turns it into the IntPtr that
        ' NewMailHandler takes as its first argument.
        Dim h As Runtime.InteropServices.GCHandle = Runtime.InteropServices.GCHandle.Alloc(New AltaVel.OEAddInClass)
        Try
            Dim strMail As String = Message("pal@good.example", "lunch")
            Assert.Equal(strMail, AltaVel.OEAddInClass.NewMailHandler(Runtime.InteropServices.GCHandle.ToIntPtr(h), strMail))
        Finally
            h.Free()
            ' The broken cache is deleted so that no later test reads it.
            File.Delete(Path.Combine(ExeFolder, "urilist.dst"))
        End Try
    End Sub

    <Fact>
    Public Sub FindForm_WithoutAFormRecordsTheOptOutOnlyWhenThePageNamesTheAddress()
        UseService(ServiceUrl())
        Dim objService As New AltaVel.OptOutServices.OptOutNotifier
        ' The report's ID is returned, and the next line puts it into the processor's private
        ' field so that checkURL records against this report.
        Dim intReport As Integer = CInt(objService.reportSpamByMemberID("me@home.example", "from:[s@bad.example]" & vbLf & "[MEMBERID:5102]" & vbLf & "hi"))
        Dim ep As New AltaVel.EmailProcessor(Nothing) With {.strOptOutEmail = "me@home.example"}
        GetType(AltaVel.EmailProcessor).GetField("mintViolationToProcessID", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(ep, intReport)
        ' A report counts as successful once the first history row of member 5102, from today up
        ' to tomorrow, has a non-null UnsubscribeSuccesful value.
        Dim Successful = Function() Not IsDBNull(objService.getReportHistoryByMemberID(5102, Today, Now.AddDays(1)).Tables(0).Rows(0)("UnsubscribeSuccesful"))
        Seed("OptOutsPosted", 0)
        Using objPages As New PageServer
            objPages.Pages("/other.html") = "<html>Nothing to see</html>"
            objPages.Pages("/gone.html") = "<html>me@home.example is off the list</html>"
            ep.checkURL(objPages.Url & "other.html")
            ' A page that does not name the address records nothing.
            Assert.False(Successful())
            ep.checkURL(objPages.Url & "gone.html")
            Assert.True(Successful())
            ' Only the two pages are fetched, because neither has a form to send.
            Assert.Equal(2, objPages.Requests.Count)
        End Using
        ' Recording an opt-out from a page without a form does not add to OptOutsPosted.
        Assert.Equal(0, CInt(Support.Stored("OptOutsPosted")))
    End Sub

    <Theory>
    <InlineData("Send a mail to mailto:unsubscribe@list.example today", False, "unsubscribe@list.example")>
    <InlineData("Questions? <mailto:info@list.example> thanks", False, "")>
    <InlineData("Write to <mailto:remove@list.example> now", True, "")>
    Public Sub CheckForEmailOptOut_MailsRemoveToAnUnsubscribeAddressOfATrustedSender(ByVal strText As String, ByVal bolUntrusted As Boolean, ByVal strTo As String)
        UseService(ServiceUrl())
        Using objSink As New SmtpSink, frm As New AltaVel.frmMain
            Environment.SetEnvironmentVariable("ANSMTP_RELAY", objSink.Relay)
            ' The relay variable is set before the SMTP object is created, so the mail reaches the
            ' sink.
            frm.m_oSmtp = CreateObject("ANSMTP.Smtp")
            Seed("OptOutsPosted", 0)
            Dim ep As New AltaVel.EmailProcessor(Nothing) With {.objForm = frm, .strOptOutEmail = "me@home.example", .bolUntrusted = bolUntrusted}
            ' The text is lowercased before it is checked, as the processor is given it here.
            ep.checkForEmailOptOut(LCase(strText))
            ' An empty strTo means no mail is expected, and only the unchanged counter is checked.
            If strTo = "" Then
                Assert.Equal(0, CInt(Support.Stored("OptOutsPosted")))
            Else
                Assert.True(WaitFor(Function() objSink.Recipients.Count > 0))
                Assert.Equal({strTo}, objSink.Recipients)
                Assert.Equal(1, CInt(Support.Stored("OptOutsPosted")))
            End If
        End Using
    End Sub

End Class

''' <summary>A loopback page server: answers each path from Pages (else "ok"; a page that is a path redirects there) and records each request.</summary>
Public Class PageServer
    Implements IDisposable

    Public ReadOnly Pages As New Dictionary(Of String, String)
    Public ReadOnly Requests As New List(Of String)
    Public ReadOnly Url As String
    Private ReadOnly objListener As New HttpListener

    Public Sub New()
        ' Port 0 makes the system pick a free loopback port. The listener is stopped once the port
        ' is known so that HttpListener can take that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Url = "http://127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port & "/"
        l.Stop()
        objListener.Prefixes.Add(Url)
        objListener.Start()
        ' Only one accept is pending at a time, and Answer re-arms it for each request.
        objListener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ' The next accept is started before this request is answered, so requests that follow
            ' (such as a redirect target) are not left waiting. After Dispose closes the listener,
            ' EndGetContext throws and the chain ends in the Catch.
            ctx = objListener.EndGetContext(ar)
            objListener.BeginGetContext(AddressOf Answer, Nothing)
        Catch
            Return
        End Try
        Dim strBody As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
        SyncLock Requests
            ' The entry is method, raw URL and body. Trim drops the trailing space when the body
            ' is empty, giving "GET /unsub.html". The lock is needed because callbacks run on pool
            ' threads while the test reads the list.
            Requests.Add((ctx.Request.HttpMethod & " " & ctx.Request.RawUrl & " " & strBody).Trim())
        End SyncLock
        Dim strPage As String = Nothing
        ' A path that was never set answers "<html>ok</html>".
        If Not Pages.TryGetValue(ctx.Request.Url.AbsolutePath, strPage) Then strPage = "<html>ok</html>"
        ' Url ends in "/", so the leading "/" of the page value is dropped to form the redirect
        ' target.
        If strPage.StartsWith("/") Then ctx.Response.Redirect(Url & strPage.Substring(1))
        Dim b As Byte() = Text.Encoding.ASCII.GetBytes(strPage)
        ctx.Response.ContentType = "text/html"
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        objListener.Close()
    End Sub
End Class

''' <summary>A loopback SMTP sink: takes every mail and records its recipients.</summary>
Public Class SmtpSink
    Implements IDisposable

    Public ReadOnly Recipients As New List(Of String)
    Public ReadOnly Relay As String
    Private ReadOnly objListener As New TcpListener(IPAddress.Loopback, 0)

    Public Sub New()
        objListener.Start()
        ' The port comes from the same listener that will serve, so Relay names a port already
        ' being listened on.
        Relay = "127.0.0.1:" & CType(objListener.LocalEndpoint, IPEndPoint).Port
        ' A background thread does not keep the test process alive if the accept loop is still
        ' blocked.
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                ' Clients are served one at a time, each in its own Using block. AutoFlush sends
                ' each reply at once, and NewLine makes replies end in CRLF.
                Using c As TcpClient = objListener.AcceptTcpClient(), s As NetworkStream = c.GetStream(), r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                    w.WriteLine("220 sink")
                    Dim strLine As String = r.ReadLine()
                    ' The session ends at QUIT or when the client closes the stream (ReadLine
                    ' returns Nothing). Either way it gets "221 bye".
                    Do Until strLine Is Nothing OrElse strLine.StartsWith("QUIT")
                        If strLine.StartsWith("RCPT TO:") Then
                            SyncLock Recipients
                                Recipients.Add(strLine.Substring(8).Trim("<"c, ">"c, " "c))
                            End SyncLock
                        ElseIf strLine = "DATA" Then
                            w.WriteLine("354 go on")
                            ' The message text is read and thrown away up to the lone "." line.
                            ' The "250 ok" below then acknowledges it.
                            Do Until r.ReadLine() = "."
                            Loop
                        End If
                        ' Every command except QUIT gets "250 ok", so any sender sequence is
                        ' accepted.
                        w.WriteLine("250 ok")
                        strLine = r.ReadLine()
                    Loop
                    w.WriteLine("221 bye")
                End Using
            Loop
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the blocked accept throw, and the empty Catch ends the
        ' thread quietly.
        objListener.Stop()
    End Sub
End Class
