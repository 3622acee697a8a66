Imports System.Windows.Forms
Imports AltaVel.modFunctions

Public Class frmReportDetails
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Must be set before the form is shown, because Load reads it.
	''' </summary>
	Public mintSpamReportID As Integer

#Region " Windows Form Designer generated code "

    Private Sub frmReportDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objOptOutNotifier As New OptOutServices.OptOutNotifier
        Dim objSpam As New DataSet

        ' The report text is the first column of the first row of the first table. A failed call
        ' or an empty result throws here, and the user only sees the retry message.
        Try
            'get the report details
            objSpam = objOptOutNotifier.getSpamReport(mintSpamReportID)
            'place the data in the rich textbox
            rchSpamReport.Text = objSpam.Tables(0).Rows(0).Item(0)
        Catch myException As Exception
            MsgBox("Unable to retrieve data at this time.  Please try again later")
            DebugWriter("Error frmReportDetails_Load", myException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This function provides the information to open the Web Site stored in the SpamReportDetails
    ''' record when a user clicks on the link provided.  The link is opened in his or her default web browser.
    ''' </summary>
    ''' <param name="e">LinkClickedEventArgs provides information for the LinkClicked event.</param>
    Private Sub rchSpamReport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles rchSpamReport.LinkClicked
        Try
            ' Hands a web or mail link to the shell, which opens it in the default browser; any
            ' other target is not opened. A failure is only logged.
            Dim objLink As Uri = Nothing
            ' A link without a scheme, such as "www.example.com", is a web address.
            If Not Uri.TryCreate(e.LinkText, UriKind.Absolute, objLink) Then Uri.TryCreate("http://" & e.LinkText, UriKind.Absolute, objLink)
            If Not objLink Is Nothing AndAlso (objLink.Scheme = Uri.UriSchemeHttp OrElse objLink.Scheme = Uri.UriSchemeHttps OrElse objLink.Scheme = Uri.UriSchemeMailto) Then
                System.Diagnostics.Process.Start(objLink.AbsoluteUri)
            End If
        Catch myException As Exception
            DebugWriter("Error frmReportDetails_rchSpamReport_LinkClicked", myException.ToString)
        End Try

    End Sub

#End Region

End Class
