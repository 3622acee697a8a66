''' <summary>
''' The control panel's main window: a row of buttons, each showing one of the four borderless
''' panel forms inside it. The start argument picks the first panel: ShowReports the Reports,
''' ShowMain or none the Options; RegCheck also opens Register over it.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The SMTP component EmailProcessor sends its REMOVE mails through.
    ''' </summary>
    Public m_oSmtp As Object
    ''' <summary>
    ''' The argument the program was started with (ShowMain, ShowReports or RegCheck), if any.
    ''' </summary>
    Public strStartArgument As String
    ''' <summary>
    ''' The panel form shown now.
    ''' </summary>
    Public frmPanel As Form
    ''' <summary>
    ''' The Outlook Express hook: enabled while the window is open.
    ''' </summary>
    Public WithEvents mobjOEAddIn As New OEAddInClass

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        Dim frm As New frmMain
        If args.Length > 0 Then frm.strStartArgument = args(0)
        Application.Run(frm)
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If strStartArgument = "ShowReports" Then
                cmdReports_Click(Nothing, Nothing)
            Else
                cmdOptions_Click(Nothing, Nothing)
            End If
            Dim objViolatorUpdator As New clsViolatorUpdator(AddressOf URIListUpdated)
            objViolatorUpdator.updateURIList()
            m_oSmtp = CreateObject("ANSMTP.Smtp")
            mobjOEAddIn.Enable()
            setRunningStatus()
        Catch ex As Exception
            DebugWriter("Error frmMain_Load", ex.ToString)
        End Try
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            If strStartArgument = "RegCheck" Then
                Dim frm As New frmRegister
                frm.Show(Me)
            End If
            If getRegSetting("AutoOptOut") <> "False" Then
                Dim objProcessor As New EmailProcessor(Nothing)
                objProcessor.objForm = Me
                objProcessor.getNotificationsToProcess()
            End If
        Catch ex As Exception
            DebugWriter("Error frmMain_Shown", ex.ToString)
        End Try
    End Sub

    Private Sub URIListUpdated(ByVal dstViolators As DataSet)
        mobjdstViolators = dstViolators
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        mobjOEAddIn.Disable()
    End Sub

    ''' <summary>
    ''' The hook's actions: 6 a spam alert; 3, 4 and 5 the Options, Reports and SafeList panels;
    ''' 1 and 2 add the text the hook put on the clipboard to the Blocked list or the SafeList.
    ''' The hook calls in on its own thread, so the work is passed to the window's thread.
    ''' </summary>
    Private Sub mobjOEAddIn_MessageReceived(ByVal vsMessage As String, ByVal intActionID As Integer) Handles mobjOEAddIn.MessageReceived
        If InvokeRequired Then
            BeginInvoke(New OEAddInClass.MessageReceivedEventHandler(AddressOf mobjOEAddIn_MessageReceived), vsMessage, intActionID)
            Exit Sub
        End If
        Try
            Select Case intActionID
                Case 6
                    Dim objViolatorUpdator As New clsViolatorUpdator(Nothing)
                    objViolatorUpdator.showSpamAlert()
                Case 3
                    cmdOptions_Click(Nothing, Nothing)
                Case 4
                    cmdReports_Click(Nothing, Nothing)
                Case 5
                    cmdSafeList_Click(Nothing, Nothing)
                Case 1
                    Dim frm As New frmBlocked
                    addToList(frm, frm.lstBlackList, "BlackList", vsMessage)
                Case 2
                    Dim frm As New frmSafeList
                    addToList(frm, frm.lstWhiteList, "WhiteList", vsMessage)
            End Select
        Catch ex As Exception
            DebugWriter("Error frmMain_MessageReceived", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the panel and adds strEmail to its list by the panel's own rules: not empty, not
    ''' already listed, joined to the setting with "^".
    ''' </summary>
    Private Sub addToList(ByVal frm As Form, ByVal lst As ListBox, ByVal strSetting As String, ByVal strEmail As String)
        showPanel(frm)
        If strEmail <> "" And lst.FindStringExact(strEmail) = -1 Then
            If getRegSetting(strSetting) = "" Then
                saveRegSetting(strSetting, strEmail)
            Else
                saveRegSetting(strSetting, getRegSetting(strSetting) & "^" & strEmail)
            End If
            lst.Items.Add(strEmail)
        End If
    End Sub

    ''' <summary>
    ''' Shows frm inside the window in place of the panel shown before, which is disposed, so each
    ''' panel loads its settings afresh.
    ''' </summary>
    Public Sub showPanel(ByVal frm As Form)
        If Not frmPanel Is Nothing Then frmPanel.Dispose()
        frmPanel = frm
        frm.TopLevel = False
        frm.Dock = DockStyle.Fill
        pnlPanel.Controls.Add(frm)
        frm.Show()
    End Sub

    Private Sub cmdOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOptions.Click
        Dim frm As New frmConfig
        frm.frmMain = Me
        showPanel(frm)
    End Sub

    Private Sub cmdSafeList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSafeList.Click
        showPanel(New frmSafeList)
    End Sub

    Private Sub cmdBlocked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBlocked.Click
        showPanel(New frmBlocked)
    End Sub

    Private Sub cmdReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReports.Click
        showPanel(New frmReport)
    End Sub

    ''' <summary>
    ''' Shows what opt-out processing has done, from the counters it keeps.
    ''' </summary>
    Public Sub setRunningStatus()
        lblStatus.Text = "Emails processed: " & CInt(getRegSetting("EmailsProcessed")) & _
            "    Sites visited: " & CInt(getRegSetting("URLSVisited")) & _
            "    Opt-outs posted: " & CInt(getRegSetting("OptOutsPosted"))
    End Sub

End Class
