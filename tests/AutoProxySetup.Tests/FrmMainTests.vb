''' <summary>
''' Checks that frmMain's button flips the stored DisableProxySetup setting and that each new form,
''' made and shown by Start as the program does, labels the button from the value the previous form
''' stored.
''' </summary>
Public Class FrmMainTests

    ' Loads frmMain as the program starts it.
    Shared Function Start() As AutoProxySetup.frmMain
        Dim form As New AutoProxySetup.frmMain
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub ButtonFlipsTheStoredSettingAndTheNextStartShowsIt()
        Dim form As AutoProxySetup.frmMain = Start()
        ' The form's own setter fixes the starting value, so the first start never depends on what
        ' an earlier run stored.
        form.saveRegSetting("DisableProxySetup", "False")
        form.Close()

        form = Start()
        Assert.Equal("Disable", form.cmdGo.Text)
        form.cmdGo.PerformClick()
        Assert.False(form.cmdGo.Enabled)
        Assert.StartsWith("SellaRa Auto Proxy Setup has been disabled.", form.lblInfo.Text)
        form.Close()

        form = Start()
        Assert.Equal("True", form.getRegSetting("DisableProxySetup"))
        Assert.Equal("Enable", form.cmdGo.Text)
        form.cmdGo.PerformClick()
        Assert.StartsWith("SellaRa Auto Proxy Setup has been enabled.", form.lblInfo.Text)
        Assert.Equal("False", form.getRegSetting("DisableProxySetup"))
        form.Close()
    End Sub

End Class
