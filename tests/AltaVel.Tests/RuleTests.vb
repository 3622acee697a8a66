' The rules the control panel rests on: list edits, report statuses, the URI list merge, cleanseSingleItem.
Imports System.IO

Public Class RuleTests

    <Theory>
    <InlineData("a@x.example^b@x.example^c@x.example", 2, "a@x.example^b@x.example")>
    <InlineData("a@x.example", 0, "")>
    <InlineData("x.example^a@x.example^b@y.example", 0, "a@x.example^b@y.example")>
    Public Sub ListEdits_RemovingAnAddressKeepsTheCaretFormat(ByVal strList As String, ByVal intIndex As Integer, ByVal strLeft As String)
        Seed("SeconaryEmailList", strList)
        Using frm As New AltaVel.frmConfig
            frm.Show()
            Find(Of ListBox)(frm, "lstSecondary").SelectedIndex = intIndex
            Click(frm, "cmdRemove")
            Assert.Equal(strLeft, Stored("SeconaryEmailList"))
            ' The list box must then hold exactly the remaining entries, or none at all for "".
            Assert.Equal(If(strLeft = "", New String() {}, strLeft.Split("^"c)), Find(Of ListBox)(frm, "lstSecondary").Items.Cast(Of String)())
        End Using
    End Sub

    <Theory>
    <InlineData("frmBlocked", "BlackList", "lstBlackList", "cmdEditBlack", "cmdRemoveBlack")>
    <InlineData("frmSafeList", "WhiteList", "lstWhiteList", "cmdEdit", "cmdRemove")>
    Public Sub ListEdits_ChangeOnlyTheWholeEntry(ByVal strForm As String, ByVal strSetting As String, ByVal strList As String, ByVal strEdit As String, ByVal strRemove As String)
        Seed(strSetting, "x.example^a@x.example^b@y.example")
        ' The panel type is looked up by name in the application's assembly.
        Using frm As Form = CType(Activator.CreateInstance(GetType(AltaVel.frmMain).Assembly.GetType("AltaVel." & strForm)), Form), dlg As New Dialogs(Dialogs.Typing("y.example"))
            frm.Show()
            Find(Of ListBox)(frm, strList).SelectedIndex = 0
            Click(frm, strEdit)
            Assert.Equal("y.example^a@x.example^b@y.example", Stored(strSetting))
            Find(Of ListBox)(frm, strList).SelectedIndex = 0
            Click(frm, strRemove)
            Assert.Equal("a@x.example^b@y.example", Stored(strSetting))
        End Using
    End Sub

    <Fact>
    Public Sub ReportStatuses_FollowWhatTheServiceKnowsOfEachReport()
        UseService(ServiceUrl())
        Dim objService As New AltaVel.OptOutServices.OptOutNotifier
        ' 1: handed out for opt-out, none recorded; 2: opted out, its only domain on the URI list.
        ' (Not handed out yet is the case of the Reports tests.)
        objService.reportSpamByMemberID("me@home.example", "from:[one@bad.example]" & vbLf & "[MEMBERID:601]" & vbLf & "No links")
        objService.reportSpamByMemberID("me@home.example", "from:[two@bad.example]" & vbLf & "[MEMBERID:601]" & vbLf & "See http://www.cheap-meds-online.example/x")
        ' Both reports are handed out to the member, 2 at most.
        Dim dstHanded As DataSet = objService.getOptOutsToProcessByMemberID(601, "me@home.example", 2)
        ' Rows(1) is the second report handed out, the one with the link. Recording a post to that
        ' link moves it to "Successful".
        objService.recordOptOut(CInt(dstHanded.Tables("spgetOptOutEmails").Rows(1)("ViolationToProcessID")), 2, "http://www.cheap-meds-online.example/x")
        Seed("MemberID", 601)
        Using frm As New AltaVel.frmReport
            frm.Show()
            Click(frm, "cmdBuildReport")
            Dim rows = Find(Of ListView)(frm, "lvSpamReport").Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(2).Select(Function(t) t.Text)))
            Assert.Equal({"one@bad.example|Undetermined|Attempted -No Mechanism Found|Trusted|Local",
                          "two@bad.example|cheap-meds-online.example|Successful|Trusted|Global"}, rows.OrderBy(Function(r) r))
        End Using
    End Sub

    Private ReadOnly strCache As String = Path.Combine(ExeFolder, "urilist.dst")

    ''' <summary>
    ''' The callback must run before updateURIList returns. The data set it receives is returned,
    ''' and it may be Nothing.
    ''' </summary>
    Private Function UpdateURIList() As DataSet
        Dim dstResult As DataSet = Nothing
        Dim bolCalled As Boolean
        Dim objUpdator As New AltaVel.clsViolatorUpdator(Sub(ds As DataSet)
                                                              dstResult = ds
                                                              bolCalled = True
                                                          End Sub)
        objUpdator.updateURIList()
        Assert.True(bolCalled)
        Return dstResult
    End Function

    ''' <summary>
    ''' Each row is given as ID, URI and a third value, in the column order of the UR table, and is
    ''' saved to the cache file as XML.
    ''' </summary>
    Private Sub WriteCache(ByVal ParamArray rows()() As Object)
        Dim dstCache As New AltaVel.dstURI
        For Each row In rows
            dstCache.UR.Rows.Add(row)
        Next
        dstCache.WriteXml(strCache)
    End Sub

    <Fact>
    Public Sub URIListMerge_UpdatesAndAddsByIDAndKeepsTheRest()
        UseService(ServiceUrl())
        ' The number of service rows since 2000 is the base for the merged count below.
        Dim intServiceRows As Integer = New AltaVel.OptOutServices.OptOutNotifier().getURIListByDate(#1/1/2000#).Tables(0).Rows.Count
        ' ID 1 also comes from the service and is updated. ID 9999 does not, so it is kept, which
        ' makes the merge one row larger than the service list.
        WriteCache({1, "stale.example", 0}, {9999, "kept.example", 0})
        ' The stand-in's own list dates from 1/1/2000.
        Seed("URIUpdateDate", "1/1/2000")
        Dim dstList As DataSet = UpdateURIList()
        Dim colURIs = dstList.Tables(0).Rows.Cast(Of DataRow)().ToDictionary(Function(r) CInt(r("ID")), Function(r) CStr(r("URI")))
        Assert.Equal("cheap-meds-online.example", colURIs(1))
        Assert.Equal("kept.example", colURIs(9999))
        Assert.Equal(intServiceRows + 1, colURIs.Count)
        ' The merged list is the new cache, and today is its date.
        Dim dstCache As New AltaVel.dstURI
        dstCache.ReadXml(strCache)
        Assert.Equal(colURIs.Count, dstCache.UR.Rows.Count)
        Assert.Equal(Now.ToShortDateString, Stored("URIUpdateDate"))
    End Sub

    <Fact>
    Public Sub URIListMerge_WithTheServiceDownUsesTheCacheElseNothing()
        UseService(DownUrl)
        WriteCache({5, "cached.example", 0})
        ' The 2001 date is old enough to ask the service, which is down, so the cache supplies the
        ' list.
        Seed("URIUpdateDate", "1/1/2001")
        Assert.Equal({"cached.example"}, UpdateURIList().Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("URI"))))
        File.Delete(strCache)
        Assert.Null(UpdateURIList())
        ' With neither the service nor a cache there is no list, and the update date is cleared so
        ' the next run asks again.
        Assert.Equal("", Stored("URIUpdateDate"))
    End Sub

    Private Const Message As String =
        "Message-ID: <1@mail.example>" & vbCrLf &
        "Date: Tue, 15 Dec 2026 10:00:00 +0000" & vbCrLf &
        "From: Friend <friend@ok.example>" & vbCrLf &
        "To: Me <me@home.example>, other@home.example" & vbCrLf &
        "Subject: Hello" & vbCrLf &
        vbCrLf &
        "See http://www.fine.example/page" & vbCrLf

    <Theory>
    <InlineData("", "", "", False)>
    <InlineData("BlackList=nobody.example^friend@ok.example", "", "", True)>
    <InlineData("BlackList=nobody.example^FINE.example", "", "", True)>
    <InlineData("", "www.fine.example", "www.cheap-meds.example", True)>
    <InlineData("", "Message-ID: <1@mail.example>", "X-Note: none", True)>
    <InlineData("", "From: Friend <friend@ok.example>", "From: Friend", True)>
    <InlineData("", "Date:", "X-Date:", True)>
    <InlineData("SafeSendersOnly=True", "", "", True)>
    <InlineData("SafeSendersOnly=True;WhiteList=a@x.example^friend@ok.example", "", "", False)>
    <InlineData("OnlyConfiguredEmail=True;EmailAddress=boss@home.example", "", "", True)>
    <InlineData("OnlyConfiguredEmail=True;EmailAddress=boss@home.example;SeconaryEmailList=a@x.example^ME@home.example", "", "", False)>
    Public Sub CleanseSingleItem_ChecksInOrderMarksTheSubjectAndCounts(ByVal strSettings As String, ByVal strFind As String, ByVal strReplace As String, ByVal bolExpectSpam As Boolean)
        ' All six settings are reset first, so only the case's own settings are in effect.
        For Each strName In {"BlackList", "WhiteList", "SafeSendersOnly", "OnlyConfiguredEmail", "EmailAddress", "SeconaryEmailList"}
            Seed(strName, "")
        Next
        ' The case settings come as "Name=Value" pairs separated by ";".
        For Each strSetting In strSettings.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Seed(strSetting.Split("="c)(0), strSetting.Split("="c)(1))
        Next
        Seed("SpamFound", 10)
        Seed("MessagesProcessed", 20)
        Dim dstRules As New AltaVel.dstURI
        dstRules.UR.Rows.Add(1, "CHEAP-MEDS.example", 0)
        ModFunctions().GetField("mobjdstViolators").SetValue(Nothing, dstRules)
        ' An empty strFind means the message is used unchanged. Otherwise one piece is replaced:
        ' the link, the Message-ID line, the From address, or the Date header.
        Dim strMessage As String = If(strFind = "", Message, Message.Replace(strFind, strReplace))

        ' The second argument is ByRef. Reflection writes its new value back into args(1), which
        ' is read as the spam flag.
        Dim args As Object() = {strMessage, Nothing}
        Dim strResult As String = CStr(ModFunctions().GetMethod("cleanseSingleItem").Invoke(Nothing, args))

        Assert.Equal(bolExpectSpam, CBool(args(1)))
        Assert.Equal(If(bolExpectSpam, strMessage.Replace("Subject: Hello", "Subject: [SPAM] Hello"), strMessage), strResult)
        ' SpamFound goes from 10 to 11 only for a marked message. MessagesProcessed goes from 20
        ' to 21 in every case.
        Assert.Equal({If(bolExpectSpam, 11, 10), 21}, {Stored("SpamFound"), Stored("MessagesProcessed")})
    End Sub

End Class
