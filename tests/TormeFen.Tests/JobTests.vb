Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32

' One test per feature of the add-in, loaded through Connect into the stand-in Outlook.
<Collection("service")>
Public Class JobTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new JobTests per test, so each test gets its own Store: cleared settings, a
    ''' fresh Outlook root and the AltaVel script; Dispose closes its explorer and any add-in forms
    ''' left open.
    ''' </summary>
    ReadOnly s As New Store()

    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
    End Sub

    ''' <summary>
    ''' Gives frmProcessing only once its status reads "Done Processing", else Nothing; it is called
    ''' again on each use because the form can close or be replaced between calls.
    ''' </summary>
    Shared Function Done() As Form
        Dim f As Form = Store.OpenForm("frmProcessing")
        If f IsNot Nothing AndAlso Store.Ctl(f, "lblProcessingStatus").Text.StartsWith("Done Processing") Then Return f
        Return Nothing
    End Function

    <Fact>
    Public Sub LoadBuildsTheToolbarPublishesTheAddInAndQuitReleasesIt()
        Dim addIn As TormeFen.SellaRaAddIn = s.Load()
        Dim captions As New List(Of String)
        For Each c As Office9.CommandBarControl In s.App.ActiveExplorer.CommandBars("SellaRa").Controls
            captions.Add(c.Caption)
        Next
        Assert.Equal({"SellaRa", "Report", "Unblock", "Update", "Tools", "Stats", "Options", "Support", "Upgrade", "Register"}, captions)
        ' Button also searches popups, so this finds a caption that is not among the top-level
        ' controls listed above.
        Assert.NotNull(s.Button("Current Stats"))
        ' The COMAddIns entry registered by Load hands out the same add-in object that Load
        ' returned.
        Assert.Same(addIn, s.App.COMAddIns.Item("TormeFen.Connect").Object.GetAddin())
        s.Connect.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Assert.Null(s.Connect.GetAddin())
    End Sub

    <Fact>
    Public Sub NewMailIsCheckedSpamMovesAndAWhitelistedSenderStays()
        s.SetSetting("WhiteList", "friend@good.example")
        ' With AutoRead on, mail moved to Spam is marked read, which the X-Unread header checked
        ' below shows.
        s.SetSetting("AutoRead", "True")
        s.Load()
        s.Deliver("Inbox", "spammer@bad.example", "buy at http://cheap-meds-online.example/now")
        Store.WaitForChecked(1)
        s.Deliver("Inbox", "friend@good.example", "see http://cheap-meds-online.example/")
        ' Each wait is for one more completed check, so the second mail cannot overlap the first;
        ' both count as processed, but only the first counts as spam.
        Store.WaitForChecked(2)
        Assert.Equal("2", s.Setting("MessagesProcessed"))
        Assert.Equal("1", s.Setting("SpamFound"))
        Assert.Contains("X-Unread: False", File.ReadAllText(Assert.Single(s.Files("Spam"))))
        Assert.Contains("friend@good.example", File.ReadAllText(Assert.Single(s.Files("Inbox"))))
        Store.WaitFor(Function() Store.OpenForm("frmShowAlert") IsNot Nothing)
    End Sub

    <Fact>
    Public Sub UpdateChecksTheInboxWithProgressAtLoadAndOnDemand()
        s.SetSetting("MemberStatus", "Member")
        ' An id that showButtons allows ("1", "3", "4" or "6"), so the inbox check may start.
        s.SetSetting("MemberStatusID", "1")
        s.Mail("Inbox", "a@shop.example", "hello")
        s.Mail("Inbox", "b@bad.example", "win at http://casino-bonus.example/")
        ' No settling here: the check starts by itself once the URI list is in, and settling could
        ' let it finish unseen.
        s.Load(False)
        ' Once the URI list is in, the check runs by itself.
        Store.WaitFor(Function() Done() IsNot Nothing)
        Assert.Equal("Done Processing: 2 Messages Processed", Store.Ctl(Done(), "lblProcessingStatus").Text)
        Assert.Equal("Messages found: 1", Store.Ctl(Done(), "lblMessagesFound").Text)
        Store.Press(Done(), "cmdClose")
        Store.WaitFor(Function() Store.OpenForm("frmProcessing") Is Nothing)

        ' The click is made on another thread, so this one stays free to wait for the form and
        ' close it; Join after the close lets the click return.
        Dim click As New Thread(Sub() s.Click("Update"))
        click.Start()
        Store.WaitFor(Function() Done() IsNot Nothing)
        ' Only one mail is left to process, since the spam one went to the Spam folder during the
        ' check at load.
        Assert.Equal("Done Processing: 1 Messages Processed", Store.Ctl(Done(), "lblProcessingStatus").Text)
        Store.Press(Done(), "cmdClose")
        click.Join()
        Assert.Single(s.Files("Spam"))
    End Sub

    <Fact>
    Public Sub ReportSendsTheSelectionToTheServiceBlacklistsItsDomainsAndShowsTheCount()
        s.SetSetting("MemberID", "7")
        s.SetSetting("EmailAddress", "me@home.example")
        s.Load()
        Dim spam As Outlook9.MailItem = s.Mail("Inbox", "x@bad.example", "<a href=""http://www.report-me.example/offer"">buy</a>")
        Dim other As Outlook9.MailItem = s.Mail("Inbox", "y@bad.example", "more")
        s.App.ActiveExplorer.SetSelection(New List(Of Object) From {spam, other})
        s.Click("Report")
        Assert.Equal("2", s.Setting("SpamReported"))
        Assert.Equal("2 message(s) reported.", Store.Ctl(Store.OpenForm("frmSpamReported"), "lblMessage").Text)
        ' Two "DisposeObject" entries split the log into three parts; the blacklist is read only
        ' after both entries are logged.
        Store.WaitFor(Function() Store.Log().Split({"DisposeObject"}, StringSplitOptions.None).Length = 3)
        Assert.Equal("report-me.example", s.Setting("BlackList"))
    End Sub

    <Fact>
    Public Sub UnblockWhitelistsTheSenderAndMovesTheMailBackToTheInbox()
        s.Load()
        s.App.ActiveExplorer.SetSelection(New List(Of Object) From {s.Mail("Spam", "pal@good.example", "hi")})
        s.Click("Unblock")
        ' The mail moved back into the Inbox is checked again; the whitelist and folders are read
        ' only after that check ends.
        Store.WaitForChecked(1)
        Assert.Equal("pal@good.example", s.Setting("WhiteList"))
        Assert.Empty(s.Files("Spam"))
        Assert.Single(s.Files("Inbox"))
    End Sub

    <Fact>
    Public Sub OptionsSavesThePickedSpamFolderAndTheWatchedFolders()
        s.Load()
        s.Click("Options")
        Dim cfg As Form = Store.OpenForm("frmConfig")
        ' NextPick sets the folder the next folder picker returns; it is set again before each
        ' press.
        s.App.Session.NextPick = s.Folder("Junk")
        Store.Press(cfg, "cmdSelectSpamFolder")
        Store.Press(cfg, "cmdFolders")
        Dim folders As Form = Store.OpenForm("frmFolders")
        s.App.Session.NextPick = s.Folder("Junk")
        Store.Press(folders, "cmdAdd")
        Store.Press(folders, "cmdOK")
        Store.Press(cfg, "cmdOK")
        ' Both settings keep a folder as its name and EntryID joined by a caret.
        Assert.Equal("Junk^" & s.Folder("Junk").EntryID, s.Setting("SpamFolder"))
        Assert.Equal("Junk^" & s.Folder("Junk").EntryID, s.Setting("AutoFolders"))
    End Sub

    <Fact>
    Public Sub StatsAndRegisterStartAltaVel()
        s.Load()
        s.Click("Stats")
        s.Click("Register")
        Dim args As String = Path.Combine(Store.Dir, "altavel.args")
        Store.WaitFor(Function() File.Exists(args) AndAlso File.ReadAllLines(args).Length = 2)
        ' The two starts can finish in either order, so the recorded lines are sorted before
        ' comparing.
        Assert.Equal({"RegCheck", "ShowReports"}, File.ReadAllLines(args).OrderBy(Function(l) l))
    End Sub

    <Fact>
    Public Sub MemberStatusIsAskedOfTheServiceAndItsRefusalKeepsTheButtonsDisabled()
        s.SetSetting("EmailAddress", "me@home.example")
        s.Load()
        Store.WaitFor(Function() s.Setting("MemberStatus") = "Unregistered" AndAlso s.Setting("RegisteredProducts") = " 2")
        Assert.False(s.Button("Report").Enabled)
        Assert.False(s.Button("Tools").Enabled)
        Assert.True(s.Button("Register").Visible)
    End Sub

    <Fact>
    Public Sub ExplorerCloseReleasesWhatTheAddInHoldsWithoutAnErrorInTheLog()
        Dim addIn As TormeFen.SellaRaAddIn = s.Load()
        Assert.NotNull(addIn.objNewItems1)
        s.App.ActiveExplorer.Close()
        Assert.Null(addIn.objNewItems1)
        Assert.DoesNotContain("Error", Store.Log())
    End Sub
End Class
