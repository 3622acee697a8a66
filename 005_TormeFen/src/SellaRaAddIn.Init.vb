Option Strict Off
Option Explicit On 
Imports System.Threading
Imports TormeFen.modFunctions
Imports Outlook9
Imports Office9

''' <summary>
''' The start of the add-in (InitHandler, called by Connect.OnConnection), the check of the
''' watched folders and the Report and Update buttons.
''' </summary>
Partial Public Class SellaRaAddIn
    ' The IPM.Note items of a Report click, reported in turn on thrdReportMessage.
    Dim colReportItems As Collection

    ''' <summary>
    ''' Keeps Outlook's objects, builds the toolbar and starts the work: the URI list update, the
    ''' member status check and the watch of the folders. When AltaVel.exe is gone the toolbar and
    ''' the add-in's registration are removed instead, and nothing is started.
    ''' </summary>
    Public Sub InitHandler(ByVal olApp As Outlook9.Application, ByVal strProgId As String)
        Dim strSpamFolder As String
        Dim objMemberCheck As Cleanser
        Dim thrdMemberCheck As Thread
        Try
            m_olOutlook = olApp
            m_olNamespace = m_olOutlook.GetNamespace("MAPI")
            m_olExplorers = m_olOutlook.Explorers
            m_olExplorer = CType(m_olOutlook.ActiveExplorer, ExplorerClass)
            m_olInspectors = m_olOutlook.Inspectors
            AddHandler m_olExplorer.ExplorerEvents_Event_Close, AddressOf m_olExplorer_ExplorerEvents_Event_Close

            If RemoveToolbar() Then
                deleteToolbar(olApp)
                Exit Sub
            End If

            ' The bar stays from one session to the next (deleteToolbar finds it there); its
            ' buttons are made anew at each start.
            Try
                oStandardBar = m_olExplorer.CommandBars.Item("SellaRa")
            Catch
                oStandardBar = m_olExplorer.CommandBars.Add("SellaRa", MsoBarPosition.msoBarTop, False, False)
            End Try
            oStandardBar.Visible = True

            ' The buttons refreshButtons enables start disabled, until the member status allows them.
            CBBSellaRa = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBSellaRa.Caption = "SellaRa"
            CBBSellaRa.Enabled = False

            CBBReport = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBReport.Caption = "Report"
            CBBReport.Enabled = False

            CBBUnblock = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBUnblock.Caption = "Unblock"
            CBBUnblock.Enabled = False

            CBBUpdate = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBUpdate.Caption = "Update"
            CBBUpdate.Enabled = False

            CBBConfig = oStandardBar.Controls.Add(MsoControlType.msoControlPopup, , , , True)
            CBBConfig.Caption = "Tools"
            CBBConfig.Enabled = False

            CBBCurrentStats = CBBConfig.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBCurrentStats.Caption = "Current Stats"
            CBBCurrentStats.Enabled = False

            CBBStats = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBStats.Caption = "Stats"

            CBBOptions = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBOptions.Caption = "Options"

            CBBSupport = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBSupport.Caption = "Support"

            CBBUpgrade = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBUpgrade.Caption = "Upgrade"

            CBBRegister = oStandardBar.Controls.Add(MsoControlType.msoControlButton, , , , True)
            CBBRegister.Caption = "Register"
            CBBRegister.Visible = True

            refreshButtons()

            ' SpamFolder is saved by Options as "Name^EntryID".
            strSpamFolder = getRegSetting("SpamFolder")
            If Not strSpamFolder = "" Then
                Try
                    objSpamFolder = m_olNamespace.GetFolderFromID(strSpamFolder.Split("^"c)(1))
                Catch ex As Exception
                    DebugWriter("Error SellaRaAddIn_InitHandler SpamFolder", ex.ToString())
                End Try
            End If

            ' The URI list comes in on its own thread and calls back UpdateURIListThreadComplete,
            ' which starts the check of the folders.
            objViolatorUpdates = New clsViolatorUpdator(AddressOf UpdateURIListThreadComplete)
            thrdUpdateURIList = New Thread(AddressOf objViolatorUpdates.updateURIListThread)
            thrdUpdateURIList.Start()

            ' The member status is asked of the service on its own thread; it refreshes the
            ' buttons when it has the answer.
            objMemberCheck = New Cleanser(Nothing)
            objMemberCheck.objAddIn = Me
            thrdMemberCheck = New Thread(AddressOf objMemberCheck.checkMemberStatus)
            thrdMemberCheck.Start()

            addAutoFolders()
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_InitHandler", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Inbox, or each AutoFolders folder, on busyProcess while frmProcessing shows the
    ''' progress. Closing the window aborts the check.
    ''' </summary>
    Public Sub ProcessItems()
        Try
            mobjFrmStatus = New frmProcessing
            objParser = New Cleanser(Nothing)
            objParser.m_olOutlook = m_olOutlook
            objParser.objNamespace = m_olNamespace
            objParser.objSpamFolder = objSpamFolder
            objParser.mobjdstViolators = mobjdstViolators
            objParser.mfrmStatus = mobjFrmStatus
            busyProcess = New Thread(AddressOf objParser.multiProcess)
            mobjFrmStatus.objThread = busyProcess
            busyProcess.Start()
            If System.Windows.Forms.Application.MessageLoop Then
                mobjFrmStatus.Show()
            Else
                ' Called from the URI list thread, which has no message loop to keep the window.
                mobjFrmStatus.ShowDialog()
            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_ProcessItems", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Checks now. Before the URI list has come in there is nothing to check against.
    ''' </summary>
    Private Sub CBBUpdate_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBUpdate.Click
        Try
            If bolReadyToProcess Then
                ProcessItems()
            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBUpdate", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Reports each selected IPM.Note to the service, adds their count to SpamReported and shows
    ''' the count unless HideReportMessage is "True".
    ''' </summary>
    Private Sub CBBReport_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBReport.Click
        Dim lngSpamReported As Integer
        Try
            colReportItems = New Collection
            objSelection = m_olOutlook.ActiveExplorer.Selection
            For Each objItem In objSelection
                If objItem.MessageClass = "IPM.Note" Then
                    colReportItems.Add(objItem)
                End If
            Next

            thrdReportMessage = New Thread(AddressOf ReportItems)
            thrdReportMessage.Start()

            lngSpamReported = getRegSetting("SpamReported")
            lngSpamReported = lngSpamReported + colReportItems.Count
            saveRegSetting("SpamReported", lngSpamReported)

            If Not getRegSetting("HideReportMessage") = "True" Then
                Dim objFrmSpamReported As New frmSpamReported
                objFrmSpamReported.intSpamReported = colReportItems.Count
                objFrmSpamReported.Show()
            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBReport", ex.ToString())
        End Try
    End Sub

    Private Sub ReportItems()
        Dim objReportItem As Object
        For Each objReportItem In colReportItems
            objMessageReporter = New Cleanser(Nothing)
            objMessageReporter.oItem = objReportItem
            objMessageReporter.ReportMessage()
        Next
    End Sub
End Class
