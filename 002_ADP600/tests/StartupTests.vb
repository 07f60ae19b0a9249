''' <summary>
''' Powers the whole program up from fresh storage and checks what start-up restores and opens. The
''' FTP server's UseAuthentication registry value is deleted first, so finding it back as 1 shows
''' that power-up wrote it. The run passes the language choice and the setup wizard, then requires
''' non-zero polarimeter, TEC and RFID handles, and waits up to 120 s each for the polarimeter
''' start-up to finish and the temperature to be stable. Holding the menu button for 2500 ms and
''' confirming powers off, after which digipolshutdown must report completed.
''' </summary>
Public Class StartupTests

    <Fact>
    Public Sub PowerUpOpensTheDevicesSettlesTheTemperatureAndHoldingMenuPowersOff()
        FreshStorage()
        ' a value of the FTP server missing from the registry is written back at power-up
        Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Comm\FTPD", True)
            reg.DeleteValue("UseAuthentication")
        End Using
        RunProgram(Sub()
                       ' a fresh instrument opens the setup wizard, which asks for the language first
                       Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                       Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                       Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                       Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Comm\FTPD")
                           Assert.Equal(1, reg.GetValue("UseAuthentication"))
                       End Using
                       Assert.NotEqual(0L, ftdi_pol_handle)
                       Assert.NotEqual(0L, ftdi_tec_handle)
                       Assert.NotEqual(0L, ftdi_rfid_handle)
                       WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup, 120, "the polarimeter start-up")
                       WaitUntil(Function() digitec.status = classDigiTEC.statuses.stable, 120, "a stable temperature")
                       Hold(main, "picButMenu", 2500)
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                   End Sub)
        Assert.True(digipolshutdown.completed)
    End Sub
End Class
