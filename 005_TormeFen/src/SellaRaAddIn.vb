Option Strict Off
Option Explicit On 
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Threading.Thread
Imports System.Drawing.Image
Imports System.Diagnostics
Imports System.Threading
Imports TormeFen.modFunctions
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting
Imports System.Drawing
Imports System.Windows.Forms
Imports Outlook9
Imports Office9
Imports System.IO

<GuidAttribute("BBD2E5F2-26CA-4a64-BB04-FF03881E913D"), ProgId("TormeFen.SellaRaAddIn")> _
Partial Public Class SellaRaAddIn
    ''' <summary>
    ''' Each watched folder's Items collection is kept in a WithEvents field so it stays referenced;
    ''' ItemAdd only fires while the Items object is alive, so dropping these fields stops the
    ''' watch.
    ''' </summary>
    Public WithEvents objNewItems1 As Outlook9.Items
    Public WithEvents objNewItems2 As Outlook9.Items
    Public WithEvents objNewItems3 As Outlook9.Items
    Public WithEvents objNewItems4 As Outlook9.Items
    Public WithEvents objNewItems5 As Outlook9.Items
    Public WithEvents objNewItems6 As Outlook9.Items
    ' Command Bar Buttons that show up on the toolbar
    Private WithEvents CBBSellaRa As Office9.CommandBarButton
    Dim objItem As Object
    Dim objSelection As Object
    Dim objFolder As MAPIFolder
    Dim myOlBar As OutlookBarPane
    Dim myolGroup As OutlookBarGroup
    Dim myOlShortcuts As OutlookBarShortcuts
    Dim objOlShortcut As OutlookBarShortcut
    Dim CBBConfig As CommandBarPopup
    Dim objSpamFolder As MAPIFolder
    Dim oStandardBar As CommandBar
    Dim objDefaultFolder As MAPIFolder
    Private WithEvents CBBSupport As Office9.CommandBarButton
    Private WithEvents CBBRegister As Office9.CommandBarButton
    Public WithEvents CBBReport As Office9.CommandBarButton
    Private WithEvents CBBUnblock As Office9.CommandBarButton
    Private WithEvents CBBUpdate As Office9.CommandBarButton
    Private WithEvents CBBUpgrade As Office9.CommandBarButton

    Private WithEvents CBBStats As Office9.CommandBarButton
    Private WithEvents CBBCurrentStats As Office9.CommandBarButton
    Private WithEvents CBBOptions As Office9.CommandBarButton
    Dim bolReadyToProcess As Boolean
    Public mobjdstViolators As DataSet = New DataSet
    Dim thrdUpdateURIList As Thread
    Dim objViolatorUpdates As clsViolatorUpdator
    Dim busyProcess As Thread
    Dim objParser As Cleanser
    Dim thrdReportMessage As Thread
    Dim objMessageReporter As Cleanser
    Dim mobjFrmStatus As frmProcessing
    Public WithEvents m_olOutlook As Outlook9.Application
    Dim WithEvents m_olNamespace As Outlook9.NameSpace
    Dim WithEvents m_olExplorer As Outlook9.ExplorerClass
    Dim WithEvents m_olExplorers As Outlook9.Explorers
    Dim WithEvents m_olInspectors As Outlook9.Inspectors



    Private Sub CBBStats_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBStats.Click
        Try
            showControlPanel("ShowReports")
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBStats", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' The settings form opens modeless, so Outlook stays usable while it is open. The toolbar
    ''' button below does the same thing.
    ''' </summary>
    Private Sub CBBOptions_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBOptions.Click

        Try
            Dim objFrmConfig As frmConfig
            objFrmConfig = New frmConfig
            objFrmConfig.objOutlook = m_olOutlook
            objFrmConfig.Show()
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBOptions", ex.ToString())
        End Try

    End Sub
    Private Sub CBBSellaRa_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBSellaRa.Click
        ' This loads a form which will allow the user to adjust their individualized settings
        ' Put in the show the appropriate dialog
        Try

            Dim objFrmConfig As frmConfig
            objFrmConfig = New frmConfig
            objFrmConfig.objOutlook = m_olOutlook
            objFrmConfig.Show()
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBSellaRa", ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' The caller must pass the full manifest resource name. If it is not found the stream is
    ''' Nothing, Image.FromStream throws, the error is logged and the clipboard is left as it was.
    ''' </summary>
    Public Sub getIcon(ByVal strIcon As String)

        Try
            'This function loads an image from an embedded resource file. Once it is
            'loaded it is copied to the clipboard. The clipboard is used to copy the
            'image from the DLL to the CommandBarButton, where it can be displayed.
            Dim oImage As Image
            Dim oAsm As [Assembly]
            Dim oStream As IO.Stream

            oAsm = [Assembly].GetExecutingAssembly()

            oStream = oAsm.GetManifestResourceStream(strIcon)
            oImage = Image.FromStream(oStream)

            ' This replaces whatever the user had on the clipboard.
            Clipboard.SetDataObject(oImage)
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_GetIcon", ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' One of three counters is picked at random, each about a third of the time, so successive
    ''' calls show different figures.
    ''' </summary>
    Public Function cycleMessage() As String
        Dim strLatestMessage As String
        Dim strLatestAction As String
        Dim rndMain As Random
        Dim dblRndValue As Double
        rndMain = New Random()
        Try
            dblRndValue = rndMain.NextDouble()
            If (dblRndValue >= 0 And dblRndValue < 0.33) Then
                strLatestMessage = "Spam Found: " + Format(getRegSetting("SpamFound"), "###,###,####,###,###")
            ElseIf (dblRndValue >= 0.33 And dblRndValue < 0.66) Then
                strLatestMessage = "Spam Reported: " + Format(getRegSetting("SpamReported"), "###,###,####,###,###")
            Else
                strLatestMessage = "Messages Processed: " + Format(getRegSetting("MessagesProcessed"), "###,###,####,###,###")

            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CycleMessage", ex.ToString())
            ' Exit Function here returns Nothing and not an empty string.
            Exit Function
        End Try
        Return strLatestMessage

    End Function
    ''' <summary>
    ''' Only items whose message class is exactly "IPM.Note" are handled. Each sender is whitelisted
    ''' before its message moves, and messages already in the Inbox stay where they are.
    ''' </summary>
    Private Sub CBBUnblock_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBUnblock.Click
        Dim strSenderEmail As String

        Try

            objDefaultFolder = m_olNamespace.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
            objSelection = m_olOutlook.ActiveExplorer.Selection

            For Each objItem In objSelection
                If objItem.messageClass = "IPM.Note" Then
                    strSenderEmail = GetFromAddress(objItem)
                    If strSenderEmail <> "" Then addToWhitelist(strSenderEmail)
                    If objItem.parent.entryid <> objDefaultFolder.EntryID Then

                        objItem.move(objDefaultFolder)
                    End If
                End If
            Next

        Catch ex As Exception
            ' An exception stops the loop, so the items earlier in the selection stay whitelisted
            ' and moved, and the later ones are left alone.
            DebugWriter("Error SellaRaAddIn_CBBUnblock", ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' The item is read through a Redemption SafeMailItem and the property given by objProp. Any
    ''' failure, such as Redemption not being registered, returns an empty string and not an
    ''' exception.
    ''' </summary>
    Public Function GetFromAddress(ByVal objMsg) As String
        ' When a user receives an email using a public folder, then outlook actually gets their 
        ' email address from the Active Directory (AD). This will occur automatically for all users
        ' on the network EXCEPT for people who reply to an e-mail in plain text format. In this
        ' circumstance the email address appended at the end is the non OL email address.
        Dim objSender As Object
        Dim objProp As Object
        Dim objModMailItem As Object
        Try
            objModMailItem = CreateObject("Redemption.SafeMailItem")
            objProp = &HC1F001E
            With objModMailItem
                .Item = objMsg
                objSender = .Fields(objProp)
            End With
            objModMailItem = Nothing
            Return CType(objSender, String)
        Catch ex As Exception
            objModMailItem = Nothing
            Return ""
        End Try

    End Function


    Public Sub addToWhitelist(ByVal strEmailAddress As String)
        ' Add the email address to be checked, to the registry
        ' Obviously you need to check that the email address is not already in the registry
        ' Check the email address passed is in the registry under whitelist
        ' If it is do nothing
        ' Else add it to the end of the string pulled from the registry
        Dim strWhiteList As String
        Try
            strWhiteList = getRegSetting("WhiteList")
            If strWhiteList = "" Then
                strWhiteList = strEmailAddress
            Else
                ' With no "^" the list holds exactly one address, so an exact compare replaces the
                ' whole-entry check.
                If InStr(strWhiteList, "^") = 0 Then
                    If Not strWhiteList = strEmailAddress Then
                        strWhiteList = strWhiteList + "^" + strEmailAddress
                    End If
                Else
                    If InStr("^" + strWhiteList + "^", "^" + strEmailAddress + "^") = 0 Then
                        strWhiteList = strWhiteList + "^" + strEmailAddress
                    End If
                End If


            End If
            ' The value is written back even when nothing was appended.
            saveRegSetting("WhiteList", strWhiteList)
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_addToWhitelist", ex.ToString())
        End Try
    End Sub
    Private Sub CBBRegister_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBRegister.Click
        ' Load a window which allows the user to go to the website
        Try
            showControlPanel("RegCheck")
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBRegister_Click", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only MemberStatusID values "1", "3", "4" and "6" return True. An empty value, any other
    ''' value, or an exception returns False.
    ''' </summary>
    Public Function showButtons() As Boolean
        'Returns a boolean which is used to determine if the buttons should be shown

        Try

            Select Case getRegSetting("MemberStatusID")
                Case ""
                    Return False
                Case "0"
                    Return False
                Case "1"
                    Return True
                Case "2"
                    Return False
                Case "3"
                    Return True
                Case "4"
                    Return True
                Case "5"
                    Return False
                Case "6"
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_ShowButtons", ex.ToString())
        End Try
    End Function

    Private Sub CBBSupport_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBSupport.Click
        Try
            Process.Start("http://www.vendor-support.example/register/support.aspx")
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBSupport", ex.ToString())
        End Try

    End Sub

    Private Sub CBBUpgrade_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBUpgrade.Click
        Try
            Dim myAgent As DWUpdateServiceLib.Agent
            myAgent = New DWUpdateServiceLib.Agent()
            myAgent.AppUpdate("{00000000-0000-0000-0000-000000000000}", DWUpdateServiceLib.RunType.RunOnline)
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBUpgrade", ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' This only ever enables buttons and hides Register. Any MemberStatus other than
    ''' "Unregistered", "Expired" or empty counts as registered, and nothing here disables them
    ''' again.
    ''' </summary>
    Public Sub refreshButtons()
        If Not getRegSetting("MemberStatus") = "Unregistered" And Not getRegSetting("MemberStatus") = "" And Not getRegSetting("MemberStatus") = "Expired" Then
            If Not CBBSellaRa Is Nothing Then CBBSellaRa.Enabled = True
            If Not CBBReport Is Nothing Then CBBReport.Enabled = True
            If Not CBBUnblock Is Nothing Then CBBUnblock.Enabled = True
            If Not CBBUpdate Is Nothing Then CBBUpdate.Enabled = True
            If Not CBBCurrentStats Is Nothing Then CBBCurrentStats.Enabled = True
            If Not CBBConfig Is Nothing Then CBBConfig.Enabled = True
            If Not CBBRegister Is Nothing Then CBBRegister.Visible = False
        End If
    End Sub





    ''' <summary>
    ''' Cleanser calls this when a message has been checked. Any AlertNewSpamFound value other than
    ''' "False", including empty, allows the alert, and a zero spam count never shows one.
    ''' </summary>
    Private Sub ThreadComplete(ByVal intMessagesProcessed As Int32, ByVal intSpamFound As Int32)
        Dim src As WaitCallback
        Try
            If getRegSetting("AlertNewSpamFound") <> "False" Then
                ' Only show a notifier IF greater than 0 spam was found
                If intSpamFound <> 0 Then

                    ' The alert goes to another pool thread because ShowDialog blocks its thread
                    ' until the user closes it.
                    src = New WaitCallback(AddressOf showAlert)
                    ThreadPool.QueueUserWorkItem(src, intSpamFound)

                End If
            End If
            DebugWriter("Thread Complete End", "")
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_ThreadComplete", ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' All six ItemAdd handlers have the same body, so any change here must be made in all six.
    ''' </summary>
    Private Sub objNewItems1_ItemAdd(ByVal Item As Object) Handles objNewItems1.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback

        ' if mobjdat is empty then get it, used on first load
        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList

        Else
            ' The list is refetched whenever the saved date string differs from today's short
            ' date. This relies on URIUpdateDate being saved in the same short date format.
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If

        ' objParser is replaced on every new item. Each queued work item holds its own Cleanser,
        ' so a later message does not change work already queued.
        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        ' The Cleanser gets a reference to the violators DataSet as it stands now; a later refresh
        ' assigns a new DataSet to the field and does not reach items already queued.
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)



    End Sub


    ''' <summary>
    ''' The call is late bound, so stateInfo must expose cleanseSingleItem or the pool thread
    ''' throws.
    ''' </summary>
    Sub ProcessSingleItem(ByVal stateInfo As Object)
        stateInfo.cleanseSingleItem()
    End Sub



    ''' <summary>
    ''' stateInfo is the spam count queued by ThreadComplete. The leading line feed puts the count
    ''' on a second line of the alert.
    ''' </summary>
    Sub showAlert(ByVal stateInfo As Object)
        Dim objAlert As frmShowAlert
        objAlert = New frmShowAlert

        Try
            ' Display the alert message box
            objAlert.objAlert.Message = Chr(10) & stateInfo & " Spam Found"
            objAlert.ShowDialog()
            objAlert.Dispose()
            objAlert = Nothing
        Catch ex As Exception
            objAlert = Nothing
            Debug.WriteLine("Error clsViolatorUpdator_ShowSpamAlert :" & ex.ToString())
            DebugWriter("Error clsViolatorUpdator_ShowSpamAlert", ex.ToString)
        End Try
    End Sub

    Private Sub objNewItems2_ItemAdd(ByVal Item As Object) Handles objNewItems2.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback
        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList
        Else
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If

        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)

    End Sub

    Private Sub objNewItems3_ItemAdd(ByVal Item As Object) Handles objNewItems3.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback
        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList
        Else
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If
        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)


    End Sub

    Private Sub objNewItems4_ItemAdd(ByVal Item As Object) Handles objNewItems4.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback

        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList
        Else
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If
        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)


    End Sub

    Private Sub objNewItems5_ItemAdd(ByVal Item As Object) Handles objNewItems5.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback
        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList
        Else
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If
        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)


    End Sub

    Private Sub objNewItems6_ItemAdd(ByVal Item As Object) Handles objNewItems6.ItemAdd
        Dim objViolatorUpdator As clsViolatorUpdator
        Dim src As WaitCallback
        If IsNothing(mobjdstViolators) Then
            objViolatorUpdator = New clsViolatorUpdator(Nothing)
            mobjdstViolators = objViolatorUpdator.getURIList
        Else
            If Not getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                objViolatorUpdator = New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()
            End If
        End If
        objParser = New Cleanser(AddressOf ThreadComplete)
        objParser.m_olOutlook = m_olOutlook
        objParser.objSpamFolder = objSpamFolder
        objParser.oItem = Item
        objParser.mobjdstViolators = mobjdstViolators
        ' Instantiate the WaitCallback to specify the procedure to be executed by the
        ' thread which will eventually be queued from the thread pool
        src = New WaitCallback(AddressOf ProcessSingleItem)
        ' Queue the task which will get a thread from the pool and execute the procedure
        ThreadPool.QueueUserWorkItem(src, objParser)

    End Sub
    ''' <summary>
    ''' The list is stored and the ready flag set before ProcessItems runs. ProcessItems runs only
    ''' when showButtons allows it and AutoCheck is not "False".
    ''' </summary>
    Private Sub UpdateURIListThreadComplete(ByVal dstData As DataSet)
        ' The list of URL's and Spammers is loaded into mobjdstViolators
        ' bolReadyToProcess is set to TRUE so that the add_itemadd event can start.
        Try
            mobjdstViolators = dstData
            bolReadyToProcess = True
            If showButtons() And Not getRegSetting("AutoCheck") = "False" Then
                ProcessItems()
            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_UpdateURIListThreadComplete", ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Each AutoFolders entry is split on "^" and field 1 must be the folder entry ID. Entries are
    ''' bound to objNewItems1..6 in order, so entry 0 replaces the Inbox binding and entries past
    ''' the sixth are ignored.
    ''' </summary>
    Private Sub addAutoFolders()
        ' Add the number of folders that the user wants to be able to have the spam search take place in 
        ' on top of the normal Inbox. If KEY AutoFolders is empty then only the Inbox is watched
        ' If KEY AutoFolders = Inbox~Server1~Demo1~Demo2~Demo3~Demo4^entryid^store then add an event for the 
        ' folders specified
        Dim intlp As Integer
        Dim strAutoFolderArray() As String
        Dim strAutoFolders As String
        Dim strFolderArray() As String

        Try
            ' An AutoCheck value of anything but "False", including empty, turns watching on.
            If getRegSetting("AutoCheck") <> "False" Then

                strAutoFolders = getRegSetting("AutoFolders")

                If strAutoFolders = "" Then
                    objNewItems1 = m_olOutlook.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items
                Else
                    strAutoFolderArray = strAutoFolders.Split("~"c)
                End If

                ' Any bad entry or unknown entry ID lands here and rebinds slot 1 to the Inbox.
                ' Slots bound before the failure keep their binding, and later entries are not
                ' tried.
                Try
                    For intlp = 0 To UBound(strAutoFolderArray)
                        strFolderArray = strAutoFolderArray(intlp).Split("^"c)
                        Select Case intlp

                            Case 0
                                ' Only the entry ID is passed; field 2 of the entry is not used,
                                ' and Missing.Value fills the optional store argument.
                                objNewItems1 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items


                            Case 1
                                objNewItems2 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items

                            Case 2
                                objNewItems3 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items

                            Case 3
                                objNewItems4 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items

                            Case 4
                                objNewItems5 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items
                            Case 5
                                objNewItems6 = m_olOutlook.GetNamespace("MAPI").GetFolderFromID(strFolderArray(1), System.Reflection.Missing.Value).Items

                        End Select
                    Next
                Catch ex As Exception
                    objNewItems1 = m_olOutlook.GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items
                End Try
            End If
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_AddAutoFolders", ex.ToString())
        End Try
    End Sub

    Private Sub CBBCurrentStats_Click(ByVal Ctrl As Office9.CommandBarButton, ByRef CancelDefault As Boolean) Handles CBBCurrentStats.Click

        Try
            showControlPanel("ShowReports")
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_CBBCurrentStats", ex.ToString())
        End Try


    End Sub
    ''' <summary>
    ''' CommandBars.Item throws when no bar is called "SellaRa", and the empty Catch takes that
    ''' case. The startup registry entry is removed only when the bar was found and deleted.
    ''' </summary>
    Public Sub deleteToolbar(ByVal oapp As Object)
        Dim oCollection As Object
        Dim olExplorers As Object
        Dim olExplorer As Object

        m_olOutlook = oapp
        oCollection = m_olOutlook.Session
        olExplorers = m_olOutlook.Explorers
        olExplorer = CType(m_olOutlook.ActiveExplorer, ExplorerClass)
        Try
            With olExplorer.CommandBars()
                oStandardBar = .Item("SellaRa")

            End With
            If Not IsNothing(oStandardBar) Then
                oStandardBar.Delete()
                deleteStartUpReg()
            End If
        Catch
            ' Nothing to do, no toolbar with this name


        End Try

    End Sub

    ''' <summary>
    ''' Each release sits in its own Try so that one failure does not skip the rest.
    ''' </summary>
    Private Sub m_olExplorer_ExplorerEvents_Event_Close()

        Try
            mobjdstViolators = Nothing
        Catch
            ' nothing to kill needed
        End Try
        Try
            mobjFrmStatus = Nothing
        Catch
            ' nothing to kill if we get this far
        End Try
        Try
            ' Abort throws if the thread was never created or has already ended; the Catch ignores
            ' that.
            thrdUpdateURIList.Abort()
        Catch
            ' aborting thread that is already aborted
        End Try
        Try
            busyProcess.Abort()
        Catch
            ' aborting thread that is already aborted

        End Try
        Try
            thrdReportMessage.Abort()
        Catch
            ' aborting thread that is already aborted
        End Try

        Try

        Catch

        End Try

        Dim T As Object
        Try
            ' The field goes through the Object variable T so DisposeObject receives an Object.
            ' Whatever comes back is cast to the field type and written to the field.
            T = myOlBar
            DisposeObject(T)
            myOlBar = CType(T, OutlookBarPane)

        Catch
            ' nothing to kill needed


        End Try
        Try
            T = myolGroup
            DisposeObject(T)
            myolGroup = CType(T, OutlookBarGroup)

        Catch
            ' nothing to kill needed
        End Try

        Try

            T = objOlShortcut
            DisposeObject(T)
            objOlShortcut = CType(T, OutlookBarShortcut)
        Catch
            ' nothing to kill needed
        End Try
        Try
            T = myOlShortcuts
            DisposeObject(T)
            myOlShortcuts = CType(T, OutlookBarShortcuts)
        Catch
            ' nothing to kill needed


        End Try
        Try


            T = CBBReport
            DisposeObject(T)
            CBBReport = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBUnblock
            DisposeObject(T)
            CBBUnblock = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBUpgrade
            DisposeObject(T)
            CBBUpgrade = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBConfig
            DisposeObject(T)
            CBBConfig = CType(T, CommandBarPopup)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBUpdate
            DisposeObject(T)
            CBBUpdate = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try


            T = CBBStats
            DisposeObject(T)
            CBBStats = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try


            T = CBBSupport
            DisposeObject(T)
            CBBSupport = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try


            T = CBBOptions
            DisposeObject(T)
            CBBOptions = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBSellaRa
            DisposeObject(T)
            CBBSellaRa = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBRegister
            DisposeObject(T)
            CBBRegister = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = CBBCurrentStats
            DisposeObject(T)
            CBBCurrentStats = CType(T, CommandBarButton)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objSpamFolder
            DisposeObject(T)
            objSpamFolder = CType(T, MAPIFolder)
        Catch
            ' nothing to kill needed


        End Try

        Try

            T = objNewItems1
            DisposeObject(T)
            objNewItems1 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objNewItems2
            DisposeObject(T)
            objNewItems2 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objNewItems3
            DisposeObject(T)
            objNewItems3 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objNewItems4
            DisposeObject(T)
            objNewItems4 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objNewItems5
            DisposeObject(T)
            objNewItems5 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = objNewItems6
            DisposeObject(T)
            objNewItems6 = CType(T, Items)
        Catch
            ' nothing to kill needed


        End Try
        Try


            DisposeObject(objItem)
        Catch
            ' nothing to kill needed


        End Try
        Try


            DisposeObject(objSelection)
        Catch
            ' nothing to kill needed


        End Try


        Try

            T = objDefaultFolder
            DisposeObject(T)
            objDefaultFolder = CType(T, MAPIFolder)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = m_olNamespace
            DisposeObject(T)
            m_olNamespace = CType(T, Outlook9.NameSpace)
        Catch
            ' nothing to kill needed


        End Try


        Try
            T = objFolder
            DisposeObject(T)
            objFolder = CType(T, MAPIFolder)
        Catch
            ' nothing to kill needed


        End Try
        Try

            T = m_olInspectors
            DisposeObject(T)
            m_olInspectors = CType(T, Inspectors)
        Catch
            ' nothing to kill needed


        End Try
        Try


            T = m_olExplorer
            DisposeObject(T)
            m_olExplorer = CType(T, ExplorerClass)
        Catch
            ' nothing to kill needed

        End Try
        Try


            ' Collecting and then waiting for finalizers lets the COM wrappers released above be
            ' finalized while the add-in is still shutting down.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch
            ' nothing to kill needed

        End Try


    End Sub
End Class
