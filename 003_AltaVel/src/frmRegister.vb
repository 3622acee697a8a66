''' <summary>
''' Registers the user with a remote registration service from the entered email and password, then
''' records the result through saveRegSetting. The click handler validates input in order (email
''' present, email shape, password present, password length) and stops at the first failure with a
''' status message. It then sends the email, password, machine name and a numeric trial source, and
''' branches on the status code at the start of the pipe-delimited reply. Codes 1 and 3 store the
''' member ID, email and password and hide the register button; code 2 and anything else only show a
''' message.
''' </summary>
Public Class frmRegister

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        Try
            Dim strComputername As String = Environment.MachineName
            Dim trialSource As Integer
            Dim strTrialSource As String = getTrialSource()

            ' A value such as "12" becomes 12, while an empty or non-numeric value such as "abc"
            ' falls back to 0.
            If strTrialSource <> "" And IsNumeric(strTrialSource) = True Then ' we have a value!
                trialSource = strTrialSource
            Else
                trialSource = 0
            End If

            ' These checks run before the wait cursor is set, so their early exits have no cursor
            ' to restore.
            If txtEmail.Text = "" Then
                lblStatus.Text = "Please provide your email address"
                Exit Sub
            End If

            ' InStr returns 0 when the character is absent, so "a@b" is rejected; the order of the
            ' two characters is not checked, so "a.b@c" passes.
            If InStr(txtEmail.Text, "@") = 0 Or InStr(txtEmail.Text, ".") = 0 Then
                lblStatus.Text = "Invalid email address"
                Exit Sub
            End If

            If txtPassword.Text = "" Then
                lblStatus.Text = "Please provide a password"
                Exit Sub
            End If

            ' Len counts characters, so "abc" is rejected and "abcd" is accepted.
            If Len(txtPassword.Text) < 4 Then
                lblStatus.Text = "Please provide a password of at least 4 characters"
                Exit Sub
            End If

            Cursor = Cursors.WaitCursor
            lblStatus.Text = "Contacting Registration Server.  Please wait..."

            Dim objRegistrarClient As New OptOutServices.OptOutNotifier

            Dim sRetVal As String = objRegistrarClient.registerNowByMemberIDWithLeadSource(txtEmail.Text, txtPassword.Text, strComputername, trialSource)

            ' Field 0 carries the status code and field 1 the member ID; a reply with no "|"
            ' leaves only field 0.
            Dim retValArray() As String = sRetVal.Split("|")

            ' When field 1 is missing, retValArray(1) throws and the Catch block shows the
            ' connection message.
            If retValArray(0) = "3" Then ' user already registered
                objRegistrarClient.registerProduct(txtEmail.Text, 1)

                saveRegSetting("MemberID", retValArray(1))
                lblStatus.Text = "You are already regisetred.  The system has been updated to reflect this status"
                saveRegSetting("MemberStatus", "Trial")
                saveRegSetting("EmailAddress", txtEmail.Text)
                saveRegSetting("Password", txtPassword.Text)

                ' Hiding the button keeps the user from registering again from this form.
                cmdRegister.Visible = False

            ElseIf retValArray(0) = "2" Then ' user already registered, invalid password
                lblStatus.Text = "You are already regisetred but the password provided is invalid.  " & _
                "Please visit www.sellara.example to have your password emailed to you."
            ElseIf retValArray(0) = "1" Then ' success - record license registration with registrar
                objRegistrarClient.registerProduct(txtEmail.Text, 1)

                saveRegSetting("MemberID", retValArray(1))
                lblStatus.Text = "Thanks for registering.  The system has been updated to reflect this status"
                saveRegSetting("MemberStatus", "Trial")
                saveRegSetting("EmailAddress", txtEmail.Text)
                saveRegSetting("Password", txtPassword.Text)

                cmdRegister.Visible = False
            Else
                lblStatus.Text = "Registration failed.  Please contact www.sellara.example for registration support."
            End If
            Cursor = Cursors.Default

        Catch ex As Exception
            ' The cursor reset at the end of the Try block is skipped on an exception, so it is
            ' repeated here.
            lblStatus.Text = "Unable to connect with registration server.  Please try again later"
            Cursor = Cursors.Default
            DebugWriter("Error frmRegister_cmdRegister_Click", ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmRegister_cmdClose_Click", ex.ToString)
        End Try
    End Sub

End Class
