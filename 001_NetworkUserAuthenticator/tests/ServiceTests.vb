''' <summary>
''' Each test first wipes the stored settings, then starts the service with positional name=value
''' arguments and talks to it on port 23 through Service's Handshake, Authenticate and Exchange. The
''' tests cover settings kept encrypted between starts, answers given only to listed instrument
''' addresses, the demo accounts, and checks against a local slapd directory.
''' </summary>
Public Class ServiceTests

    Private Const Demo As String = "demomode=on"

    <Fact>
    Public Sub StartKeepsItsArgumentsEncryptedInSettings()
        Service.ForgetSettings()
        Using New Service("debug=on", "sharedpassword=s3cret", "instruments=127.0.0.1", Demo)
            Assert.StartsWith("OK", Service.Handshake("s3cret"))
        End Using
        ' Single throws unless exactly one user.config exists; ForgetSettings removed older ones,
        ' so this is the file the start above wrote.
        Dim kept As String = File.ReadAllText(Service.SettingsFiles().Single)
        Assert.DoesNotContain("s3cret", kept)
        Assert.DoesNotContain("127.0.0.1", kept)
        ' a start without arguments serves with what the last start saved
        Using New Service()
            ' Demo mode and the shared password come from the saved settings, so the demo account
            ' joebloggs/password still passes.
            Assert.EndsWith(vbTab & "pass", Service.Authenticate("s3cret", "LAB" & vbTab & "joebloggs" & vbTab & "password"))
        End Using
    End Sub

    <Fact>
    Public Sub HandshakeAnswersListedInstrumentsOnly()
        Service.ForgetSettings()
        Using New Service("sharedpassword=k", "instruments=127.0.0.9,127.0.0.1")
            Assert.Equal("OK, Network User Authorisation Server version 1.0.0.0", Service.Handshake("k"))
            ' an instrument that connects and hangs up without a word must not keep the next one waiting
            Using New Net.Sockets.TcpClient("127.0.0.1", 23)
            End Using
            Assert.Equal("OK, Network User Authorisation Server version 1.0.0.0", Service.Handshake("k"))
        End Using
        Using New Service("sharedpassword=k", "instruments=127.0.0.9")
            Assert.Equal("", Service.Exchange(New Byte() {ascii_constants.ENQ}))
        End Using
    End Sub

    <Fact>
    Public Sub DemoModeKnowsItsTwoAccountsAndChecksTheRequest()
        Service.ForgetSettings()
        Using New Service("sharedpassword=k", "instruments=127.0.0.1", Demo)
            ' A complete request is echoed back with a tab and the verdict appended.
            Assert.Equal("LAB" & vbTab & "janedoe" & vbTab & "changeme" & vbTab & "pass", Service.Authenticate("k", "LAB" & vbTab & "janedoe" & vbTab & "changeme"))
            Assert.EndsWith(vbTab & "fail", Service.Authenticate("k", "LAB" & vbTab & "janedoe" & vbTab & "password"))
            ' With only two tab-separated fields the reply is the bare FAILED, not an echo.
            Assert.Equal("FAILED", Service.Authenticate("k", "LAB" & vbTab & "janedoe"))
        End Using
    End Sub

    <Fact>
    Public Sub DirectoryDecidesOutsideDemoMode()
        Service.ForgetSettings()
        Using New Service("debug=off", "sharedpassword=k", "instruments=127.0.0.1", "demomode=off")
            ' Outside demo mode the first field is the LDAP URL and the user is a full DN.
            Dim alice As String = vbTab & "uid=alice,ou=people,dc=lab,dc=test" & vbTab
            Using New TestDirectory()
                Assert.EndsWith(vbTab & "pass", Service.Authenticate("k", TestDirectory.Url & alice & "alicepass"))
                Assert.EndsWith(vbTab & "fail", Service.Authenticate("k", TestDirectory.Url & alice & "wrong"))
                ' the demo accounts mean nothing to a directory
                Assert.EndsWith(vbTab & "fail", Service.Authenticate("k", TestDirectory.Url & vbTab & "uid=joebloggs,ou=people,dc=lab,dc=test" & vbTab & "password"))
            End Using
            ' With slapd stopped, a request that passed before now gets SERVER NOT OPERATIONAL
            ' instead of fail.
            Assert.Equal("SERVER NOT OPERATIONAL", Service.Authenticate("k", TestDirectory.Url & alice & "alicepass"))
        End Using
    End Sub
End Class
