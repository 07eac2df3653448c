Imports System.IO
Imports System.Net
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports System.Xml
Imports Xunit
Imports Alravia.Base
Imports Alravia.Core.BLL
Imports Alravia.Core.Ping

''' <summary>
''' Core's calls that no page of the first commit makes (pings, comments, e-mail, publishing,
''' logging, REST), run inside the hosted application on the MariaDB database. The remote weblogs
''' and ping services are stubs/PingServer, the mail server is Debian's aiosmtpd.
''' </summary>
Public Class PublicCallsTests

    ''' <summary>
    ''' Apart, so that the hosted application, which has no PingServer.exe, never loads its type.
    ''' </summary>
    Private Class Stub
        Public Shared ReadOnly pings As New Stubs.PingServer(FreePort())
    End Class
    ''' <summary>
    ''' Guards the first creation of mailHost so that tests running at once build only one
    ''' mail-and-logs application.
    ''' </summary>
    Private Shared ReadOnly hostLock As New Object
    Private Shared mailHost As HostedApp
    ''' <summary>
    ''' Chosen once so that two things agree on the port: the mailSettings written into the second
    ''' application's config, and the aiosmtpd process started by the mail test.
    ''' </summary>
    Private Shared ReadOnly smtpPort As Integer = FreePort()
    ''' <summary>
    ''' The process id makes this folder distinct for each test process, so runs at the same time
    ''' don't share logs or mailboxes.
    ''' </summary>
    Private Shared ReadOnly work As String = Path.Combine(Path.GetTempPath(), "alravia-publiccalls-" & Process.GetCurrentProcess().Id)

    ''' <summary>
    ''' Binding to port 0 lets the OS pick an unused loopback port. The port is read from the bound
    ''' endpoint, and the listener is then stopped so the caller can use the port.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Runs body in a second hosted application whose web.config is App.config with smtpServer
    ''' 127.0.0.1 (port from system.net/mailSettings), logging on into work/logs and the trackback
    ''' API not exposed.
    ''' </summary>
    Private Shared Sub RunWithMailAndLogs(ByVal body As Action)
        SyncLock hostLock
            ' Checked inside the lock, so the application is created once and every later call
            ' reuses it.
            If mailHost Is Nothing Then
                ' The log directory exists before the application starts, so logging there has
                ' somewhere to write.
                Directory.CreateDirectory(Path.Combine(work, "logs"))
                mailHost = HostedApp.Create(Path.Combine(work, "app"),
                    Sub(doc)
                        ' DirectCast throws if the config has no such section, which stops the
                        ' setup at once.
                        Dim section As XmlElement = DirectCast(doc.SelectSingleNode("/configuration/Obnodex/Alravia"), XmlElement)
                        section.SetAttribute("smtpServer", "127.0.0.1")
                        section.SetAttribute("enableLogging", "true")
                        section.SetAttribute("logFileDirectory", Path.Combine(work, "logs"))
                        ' With the trackback API not exposed,
                        ' PingManager_with_trackback_not_exposed_sends_pingbacks expects pingbacks
                        ' even to a page that names a trackback URL.
                        DirectCast(section.SelectSingleNode("APIs/add[@name='trackback']"), XmlElement).SetAttribute("expose", "false")
                        Dim net As XmlElement = doc.CreateElement("system.net")
                        ' smtpServer gives only the host; the port reaches the mail client through
                        ' this standard system.net/mailSettings element, built from smtpPort.
                        net.InnerXml = "<mailSettings><smtp><network host=""127.0.0.1"" port=""" & smtpPort & """/></smtp></mailSettings>"
                        doc.DocumentElement.AppendChild(net)
                    End Sub)
            End If
        End SyncLock
        ' Called outside the lock, so bodies from tests running at once can run in the shared
        ' application concurrently.
        mailHost.Invoke(body)
    End Sub

    ''' <summary>
    ''' In the application: a request from 127.0.0.1 by the signed-in user "tester", with a session.
    ''' </summary>
    Friend Shared Sub AsTester()
        ' The request targets default.aspx with an empty query string, and its output goes to a
        ' StringWriter that nothing reads.
        Dim ctx As New HttpContext(New SimpleWorkerRequest("default.aspx", "", New StringWriter()))
        ' Named identity with no roles; Core code that asks for the current user sees "tester".
        ctx.User = New GenericPrincipal(New GenericIdentity("tester"), New String() {})
        ' The session has id "tester", a 20-minute timeout, is marked new, uses cookies and
        ' in-process mode, and is not read-only.
        SessionStateUtility.AddHttpSessionStateToContext(ctx, New HttpSessionStateContainer("tester", New SessionStateItemCollection(),
            New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        ' Setting HttpContext.Current is what makes the Core calls that follow see this request,
        ' user and session.
        HttpContext.Current = ctx
    End Sub

    Private Shared Function NewRoot() As Integer
        ' The GUID in "N" form (32 hex digits) makes each root name unique, so roots left by
        ' earlier runs never clash.
        Return Root.InsertRoot("publiccalls-" & Guid.NewGuid().ToString("N"), "made by PublicCallsTests")
    End Function

    Private Shared Function NewPage(ByVal root_id As Integer, ByVal text As String) As Node
        ' The given text fills three of the string slots and today's date is passed. The returned
        ' id is then read back through GetNode, so callers get the stored row, including its
        ' entity_key.
        Return Node.GetNode(Node.InsertNode(0, root_id, 1, 1, 0, 0, 0, 0, 0, text, Nothing, text, Nothing, Nothing, Nothing, Nothing, text,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.Today, Nothing, Nothing, Nothing,
            True, True, True, False, False, False, Nothing, 0.5, "m"))
    End Function

    ''' <summary>
    ''' Serializable, so a probe and the delegate bound to its Run can be serialized along with the
    ''' call HostedApp makes.
    ''' </summary>
    <Serializable>
    Public Class Probe
        Public Server As String
        Public Source As String = "http://127.0.0.1/post-" & Guid.NewGuid().ToString("N") & ".aspx"
        ''' <summary>
        ''' A port found free and then left closed, so a trackback receiver at this URL never
        ''' answers.
        ''' </summary>
        Public Unreachable As String = "http://127.0.0.1:" & FreePort() & "/trackback"
        Public Action As Action(Of Probe)
        Public Sub Run()
            ' The probe passes itself in, so the method running inside the application reads the
            ' fields the test filled in.
            Action(Me)
        End Sub
    End Class

    <Fact>
    Public Sub PingService_pings_each_registered_service_once_per_url()
        ' Binds Run to a fresh probe carrying the stub's URL, and hands that delegate to the
        ' hosted application.
        HostedApp.Run(AddressOf New Probe With {.Server = Stub.pings.Url, .Action = AddressOf PingServiceInApp}.Run)
    End Sub

    Public Shared Sub PingServiceInApp(ByVal p As Probe)
        AsTester()
        ' Two services at the same stub that differ only by a query string, so the stub sees one
        ' ping per registered service.
        Dim ids As Integer() = {PingService.InsertPingService(p.Server & "RPC2"), PingService.InsertPingService(p.Server & "RPC2?second")}
        Try
            Dim url As New Uri(p.Source)
            Assert.False(PingService.HasBeenPinged(url))
            PingService.Send(url)
            Assert.True(PingService.HasBeenPinged(url))
            ' A second Send for the same URL must add nothing. The expected list below has 2 lines
            ' (2 services × 1 ping), not 4.
            PingService.Send(url)
            ' The line as the stub records it: the method name, the admin initial root's name as
            ' the blog name, and the source URL.
            Dim line As String = "weblogUpdates.ping " & Root.GetAdminInitialRoot().name & " " & p.Source
            ' The stub answers with newline-separated lines from all tests. Keeping only the lines
            ' with this probe's unique source isolates this test.
            Assert.Equal(New String() {line, line}, RemoteAPI.GetRESTQueryResults(p.Server & "received").Split(ControlChars.Lf).Where(Function(l) l.Contains(p.Source)).ToArray())
            ' A path the stub does not serve comes back through GetRESTQueryResults as text
            ' starting with "<error>".
            Assert.StartsWith("<error>", RemoteAPI.GetRESTQueryResults(p.Server & "missing"))
        Finally
            ' The services are removed even when an assertion fails, so they don't stay registered
            ' in the shared database.
            For Each id As Integer In ids
                PingService.DeletePingService(id)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Runs PingManager.Send on content linking a page that names a trackback URL (/post), one
    ''' that names a trackback receiver that does not answer, and one that names none (/plain);
    ''' gives what the stand-in received for that source.
    ''' </summary>
    Private Shared Function SendPings(ByVal run As Action(Of Action), ByRef source As String, ByRef unreachablePost As String) As String()
        Dim p As New Probe With {.Server = Stub.pings.Url, .Action = AddressOf PingManagerInApp}
        ' run is HostedApp.Run or RunWithMailAndLogs, so the same content is sent under either
        ' application's config.
        run(AddressOf p.Run)
        source = p.Source
        ' Built from the same Unreachable URL that PingManagerInApp put into the content, so it
        ' matches the pingback target.
        unreachablePost = Stub.pings.Url & "post?trackback=" & p.Unreachable
        ' Matches on "post-" plus the GUID (index 17, length 37) rather than the whole URL. The
        ' trackback line carries the source URL-encoded, and this piece, being letters, digits and
        ' a hyphen, is unchanged by encoding.
        Return Stub.pings.Received.Where(Function(l) l.Contains(p.Source.Substring(17, 37))).ToArray()
    End Function

    Public Shared Sub PingManagerInApp(ByVal p As Probe)
        AsTester()
        ' Three links: an anchor to /post, a bare /post URL whose trackback query names the
        ' unreachable receiver, and a bare /plain URL followed by " too.".
        PingManager.Send("My title", "See <a href=""" & p.Server & "post"">this</a>, " & p.Server & "post?trackback=" & p.Unreachable & " and " & p.Server & "plain too.", New Uri(p.Source), "My blog")
    End Sub

    <Fact>
    Public Sub PingManager_sends_a_trackback_where_the_page_names_one_else_a_pingback()
        Dim source As String = Nothing, unreachablePost As String = Nothing
        Dim received As String() = SendPings(AddressOf HostedApp.Run, source, unreachablePost)
        ' Spaces are form-encoded as "+", and the excerpt repeats the title. The page whose
        ' trackback receiver does not answer and the page naming none both get pingbacks.
        Assert.Equal(New String() {
            "trackback title=My+title&url=" & HttpUtility.UrlEncode(source) & "&excerpt=My+title&blog_name=My+blog",
            "pingback.ping " & source & " " & unreachablePost,
            "pingback.ping " & source & " " & Stub.pings.Url & "plain"}, received)
    End Sub

    <Fact>
    Public Sub PingManager_with_trackback_not_exposed_sends_pingbacks()
        Dim source As String = Nothing, unreachablePost As String = Nothing
        Dim received As String() = SendPings(AddressOf RunWithMailAndLogs, source, unreachablePost)
        ' With trackback not exposed, /post too gets a pingback, giving three pingbacks in the
        ' order the links appear.
        Assert.Equal(New String() {"pingback.ping " & source & " " & Stub.pings.Url & "post", "pingback.ping " & source & " " & unreachablePost, "pingback.ping " & source & " " & Stub.pings.Url & "plain"}, received)
    End Sub

    ''' <summary>
    ''' A comment not approved is listed for moderation until UpdateComment approves it.
    ''' </summary>
    <Fact>
    Public Sub Comments_are_inserted_listed_approved_and_deleted()
        HostedApp.Run(AddressOf CommentsInApp)
    End Sub

    Public Shared Sub CommentsInApp()
        AsTester()
        ' A root and page of its own, so the per-root lists below contain only this test's two
        ' comments.
        Dim root_id As Integer = NewRoot()
        Dim key As Guid = NewPage(root_id, "Commented").entity_key
        Dim first As Integer = Comment.InsertComment(key, "Ann", "ann@example.org", "http://ann.example.org", Now.AddMinutes(-10), "Hi  there" & vbCrLf & "bye", True, True)
        ' Inserted five minutes after the first and with both flags False, this is the comment
        ' that waits for moderation.
        Dim second As Integer = Comment.InsertComment(key, "Bob", "bob@example.org", "", Now.AddMinutes(-5), "Buy now", False, False)

        Dim all As List(Of Comment) = Comment.GetComments(key)
        Assert.Equal(New Integer() {first, second}, all.Select(Function(c) c.comment_id).ToArray())
        ' Stored text is turned into HTML: "Hi  there" + CRLF + "bye" comes back as
        ' "Hi&nbsp;&nbsp;there<br />bye".
        Assert.Equal("Hi&nbsp;&nbsp;there<br />bye", all(0).body)
        ' The address comes from the request AsTester built, not from an argument.
        Assert.Equal("127.0.0.1", all(0).ip)
        Assert.Equal(New Integer() {second}, Comment.GetComments(root_id, 1).Select(Function(c) c.comment_id).ToArray())
        ' The window from 7 minutes ago to now takes the comment from 5 minutes ago and excludes
        ' the one from 10 minutes ago.
        Assert.Equal(New Integer() {second}, Comment.GetCommentsByDateRange(root_id, Now.AddMinutes(-7), Now).Select(Function(c) c.comment_id).ToArray())
        Assert.Equal(New Integer() {second}, Comment.GetCommentsNotApproved(root_id).Select(Function(c) c.comment_id).ToArray())

        Dim bob As Comment = Comment.GetComment(second)
        ' Every field is passed back unchanged except approved, which becomes True.
        Assert.True(Comment.UpdateComment(bob.comment_id, bob.entity_key, bob.author, bob.email, bob.website, bob.date_added, bob.body, True, bob.notify))
        Assert.Empty(Comment.GetCommentsNotApproved(root_id))
        Assert.True(Comment.GetComment(second).approved)

        Assert.True(Comment.DeleteComment(first))
        ' Once deleted, looking up the comment gives Nothing rather than throwing.
        Assert.Null(Comment.GetComment(first))
        Assert.Equal(1, Comment.GetComments(key).Count)
    End Sub

    ''' <summary>
    ''' The working publish copies the managed page's controls; made current it runs its tasks; a
    ''' pending publish is left alone until it is due.
    ''' </summary>
    <Fact>
    Public Sub Publishing_runs_tasks_and_processes_pending_publishes_when_due()
        HostedApp.Run(AddressOf PublishingInApp)
    End Sub

    Public Shared Sub PublishingInApp()
        AsTester()
        ' A control file in the application's root, so the registered control's
        ' ~/Controls/Text.ascx path points at a real file.
        Dim ascx As String = Path.Combine(HttpRuntime.AppDomainAppPath, "Controls", "Text.ascx")
        Directory.CreateDirectory(Path.GetDirectoryName(ascx))
        File.WriteAllText(ascx, "<%@ Control Inherits=""Alravia.Core.UI.NodeControlBase"" %>text")
        Dim root_id As Integer = NewRoot()
        Dim other_root As Integer = NewRoot()
        ' A current publish from yesterday with header includes, which the working publish is
        ' expected to copy.
        Dim first_current As Integer = Publish.InsertPublish(root_id, Now.AddDays(-1), "c", "<meta name=""a"" />")
        ' A second root with its own current publish checks that creating root_id's working
        ' publish creates none for other_root.
        Publish.InsertPublish(other_root, Now.AddDays(-1), "c")

        Dim managed As Node = NewPage(root_id, "Managed")
        ' Only pages marked managed_on_publish have their controls copied into a working publish,
        ' which is why remastered gets none.
        managed.managed_on_publish = True
        Assert.True(managed.Update())
        Dim control_id As Integer = RegisteredControl.InsertControl(1, root_id, "Text", "~/Controls/Text.ascx", "", False)
        Dim nc As Integer = NodeControl.InsertNodeControl(managed.node_id, control_id, "Text", "main", 1)
        NodeControl.InsertUpdateNodeControlHtml(nc, "<p>live</p>")
        ControlSetting.InsertControlSetting(nc, "colour", "red")
        Dim remastered As Node = NewPage(root_id, "Remastered")
        Dim archived As Node = NewPage(root_id, "Archived")
        Dim hidden As Node = NewPage(root_id, "Hidden")
        ' Hidden, archived and due in 30 days: the assertnodepublishdisplay task must undo all
        ' three.
        hidden.display = False
        hidden.archived = True
        hidden.publish_date = Now.AddDays(30)
        Assert.True(hidden.Update())

        ' Asking for the working publish creates one of type "w", and it is then the only one for
        ' this root.
        Dim working As Publish = Publish.GetWorkingPublish(root_id)
        Assert.Equal("w", working.publish_type)
        Assert.Equal(root_id, working.root_id)
        Assert.Equal("<meta name=""a"" />", working.header_includes)
        Assert.Single(Publish.GetPublishes(root_id, "w"))
        Assert.Empty(Publish.GetPublishes(other_root, "w"))
        ' The lookup by node and publish may also give the live control, so Single picks the one
        ' belonging to the working publish.
        Dim copy As NodeControl = NodeControl.GetNodeControlsByNodeID(managed.node_id, working.publish_id).Single(Function(c) c.publish_id = working.publish_id)
        ' The copy has a new id but carries the live HTML and the "colour" setting.
        Assert.NotEqual(nc, copy.node_control_id)
        Assert.Equal("<p>live</p>", copy.content_html)
        Assert.Equal("red", ControlSetting.GetControlSettingsDictionary(copy.node_control_id)("colour").value)
        Assert.Empty(NodeControl.GetNodeControlsByNodeID(remastered.node_id, working.publish_id))

        ' Tasks queued on the working publish do nothing until it becomes current.
        PublishTask.InsertPublishTask_setmasterpage(working.publish_id, remastered.node_id, 77)
        PublishTask.InsertPublishTask_setnodetoarchived(working.publish_id, archived.node_id)
        PublishTask.InsertPublishTask_assertnodepublishdisplay(working.publish_id, hidden.node_id)
        Assert.True(Publish.SetWorkingPublishToCurrentPublish(root_id))
        Assert.Equal(working.publish_id, Publish.GetCurrentPublish(root_id).publish_id)
        ' The publish that was current before becomes type "a".
        Assert.Equal("a", Publish.GetPublish(first_current).publish_type)
        Assert.Equal(77, Node.GetNode(remastered.node_id).master_template_id)
        Assert.True(Node.GetNode(archived.node_id).archived)
        hidden = Node.GetNode(hidden.node_id)
        Assert.True(hidden.display AndAlso Not hidden.archived AndAlso hidden.publish_date <= Now)

        ' The working publish became current, so asking again creates a new one.
        Dim pending As Publish = Publish.GetWorkingPublish(root_id)
        Assert.NotEqual(working.publish_id, pending.publish_id)
        PublishTask.InsertPublishTask_setnodetoarchived(pending.publish_id, remastered.node_id)
        ' Due in an hour, so ProcessPending leaves it pending and its archive task not run.
        Assert.True(Publish.SetWorkingPublishToPendingPublish(root_id, Now.AddHours(1)))
        Publish.ProcessPending(root_id)
        Assert.Equal("p", Publish.GetPublish(pending.publish_id).publish_type)
        Assert.False(Node.GetNode(remastered.node_id).archived)

        ' Moving the due time a minute into the past makes the next ProcessPending promote it and
        ' run its task.
        Assert.True(Publish.UpdatePublish(root_id, pending.publish_id, Now.AddMinutes(-1), "p"))
        Publish.ProcessPending(root_id)
        Assert.Equal(pending.publish_id, Publish.GetCurrentPublish(root_id).publish_id)
        Assert.Equal("a", Publish.GetPublish(working.publish_id).publish_type)
        Assert.True(Node.GetNode(remastered.node_id).archived)

        ' With a later pending publish left, a set-master-page task is carried into the new working publish.
        PublishTask.InsertPublishTask_setmasterpage(Publish.GetWorkingPublish(root_id).publish_id, archived.node_id, 55)
        ' The first pending publish is due already, and the new working publish is set pending in
        ' an hour. ProcessPending then applies only the first.
        Assert.True(Publish.SetWorkingPublishToPendingPublish(root_id, Now.AddMinutes(-1)))
        Assert.True(Publish.SetWorkingPublishToPendingPublish(root_id, Now.AddHours(1)))
        Publish.ProcessPending(root_id)
        Assert.Equal(55, Node.GetNode(archived.node_id).master_template_id)
        Assert.Equal("node_id=" & archived.node_id & ",master_template_id=55",
            PublishTask.GetPublishTasksByTaskName(Publish.GetWorkingPublish(root_id).publish_id, "setmasterpage").Single().parameter_list)
    End Sub

    ''' <summary>
    ''' Emailer.Send reaches the server that smtpServer names (aiosmtpd keeps each message in a
    ''' Maildir), and EventLogger writes the day's log and error log under logFileDirectory.
    ''' </summary>
    <Fact>
    Public Sub Emailer_sends_through_smtpServer_and_EventLogger_writes_daily_logs()
        ' A fresh mailbox per run, so exactly one message is expected in it.
        Dim box As String = Path.Combine(work, "mail-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
        ' Starts aiosmtpd on smtpPort, the port written into the mail application's config, with
        ' its Mailbox handler storing messages under box.
        Dim smtp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & smtpPort & " -c aiosmtpd.handlers.Mailbox " & box) With {.UseShellExecute = False})
        Try
            ' Waits up to 100 tries × 100 ms, about 10 s, for the server to accept connections.
            ' After that it goes on, and the mail assertions fail.
            For i As Integer = 1 To 100
                Try
                    Using c As New Sockets.TcpClient("127.0.0.1", smtpPort)
                    End Using
                    Exit For
                Catch ex As Sockets.SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            RunWithMailAndLogs(AddressOf MailAndLogInApp)
            ' Maildir puts delivered messages in its "new" folder; Single requires exactly one.
            Dim mail As String = File.ReadAllText(Directory.GetFiles(Path.Combine(box, "new")).Single())
            Assert.Contains("X-RcptTo: reader@example.org", mail)
            Assert.Contains("Subject: Hello", mail)
            Assert.Contains("text/html", mail)
        Finally
            ' The server is stopped whether or not the assertions pass.
            If Not smtp.HasExited Then smtp.Kill()
        End Try
        ' Log files are named by the day, as yyyy-MM-dd.txt and yyyy-MM-dd_errors.txt.
        Dim day As String = Path.Combine(work, "logs", Date.Now.ToString("yyyy-MM-dd"))
        Assert.Contains(vbTab & "all is well" & vbTab & "PublicCallsTests", File.ReadAllText(day & ".txt"))
        Assert.Contains(vbTab & "it broke" & vbTab & "PublicCallsTests", File.ReadAllText(day & "_errors.txt"))
        ' All 200 entries written concurrently must be present as separate lines.
        Assert.Equal(200, File.ReadAllLines(day & "_errors.txt").Count(Function(l) l.EndsWith(vbTab & "PublicCallsTests.Parallel")))
    End Sub

    Public Shared Sub MailAndLogInApp()
        ' To, from, subject, then an HTML body, which the message must carry as text/html.
        Alravia.Core.Net.Emailer.Send("reader@example.org", "site@example.org", "Hello", "<p>Hello</p>")
        EventLogger.Write("all is well", "PublicCallsTests")
        ' The third argument True sends the entry to the error log.
        EventLogger.Write("it broke", "PublicCallsTests", True)
        ' Entries written at the same moment are all kept.
        Threading.Tasks.Parallel.For(0, 200, Sub(i) EventLogger.Write("entry " & i, "PublicCallsTests.Parallel", True))
    End Sub

End Class
