Imports System.Data
Imports Microsoft.Win32

' The rules the add-in's features rest on.
<Collection("service")>
Public Class RuleTests
    Implements IDisposable
    ''' <summary>
    ''' A new Store per test clears the settings, so the counters and lists asserted below start
    ''' empty.
    ''' </summary>
    ReadOnly s As New Store()

    Public Sub Dispose() Implements IDisposable.Dispose
        s.Dispose()
    End Sub

    ' modFunctions is the add-in's own (Friend) module.
    Shared Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' modFunctions is Friend, so its public shared methods are found and invoked by reflection
        ' with args as given.
        Return GetType(TormeFen.Connect).Assembly.GetType("TormeFen.modFunctions").GetMethod(name).Invoke(Nothing, args)
    End Function

    ''' <summary>Runs Cleanser on one new Inbox mail; True when it went to the spam folder.</summary>
    Function Spam(ByVal from As String, ByVal body As String, Optional ByVal headers As String = Nothing) As Boolean
        ' The violator list is one table with a URI column; its one entry is in mixed case, so
        ' matches below show that case is ignored.
        Dim rules As New DataSet
        rules.Tables.Add().Columns.Add("URI")
        rules.Tables(0).Rows.Add("Bad-Link.example")
        ' It starts at -1, so the check below fails if the callback never reports a count.
        Dim found As Integer = -1
        Dim item As Outlook9.MailItem = s.Mail("Inbox", from, body, headers)
        Dim c As New TormeFen.Cleanser(Sub(p As Integer, f As Integer) found = f)
        c.objSpamFolder = s.Folder("Spam")
        c.oItem = item
        c.mobjdstViolators = rules
        c.cleanseSingleItem()
        Assert.Equal(If(item.Parent.Name = "Spam", 1, 0), found)
        Return item.Parent.Name = "Spam"
    End Function

    <Fact>
    Public Sub CleanserFlagsByEachCheckAndAWhitelistedSenderSkipsThemAll()
        Assert.False(Spam("ok@x.example", "hello"))
        Assert.True(Spam("ok@x.example", "see http://BAD-LINK.example/"))
        ' Given headers lack Message-ID and Date, so the header check flags the mail.
        Assert.True(Spam("ok@x.example", "hello", "From: ok@x.example" & vbCrLf & "To: me@home.example"))
        ' The blacklist holds a sender address and a domain side by side, separated by a caret.
        s.SetSetting("BlackList", "blocked@x.example^evil.example")
        Assert.True(Spam("blocked@x.example", "hello"))
        Assert.True(Spam("ok@x.example", "go to Evil.example"))
        s.SetSetting("WhiteList", "Friend@x.example")
        ' The whitelist entry differs in case from the sender, yet the mail stays despite a listed
        ' link and domain.
        Assert.False(Spam("friend@x.example", "http://bad-link.example evil.example", "From: friend@x.example"))
        s.SetSetting("OnlyConfiguredEmail", "True")
        s.SetSetting("EmailAddress", "ME@home.example")
        Assert.False(Spam("ok@x.example", "hello"))
        Assert.True(Spam("ok@x.example", "hello", "From: ok@x.example" & vbCrLf & "To: other@home.example" & vbCrLf & "Message-ID: <1@x>" & vbCrLf & "Date: d"))
        s.SetSetting("SeconaryEmailList", "a@home.example^other@home.example")
        Assert.False(Spam("ok@x.example", "hello", "From: ok@x.example" & vbCrLf & "To: other@home.example" & vbCrLf & "Message-ID: <1@x>" & vbCrLf & "Date: d"))
        s.SetSetting("SafeSendersOnly", "True")
        ' With SafeSendersOnly on, a sender not on the whitelist is junk even with a clean body.
        Assert.True(Spam("ok@x.example", "hello"))
        Assert.False(Spam("friend@x.example", "hello"))
        ' Every mail checked counts, junk or not, whitelisted or not.
        Assert.Equal("11", s.Setting("MessagesProcessed"))
        Assert.Equal("6", s.Setting("SpamFound"))
    End Sub

    ''' <summary>
    ''' Pipes stand for CRLF; the second case folds the Message-ID onto a continuation line, and
    ''' empty headers are not flagged.
    ''' </summary>
    <Theory>
    <InlineData("Message-ID: <1@x>|To: a@x|From: b@x|Date: d", False)>
    <InlineData("Message-ID:| <1@x>|To: a@x|From: b@x|Date: d", False)>
    <InlineData("To: a@x|From: b@x|Date: d", True)>
    <InlineData("Message-ID: <1>|To: a@x|From: b@x|Date: d", True)>
    <InlineData("Message-ID: <1@x>|To: everyone|From: b@x|Date: d", True)>
    <InlineData("Message-ID: <1@x>|To: a@x|Date: d", True)>
    <InlineData("Message-ID: <1@x>|To: a@x|From: b|Date: d", True)>
    <InlineData("Message-ID: <1@x>|To: a@x|From: b@x", True)>
    <InlineData("", False)>
    Public Sub CheckHeadersFlagsAMissingOrAddresslessHeader(ByVal headers As String, ByVal flagged As Boolean)
        ' The from argument is Nothing because explicit headers are given, so Mail does not build
        ' any headers of its own.
        Assert.Equal(flagged, CBool(Run("CheckHeaders", s.Mail("Inbox", Nothing, "body", headers.Replace("|", vbCrLf)))))
    End Sub

    <Fact>
    Public Sub WhitelistAndBlacklistKeepEachEntryOnceBetweenCarets()
        Dim addIn As New TormeFen.SellaRaAddIn
        For Each a As String In {"a@x.example", "a@x.example", "b@x.example", "b@x.example", "a@x.example"}
            ' Five adds of two addresses store each once, in order of first appearance.
            addIn.addToWhitelist(a)
        Next
        Assert.Equal("a@x.example^b@x.example", s.Setting("WhiteList"))
        ' An empty sender, a substring of any list, is never on it.
        Assert.False(New TormeFen.Cleanser(Nothing).isEmailAddressOnWhitelist(""))

        For Each d As String In {"spam.example", "a<b.example", "x=y.example", " abc ", "more.example", "spam.example", "pam.example"}
            ' Entries holding "<", "=" or spaces are dropped; "pam.example" is kept though it lies
            ' inside "spam.example", so duplicates are judged per entry, not by substring.
            Run("addToBlacklist", d)
        Next
        Assert.Equal("spam.example^more.example^pam.example", s.Setting("BlackList"))
        ' An empty sender is on no blacklist either.
        Assert.False(New TormeFen.Cleanser(Nothing).isEmailAddressOnBlacklist("", "hello"))
    End Sub

    <Fact>
    Public Sub UpdateMovesTheJunkOfEveryAutoFolder()
        ' AutoFolders separates entries with "~", each a folder name and its EntryID joined by a
        ' caret.
        s.SetSetting("AutoFolders", "Junk^" & s.Folder("Junk").EntryID & "~Other^" & s.Folder("Other").EntryID)
        s.Mail("Junk", "a@x.example", "see http://bad-link.example/")
        s.Mail("Other", "b@x.example", "see http://bad-link.example/")
        ' Nothing is passed as the callback, and multiProcess walks every auto folder, moving one
        ' mail from each.
        Dim c As New TormeFen.Cleanser(Nothing)
        c.objNamespace = s.App.Session
        c.objSpamFolder = s.Folder("Spam")
        c.mobjdstViolators = New DataSet
        c.mobjdstViolators.Tables.Add().Columns.Add("URI")
        c.mobjdstViolators.Tables(0).Rows.Add("bad-link.example")
        c.multiProcess()
        Assert.Equal(2, s.Files("Spam").Length)
    End Sub

    <Fact>
    Public Sub SentImportSafelistsEveryRecipient()
        s.Mail("Sent Items", Nothing, "hi", "From: me@home.example" & vbCrLf & "To: pal@x.example, bud@x.example")
        Dim f As New TormeFen.frmRegisterOptions
        f.objOutlook = s.App
        ' Each address of the comma-separated To header is added separately, in header order.
        f.addSentToWhitelist(False)
        Assert.Equal("pal@x.example^bud@x.example", s.Setting("WhiteList"))
    End Sub

    <Fact>
    Public Sub ParseTextDataBlacklistsTheRegisteredDomainOfEachLink()
        Run("parseTextData", "Visit http://www.Cheap.example/buy?x=1 or <a href=""http://10.1.2.3/x"">here</a> and http://ab.cd" & vbLf & "http://shop.deals.example")
        Assert.Equal("cheap.example^10.1.2.3^deals.example", s.Setting("BlackList"))
    End Sub

    <Fact>
    Public Sub AutoFoldersAreWatchedInTurnAndABadEntryFallsBackToTheInbox()
        s.SetSetting("AutoFolders", "Junk^" & s.Folder("Junk").EntryID & "~Other^" & s.Folder("Other").EntryID)
        Dim addIn As TormeFen.SellaRaAddIn = s.Load()
        Assert.Equal("Junk", addIn.objNewItems1.Parent.Name)
        Assert.Equal("Other", addIn.objNewItems2.Parent.Name)
        Assert.Null(addIn.objNewItems3)
        ' Each inner Store clears the same settings key again and makes its own Outlook root, so
        ' it sees only its own setting.
        Using t As New Store()
            ' An entry without a caret and EntryID falls back to the Inbox.
            t.SetSetting("AutoFolders", "Junk")
            Assert.Equal("Inbox", t.Load().objNewItems1.Parent.Name)
        End Using
        Using t As New Store()
            t.SetSetting("AutoCheck", "False")
            Assert.Null(t.Load().objNewItems1)
        End Using
    End Sub

    <Fact>
    Public Sub ShowButtonsAllowsFourStatusIdsAndRefreshButtonsOnlyEverEnables()
        Dim addIn As TormeFen.SellaRaAddIn = s.Load()
        For Each id As String In {"", "0", "1", "2", "3", "4", "5", "6", "7"}
            s.SetSetting("MemberStatusID", id)
            ' "1346".Contains("") is True, so the empty id is excluded separately; "3" passes,
            ' while "2" and "5" do not.
            Assert.Equal("1346".Contains(id) AndAlso id <> "", addIn.showButtons())
        Next
        s.SetSetting("MemberStatus", "Expired")
        addIn.refreshButtons()
        Assert.False(s.Button("Report").Enabled)
        s.SetSetting("MemberStatus", "Trial")
        addIn.refreshButtons()
        ' After Trial has enabled the buttons, Unregistered leaves them enabled: refreshButtons
        ' never disables them again.
        s.SetSetting("MemberStatus", "Unregistered")
        addIn.refreshButtons()
        For Each b As String In {"SellaRa", "Report", "Unblock", "Update", "Tools", "Current Stats"}
            Assert.True(s.Button(b).Enabled, b)
        Next
        Assert.False(s.Button("Register").Visible)
    End Sub

    <Fact>
    Public Sub WithoutAltaVelTheLoadRemovesTheToolbarAndTheAddInsRegistration()
        ' Without AltaVel.exe, Load does not wait for its start threads; the toolbar and registry
        ' key made here must both be gone afterwards.
        File.Delete(Store.AltaVel)
        s.App.ActiveExplorer.CommandBars.Add("SellaRa")
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Outlook\Addins\TormeFen.Connect")
            k.SetValue("LoadBehavior", 3)
        End Using
        s.Load()
        Assert.Equal(0, s.App.ActiveExplorer.CommandBars.Count)
        Assert.Empty(Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Outlook\Addins").GetSubKeyNames())
    End Sub
End Class
