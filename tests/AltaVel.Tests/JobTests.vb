' The control panel's start and panels, through AltaVel's own forms as frmMain shows them.
Public Class JobTests

    Private Function StartMain(ByVal strArgument As String) As AltaVel.frmMain
        ' Opt-out processing would take the member's reports on the service: not here.
        Seed("AutoOptOut", "False")
        KeepServiceLocal()
        Dim frm As New AltaVel.frmMain
        ' The argument is set before Show so that it is already in place when the form starts up.
        frm.strStartArgument = strArgument
        frm.Show()
        Pump()
        Return frm
    End Function

    <Theory>
    <InlineData("ShowMain", "frmConfig")>
    <InlineData("ShowReports", "frmReport")>
    <InlineData("RegCheck", "frmConfig")>
    Public Sub Start_OpensThePanelTheArgumentPicks(ByVal strArgument As String, ByVal strPanel As String)
        Using frm As AltaVel.frmMain = StartMain(strArgument)
            Assert.Equal(strPanel, frm.frmPanel.GetType().Name)
            Dim colRegister = Application.OpenForms.OfType(Of AltaVel.frmRegister)().ToList()
            ' Both sides are Booleans: a register window is open only for "RegCheck", and for it
            ' exactly one is open.
            Assert.Equal(strArgument = "RegCheck", colRegister.Count = 1)
            ' Any register window is closed so it does not stay among the open forms for later
            ' tests.
            colRegister.ForEach(Sub(r) r.Close())
        End Using
    End Sub

    <Fact>
    Public Sub Options_LoadsAndSavesTheOptionsAndSecondaryAddresses()
        Seed("EmailAddress", "me@home.example")
        Seed("SafeSendersOnly", "True")
        Seed("OnlyConfiguredEmail", "False")
        Seed("AlertNewSpamFound", "True")
        ' "SeconaryEmailList" is the key as the stored setting is spelled.
        Seed("SeconaryEmailList", "one@home.example")
        Using frm As AltaVel.frmMain = StartMain("ShowMain")
            Dim pnl As Form = frm.frmPanel
            Assert.Equal("me@home.example", Find(Of Label)(pnl, "lblEmailAddress").Text)
            Assert.False(Find(Of CheckBox)(pnl, "chkAttemptUnsub").Checked)
            Assert.True(Find(Of CheckBox)(pnl, "chkOnlySafeSenders").Checked)
            Assert.False(Find(Of CheckBox)(pnl, "chkOnlyAccept").Checked)
            Assert.True(Find(Of CheckBox)(pnl, "chkNotify").Checked)
            Assert.Equal({"one@home.example"}, Find(Of ListBox)(pnl, "lstSecondary").Items.Cast(Of String)())

            Find(Of CheckBox)(pnl, "chkAttemptUnsub").Checked = True
            Find(Of CheckBox)(pnl, "chkOnlySafeSenders").Checked = False
            Find(Of CheckBox)(pnl, "chkOnlyAccept").Checked = True
            Find(Of CheckBox)(pnl, "chkNotify").Checked = False
            Click(pnl, "cmdSave")
            ' The four settings are saved from the four checkboxes in this order: AutoOptOut,
            ' SafeSendersOnly, OnlyConfiguredEmail and AlertNewSpamFound.
            Assert.Equal({"True", "False", "True", "False"}, {Stored("AutoOptOut"), Stored("SafeSendersOnly"), Stored("OnlyConfiguredEmail"), Stored("AlertNewSpamFound")})

            ' One typed answer is queued. cmdAdd uses it, and cmdRemove with nothing selected only
            ' records a message.
            Using dlg As New Dialogs(Dialogs.Typing("two@home.example"))
                Click(pnl, "cmdAdd")
                Click(pnl, "cmdRemove")
                Assert.Equal({"Please select an item to remove"}, dlg.Messages)
            End Using
            ' The added address is joined with "^" after the existing entry.
            Assert.Equal("one@home.example^two@home.example", Stored("SeconaryEmailList"))
            Assert.Equal(2, Find(Of ListBox)(pnl, "lstSecondary").Items.Count)
        End Using
    End Sub

    <Theory>
    <InlineData("cmdSafeList", "WhiteList", "lstWhiteList", "cmdAdd", "cmdEdit", "cmdRemove", "cmdRemoveAll", "SafeList")>
    <InlineData("cmdBlocked", "BlackList", "lstBlackList", "cmdAddBlack", "cmdEditBlack", "cmdRemoveBlack", "cmdRemoveAllBlack", "Blocked List")>
    Public Sub SafeListAndBlocked_AddEditRemoveAndRemoveAll(ByVal strPanel As String, ByVal strSetting As String, ByVal strList As String,
            ByVal strAdd As String, ByVal strEdit As String, ByVal strRemove As String, ByVal strRemoveAll As String, ByVal strListName As String)
        Seed(strSetting, "a@x.example^b@x.example")
        Using frm As AltaVel.frmMain = StartMain("ShowMain")
            Click(frm, strPanel)
            Dim pnl As Form = frm.frmPanel
            Dim lst As ListBox = Find(Of ListBox)(pnl, strList)
            Assert.Equal({"a@x.example", "b@x.example"}, lst.Items.Cast(Of String)())
            Using dlg As New Dialogs(Dialogs.Typing("c@x.example"), Dialogs.Typing("d@x.example"))
                Click(pnl, strEdit)
                Click(pnl, strRemove)
                Click(pnl, strAdd)
                Assert.Equal("a@x.example^b@x.example^c@x.example", Stored(strSetting))
                lst.SelectedIndex = 1
                Click(pnl, strEdit)
                ' The edit replaces the selected entry in place, keeping its position in the list.
                Assert.Equal("a@x.example^d@x.example^c@x.example", Stored(strSetting))
                lst.SelectedIndex = 0
                Click(pnl, strRemove)
                Assert.Equal("d@x.example^c@x.example", Stored(strSetting))
                Assert.Equal({"d@x.example", "c@x.example"}, lst.Items.Cast(Of String)())
                ' Remove all asks for confirmation first. The question names the list, so its text
                ' differs between the two panels.
                Click(pnl, strRemoveAll)
                Assert.Equal("", Stored(strSetting))
                Assert.Empty(lst.Items)
                Assert.Equal({"Please select an item to edit", "Please select an item to remove",
                              "Are you sure you want to remove all entries from your " & strListName & "?"}, dlg.Messages)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Reports_ShowsTheCountersAndTheMembersReportsWithTheirDetails()
        UseService(ServiceUrl())
        Dim objService As New AltaVel.OptOutServices.OptOutNotifier
        objService.reportSpamByMemberID("me@home.example", "from:[b@bad.example]" & vbLf & "[MEMBERID:501]" & vbLf & "Buy at http://www.zeta-pills.example/buy")
        objService.reportSpamByMemberID("me@home.example", "from:[a@bad.example]" & vbLf & "[MEMBERID:501]" & vbLf & "Nothing to click")
        Seed("MemberID", 501)
        Seed("MessagesProcessed", 5000)
        Seed("SpamFound", 1234)
        Seed("EmailsProcessed", 3)
        Seed("OptOutsPosted", 2)
        Using frm As AltaVel.frmMain = StartMain("ShowReports")
            Dim pnl As Form = frm.frmPanel
            ' The counters show with a digit group separator, so 5000 reads "5,000".
            Assert.Equal({"Messages Processed: 5,000", "Spam Found: 1,234", "Emails Reported: 3", "Successful Unsubscribes: 2"},
                         {"lblMessagesProcessed", "lblSpamFound", "lblEmailsProcessed", "lblOptOutsPosted"}.Select(Function(n) Find(Of Label)(pnl, n).Text))
            Click(pnl, "cmdBuildReport")
            Dim lv As ListView = Find(Of ListView)(pnl, "lvSpamReport")
            ' Each row becomes its subitems from the third on, joined by "|", with the sender
            ' first.
            Dim rows = Function() lv.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(2).Select(Function(t) t.Text))).ToList()
            ' The rows are sorted before comparing because the order the service returns is not
            ' asserted.
            Assert.Equal({"a@bad.example|Undetermined|Unprocessed|Trusted|Local", "b@bad.example|zeta-pills.example|Unprocessed|Trusted|Local"}, rows().OrderBy(Function(r) r))
            Assert.Empty(Application.OpenForms.OfType(Of AltaVel.frmWorking)())

            ' A click on the sender column sorts by it; a click on a row opens its details.
            GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lv, {New ColumnClickEventArgs(2)})
            Pump()
            Assert.Equal({"a@bad.example", "b@bad.example"}, rows().Select(Function(r) r.Split("|"c)(0)))
            lv.Items(1).Selected = True
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})
            Pump()
            ' Single requires exactly one details window, and the Using block closes it.
            Using details As AltaVel.frmReportDetails = Application.OpenForms.OfType(Of AltaVel.frmReportDetails)().Single()
                Assert.Contains("Buy at http://www.zeta-pills.example/buy", Find(Of RichTextBox)(details, "rchSpamReport").Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Reports_WithTheServiceDownSaysSo()
        UseService(DownUrl)
        Seed("MemberID", 502)
        Using frm As AltaVel.frmMain = StartMain("ShowReports"), dlg As New Dialogs()
            Click(frm.frmPanel, "cmdBuildReport")
            Assert.Equal({"Unable to retrieve data at this time.  Please try again later"}, dlg.Messages)
            Assert.Empty(Find(Of ListView)(frm.frmPanel, "lvSpamReport").Items)
            ' No working form is left open after the failed call either.
            Assert.Empty(Application.OpenForms.OfType(Of AltaVel.frmWorking)())
        End Using
    End Sub

    Private Function Register(ByVal strEmail As String, ByVal strPassword As String) As String
        ' The Using block disposes the form, so each call starts with a new register window.
        Using frm As New AltaVel.frmRegister
            frm.Show()
            Find(Of TextBox)(frm, "txtEmail").Text = strEmail
            Find(Of TextBox)(frm, "txtPassword").Text = strPassword
            Click(frm, "cmdRegister")
            Return Find(Of Label)(frm, "lblStatus").Text
        End Using
    End Function

    <Fact>
    Public Sub Register_ChecksTheEntryAndShowsTheServersRefusal()
        UseService(ServiceUrl())
        Seed("EmailAddress", "old@home.example")
        Seed("MemberID", 7)
        ' Each call checks one rule: an empty address, an address without a dot after "@", an
        ' empty password, a password of 3 characters, and finally the server's refusal of an entry
        ' that is otherwise valid.
        Assert.Equal("Please provide your email address", Register("", "secret"))
        Assert.Equal("Invalid email address", Register("me@home", "secret"))
        Assert.Equal("Please provide a password", Register("me@home.example", ""))
        Assert.Equal("Please provide a password of at least 4 characters", Register("me@home.example", "abc"))
        Assert.Equal("Registration failed.  Please contact www.sellara.example for registration support.", Register("me@home.example", "secret"))
        ' A refused registration leaves the stored address and member ID as they were.
        Assert.Equal({"old@home.example", 7}, {Stored("EmailAddress"), Stored("MemberID")})
    End Sub

    <Fact>
    Public Sub Register_WithTheServiceDownSaysSo()
        UseService(DownUrl)
        Assert.Equal("Unable to connect with registration server.  Please try again later", Register("me@home.example", "secret"))
    End Sub

End Class
