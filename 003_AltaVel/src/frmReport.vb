' Shows spam-report statistics and builds a per-report list for a chosen date range. On load, four
' counters read through getRegSetting are formatted into labels. Building the report calls
' OptOutNotifier.getReportHistoryByMemberID, which returns two tables: one row per report, and the
' domains of each report. Each report row is turned into display labels, copied into dstReportData
' and added to lvSpamReport, with its SpamReportID kept in the item's Tag. Clicking a column
' installs ListViewItemComparer, and clicking a row opens frmReportDetails for the ID in that Tag.
Option Explicit On

Imports AltaVel.modFunctions
Imports AltaVel.OptOutServices


Public Class frmReport

    Private dvReportHistory As New DataView

    ''' <summary>
    ''' Sorts list rows ascending by one column: as dates where both are dates, else as text.
    ''' Clicking the same column again does not reverse the order.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Index of the sub-item compared. Column 0 is the icon column, whose text is always empty,
        ''' so sorting on it treats every row as equal.
        ''' </summary>
        Private col As Integer

        ' Construct a default comparer object.
        Public Sub New()
            col = 0
        End Sub

        ' Construct an object that sorts on the specified column.
        Public Sub New(ByVal column As Integer)
            col = column
        End Sub

        ' Compare the items in the appropriate column
        ' for objects x and y.

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' The report date column is compared as dates; the other columns as text.
            If IsDate(DirectCast(x, ListViewItem).SubItems(col).Text) And IsDate(DirectCast(y, ListViewItem).SubItems(col).Text) Then
                ' A date in one row and plain text in the other fails the test above, so mixed
                ' pairs fall through to the text comparison.
                Return Date.Compare(CDate(DirectCast(x, ListViewItem).SubItems(col).Text), CDate(DirectCast(y, ListViewItem).SubItems(col).Text))
            End If
            Return [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
        End Function
    End Class

    Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' An alpha of 0 keeps the colour but makes the label background fully transparent, so
            ' the form behind shows through.
            lblEmailsProcessed.BackColor = Color.FromArgb(0, lblEmailsProcessed.BackColor)
            lblSpamFound.BackColor = Color.FromArgb(0, lblSpamFound.BackColor)
            lblMessagesProcessed.BackColor = Color.FromArgb(0, lblMessagesProcessed.BackColor)
            lblOptOutsPosted.BackColor = Color.FromArgb(0, lblOptOutsPosted.BackColor)
            lblReports.BackColor = Color.FromArgb(0, lblReports.BackColor)
            lblStart.BackColor = Color.FromArgb(0, lblStart.BackColor)
            lblEnd.BackColor = Color.FromArgb(0, lblEnd.BackColor)

            lblEmailsProcessed.Text = "Emails Reported: " & Format(getRegSetting("EmailsProcessed"), "###,###,###,###,###")
            lblSpamFound.Text = "Spam Found: " & Format(getRegSetting("SpamFound"), "###,###,###,###,###")
            lblOptOutsPosted.Text = "Successful Unsubscribes: " & Format(getRegSetting("OptOutsPosted"), "###,###,###,###,###")
            lblMessagesProcessed.Text = "Messages Processed: " & Format(getRegSetting("MessagesProcessed"), "###,###,###,###,###")

        Catch ex As Exception

            DebugWriter("Error frmReport_Load", ex.ToString)

        End Try

    End Sub

    Private Sub cmdBuildReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuildReport.Click

        Dim objOptOutNotifier As New OptOutServices.OptOutNotifier
        Dim dstReport As New DataSet
        Dim frmX As New frmWorking
        Dim dvrRecord As DataRow
        Dim dvrDomain As DataRow
        Dim dvrEmail As DataRow
        Dim dvwDomains As DataView
        Dim itmX As ListViewItem

        Dim intCounter As Integer
        Dim booBlockStatus As Boolean
        Dim strDomain As String
        Dim strAllDomain As String

        Try

            frmX.Show()
            ' The build runs on the UI thread, so DoEvents lets the working form paint before the
            ' slow service call.
            System.Windows.Forms.Application.DoEvents()
            lvSpamReport.Items.Clear()
            ' With a sorter set, the ListView re-sorts on every Add, so it is removed and rows
            ' appear in the service's order until a column is clicked.
            lvSpamReport.ListViewItemSorter = Nothing
            ' Clears rows from any earlier build so reports don't pile up across clicks.
            dstReportData.Tables(0).Clear()
            ' The stop bound has 23:59 appended, so reports from the whole chosen stop day are
            ' included, not just those at midnight.
            dstReport = objOptOutNotifier.getReportHistoryByMemberID(CInt((getRegSetting("MemberID"))), datStart.Value.Date, CDate(datStop.Value.Date & " 23:59"))

            ' The domain table is filtered once per report below rather than copied.
            dvwDomains = dstReport.Tables(1).DefaultView

            For Each dvrEmail In dstReport.Tables(0).Rows

                System.Windows.Forms.Application.DoEvents()
                dvrRecord = dstReportData.Tables(0).NewRow

                dvrRecord("EmailAddress") = dvrEmail("EmailAddress")
                dvrRecord("SpamReportSendDate") = dvrEmail("SpamReportSendDate")
                dvrRecord("SpamSenderEmail") = dvrEmail("SpamSenderEmail")
                ' Trust becomes Pending (null), Untrusted (value "True") or Trusted (anything
                ' else).
                If IsDBNull(dvrEmail("UntrustedForUnubscribe")) Then
                    dvrRecord("UntrustedForUnubscribe") = "Pending"
                Else
                    If dvrEmail("UntrustedForUnubscribe") = "True" Then
                        dvrRecord("UntrustedForUnubscribe") = "Untrusted"
                    Else
                        dvrRecord("UntrustedForUnubscribe") = "Trusted"
                    End If
                End If
                If IsDBNull(dvrEmail("UnsubscribeProcessed")) Then
                    dvrRecord("UnsubscribeProcessed") = "Not Requested"
                Else
                    If dvrEmail("UnsubscribeProcessed") = "True" Then
                        ' Reads the label written just above, so the trust mapping must run first.
                        ' For example, processed "True" with trust "True" gives Suppressed
                        ' whatever the success column holds.
                        If dvrRecord("UntrustedForUnubscribe") = "Untrusted" Then
                            dvrRecord("UnsubscribeProcessed") = "Suppressed"
                        Else
                            ' A processed, trusted report counts as Successful whenever
                            ' UnsubscribeSuccesful has any non-null value.
                            If IsDBNull(dvrEmail("UnsubscribeSuccesful")) = False Then
                                dvrRecord("UnsubscribeProcessed") = "Successful"
                            Else
                                dvrRecord("UnsubscribeProcessed") = "Attempted -No Mechanism Found"
                            End If
                        End If
                    Else
                        If dvrRecord("UntrustedForUnubscribe") = "Untrusted" Then
                            dvrRecord("UnsubscribeProcessed") = "Suppressed"
                        Else
                            dvrRecord("UnsubscribeProcessed") = "Unprocessed"
                        End If
                    End If
                End If

                dvrRecord("SpamReportID") = dvrEmail("SpamReportID")

                ' Limits the view to this report's domain rows. The ID is put straight into the
                ' filter expression.
                dvwDomains.RowFilter = "SpamReportID=" & dvrEmail("SpamReportID")


                ' Reset for each report, so a report with no domain rows gets Local and
                ' Undetermined.
                booBlockStatus = False
                strDomain = ""
                strAllDomain = ""
                For intCounter = 0 To dvwDomains.Count - 1

                    dvrDomain = dvwDomains.Item(intCounter).Row
                    ' A null domain fails CStr and an empty one fails Chars(0). Either ends the
                    ' whole build through the catch below.
                    strDomain = CStr(dvrDomain("domain"))
                    If IsDBNull(dvrDomain("GlobalBlockStatus")) Then
                        booBlockStatus = False
                    Else
                        booBlockStatus = True
                    End If

                    ' Drops one leading dot, so ".example.com" and "example.com" are matched as
                    ' the same domain by the check below.
                    If CStr(strDomain.Chars(0)) = "." Then strDomain = Mid(strDomain, 2)

                    ' A domain is skipped only when the same domain is already listed, so a later
                    ' "example.com" is kept after "shop.example.com".
                    If InStr(", " & strAllDomain & ", ", ", " & strDomain & ", ") = 0 Then
                        If strAllDomain = "" Then
                            strAllDomain = strDomain
                        Else
                            strAllDomain = strAllDomain & ", " & strDomain
                        End If
                    End If
                Next

                ' booBlockStatus is overwritten on every pass, so only the last domain row decides
                ' Global or Local.
                If booBlockStatus = True Then
                    dvrRecord("GlobalBlockStatus") = "Global"
                Else
                    dvrRecord("GlobalBlockStatus") = "Local"
                End If

                If strAllDomain = "" Then
                    dvrRecord("domain") = "Undetermined"
                Else
                    dvrRecord("domain") = strAllDomain
                End If

                dstReportData.Tables(0).Rows.Add(dvrRecord)

                ' The first column holds only the icon. The sub-items follow the list's column
                ' order, which ListViewItemComparer indexes by e.Column.
                itmX = lvSpamReport.Items.Add("")
                itmX.ImageIndex = 0
                itmX.SubItems.Add(CStr(dvrRecord("SpamReportSendDate")))
                itmX.SubItems.Add(dvrRecord("SpamSenderEmail"))
                itmX.SubItems.Add(dvrRecord("domain"))
                itmX.SubItems.Add(dvrRecord("UnsubscribeProcessed"))
                itmX.SubItems.Add(dvrRecord("UntrustedForUnubscribe"))
                itmX.SubItems.Add(dvrRecord("GlobalBlockStatus"))
                ' lvSpamReport_Click reads this ID to open the details form.
                itmX.Tag = dvrRecord("SpamReportID")

            Next

            lvSpamReport.Refresh()
            ' The working form is closed on both the success path and the error path.
            frmX.Close()

        Catch Ex As Exception

            frmX.Close()
            MsgBox("Unable to retrieve data at this time.  Please try again later")
            DebugWriter("Error frmReport_cmdBuildReport_Click", Ex.ToString)

        End Try

    End Sub

    Private Sub lvSpamReport_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvSpamReport.ColumnClick

        Try
            ' Assigning a sorter sorts the items at once. A new comparer is made on each click, so
            ' repeat clicks give the same ascending order.
            lvSpamReport.ListViewItemSorter = New ListViewItemComparer(e.Column)
        Catch Ex As Exception

            DebugWriter("Error frmReport_lvSpamReport_ColumnClick", Ex.ToString)

        End Try


    End Sub
    Private Sub lvSpamReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSpamReport.Click

        Try

            Dim frmReportDetails As frmReportDetails
            Dim frmX As New frmWorking

            frmX.Show()
            System.Windows.Forms.Application.DoEvents()
            frmReportDetails = New frmReportDetails
            ' The ID is set before Show, so the details form has it when it loads. With nothing
            ' selected, Item(0) throws and the catch only logs the error.
            frmReportDetails.mintSpamReportID = CInt(lvSpamReport.SelectedItems.Item(0).Tag)
            frmReportDetails.Show()

            frmX.Close()

        Catch Ex As Exception

            DebugWriter("Error frmReport_lvSpamReport_Click", Ex.ToString)

        End Try

    End Sub

    Private Sub lblReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblReports.Click

    End Sub
End Class
