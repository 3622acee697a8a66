' One test per job of the control panel, through AltaVel's own forms as frmMain shows them.
Public Class JobTests

    Private Function StartMain(ByVal strArgument As String) As AltaVel.frmMain
        Dim frm As New AltaVel.frmMain
        frm.strStartArgument = strArgument
        frm.Show()
        Pump()
        Return frm
    End Function

    <Theory>
    <InlineData("ShowMain", "frmConfig")>
    <InlineData("ShowReports", "frmReport")>
    <InlineData(Nothing, "frmConfig")>
    <InlineData("RegCheck", "frmConfig")>
    Public Sub Start_OpensThePanelTheArgumentPicks(ByVal strArgument As String, ByVal strPanel As String)
        Using frm As AltaVel.frmMain = StartMain(strArgument)
            Assert.Equal(strPanel, frm.frmPanel.GetType().Name)
            Assert.True(frm.frmPanel.Visible)
            Dim colRegister = Application.OpenForms.OfType(Of AltaVel.frmRegister)().ToList()
            Assert.Equal(strArgument = "RegCheck", colRegister.Count = 1)
            colRegister.ForEach(Sub(r) r.Close())
        End Using
    End Sub

    <Fact>
    Public Sub Options_LoadsAndSavesTheOptionsAndSecondaryAddresses()
        Seed("EmailAddress", "me@home.example")
        Seed("AutoOptOut", "False")
        Seed("SafeSendersOnly", "True")
        Seed("OnlyConfiguredEmail", "False")
        Seed("AlertNewSpamFound", "True")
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
            Assert.Equal({"True", "False", "True", "False"}, {Stored("AutoOptOut"), Stored("SafeSendersOnly"), Stored("OnlyConfiguredEmail"), Stored("AlertNewSpamFound")})

            Using dlg As New Dialogs(Dialogs.Typing("two@home.example"))
                Click(pnl, "cmdAdd")
                Click(pnl, "cmdRemove")
                Assert.Equal({"Please select an item to remove"}, dlg.Messages)
            End Using
            Assert.Equal("one@home.example^two@home.example", Stored("SeconaryEmailList"))
            Assert.Equal(2, Find(Of ListBox)(pnl, "lstSecondary").Items.Count)
        End Using
    End Sub

End Class
