''' <summary>
''' Checks how settings persist: a value saved through its part survives a reload, initialiseconfig
''' brings back the display defaults but keeps the saved service values, and a clone folder passes
''' the compatibility check until its database loses a column.
''' </summary>
Public Class ConfigTests

    <Fact>
    Public Sub ASettingSavedThroughItsPartIsReadBackAtTheNextLoad()
        LoadedInstrument()
        config.record.mode = 4
        config.record.save()
        ' Clearing the in-memory value means the asserted 4 can only come from the database.
        config.record.mode = 0
        config.loadfromdatabase()
        Assert.Equal(4, CInt(config.record.mode))
    End Sub

    <Fact>
    Public Sub InitialiseGivesTheDefaultsBackAndKeepsTheServiceSettings()
        LoadedInstrument()
        Dim screensaver As Integer = config.disp.screensaver
        config.disp.screensaver = screensaver + 7
        config.disp.save(True)
        config.service.autocalib = 0
        config.service.save()
        ' The screensaver was saved as its default plus 7, so reading the default back after the
        ' reload shows the reset happened.
        config.initialiseconfig()
        config.loadfromdatabase()
        Assert.Equal(screensaver, CInt(config.disp.screensaver))
        Assert.Equal(0, CInt(config.service.autocalib))
    End Sub

    <Fact>
    Public Sub ACloneFolderIsCompatibleOnlyWithTheSameSettingsTables()
        LoadedInstrument()
        Dim folder As String = "/tmp/adp600-clone/"
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        File.Copy("/SDMemory/ADP600/Databases/CONFIG.SDF", folder & "config.sdf")
        Assert.True(usbdisk.clonefoldercompatible(folder))
        ' Dropping one column from the copied database makes its tables differ, and WaitForExit
        ' makes sure the change is written before the second check.
        Dim p As Process = Process.Start(New ProcessStartInfo("sqlite3", folder & "config.sdf ""ALTER TABLE usertypes DROP COLUMN approval""") With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.False(usbdisk.clonefoldercompatible(folder))
    End Sub
End Class
