' Login, rights and users (A01-A03, U05-U08): Setup > Users and its settings, the login dialogs and the main menu.
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Each test drives real dialogs in pairs of delegates: the first opens a modal screen or calls
''' users.login, and the second answers it by waiting for each form and pressing its controls. The
''' second delegate's order has to match the order in which the screens appear.
''' </summary>
Public Class UsersTests
    Implements IDisposable

    ''' <summary>Nobody stays logged in for the tests that follow in this process.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit creates a new instance for each test and disposes it afterwards, so this logout
        ' runs after every test in the class, whether the test passed or failed.
        users.logoutuser()
    End Sub

    <Fact>
    Public Sub NewUserLogsInWithItsPinItsNameCannotBeTakenTwiceAndItIsDeleted()
        FreshUsers()
        RunOnUi(Sub()
                    ' Medium protection is set before the list opens, so the new user is created
                    ' under that level's rules. Test 10 shows that at high protection the same
                    ' steps add a review screen.
                    ProtectionLevel(classusers.protectionlevels.med)
                    users.loginuser(classusers.special.maintenance)
                    ' VB cannot begin a statement with New, so Call is needed to invoke listUsers
                    ' on a form that is never assigned to a variable.
                    Call New frmMenuSetup().listUsers()
                End Sub,
                Sub()
                    ' picOptA on the users list starts a new user. The steps that follow answer,
                    ' in order, the login name, the actual name, the PIN and its confirmation.
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picOptA")
                    EnterText("alice1")
                    EnterText("Alice Smith")
                    EnterPin("2468")
                    EnterPin("2468")
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList2") ' user type: operator
                    ' Closing the new user's screen returns to the users list. That list is shown
                    ' again, so the same picOptA press can try a second add.
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersUser)(), "picQuit")
                    ' a second user of the same name is refused
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picOptA")
                    EnterText("alice1")
                    ' The popup is the refusal of the taken name. After it the list is still open
                    ' and is quit without adding anyone.
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picQuit")
                End Sub)
        ' The login is dropped and the members are reloaded, so the assertions read what was saved
        ' to the database and not what is in memory.
        users.logoutuser()
        users.loadfromdatabase()
        ' The five preset members (unknown user, engineer, administrator, calibrator, operator)
        ' plus alice1 give 6. The refused duplicate added nothing.
        Assert.Equal(6, users.member.Count)
        ' findname returns the member's index, or -1 when the name is absent (checked after the
        ' delete below), so this line also fails if alice1 was not saved.
        Dim alice As classusers.classmember = users.member(users.findname("alice1"))
        Assert.Equal("2468", alice.pin)
        Assert.Equal("operator", alice.usertype)

        Dim ok As Boolean
        ' login shows the name entry and then the PIN entry, and returns only once they are
        ' answered. ok therefore holds the outcome of exactly these two answers.
        RunOnUi(Sub() ok = users.login("Login"),
                Sub()
                    EnterText("alice1")
                    EnterPin("2468")
                End Sub)
        Assert.True(ok)
        Assert.Equal("alice1", users.loggedinuser().name)

        ' and deleted again: Setup > Users > alice1 > Delete
        RunOnUi(Sub()
                    ' The maintenance login is needed again because the earlier login as alice1
                    ' replaced it.
                    users.loginuser(classusers.special.maintenance)
                    Call New frmMenuSetup().listUsers()
                End Sub,
                Sub()
                    ' Row 3 is alice1. In the badge test the operator, member 4, is row 2, so the
                    ' new member 5 is the row after it.
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picList3")
                    ' picMenu4 on the user's screen is Delete. Touch is used instead of
                    ' PressAndClose because the screen does not close until the confirmation.
                    Touch(WaitForForm(Of frmMenuSetupUsersUser)(), "picMenu4")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picQuit")
                End Sub)
        users.loadfromdatabase()
        ' After a fresh load from the database, -1 shows the delete was saved, and the count is
        ' back to the five presets.
        Assert.Equal(-1, users.findname("alice1"))
        Assert.Equal(5, users.member.Count)
    End Sub

    <Fact>
    Public Sub WrongPinIsRefusedAndCountedUntilLockoutAndUnlockingLetsTheUserInAgain()
        FreshUsers()
        Dim results As New List(Of Boolean)
        RunOnUi(Sub()
                    ' High protection is set first because it replaces the members with the
                    ' presets. The lockout limit set afterwards is therefore not overwritten.
                    ProtectionLevel(classusers.protectionlevels.high)
                    users.userlockout = 3
                    ' All four logins run inside one UI delegate. Each call blocks on its own
                    ' dialogs, so the second delegate's loop answers them one after another.
                    For attempt As Integer = 1 To 4
                        results.Add(users.login("Login"))
                    Next
                End Sub,
                Sub()
                    For attempt As Integer = 1 To 4
                        EnterText("operator")
                        EnterPin(If(attempt < 4, "9999", "0123")) ' the last one is right, but too late
                        ' A popup follows every failed attempt, even the fourth one with the right
                        ' PIN, because by then the user is locked out.
                        PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                        ' The counter is read after each refusal: attempts 1, 2 and 3 give 1, 2
                        ' and 3. The fourth gives Min(4, 3) = 3, so the count stops at the lockout
                        ' limit. Member 4 is the operator.
                        Assert.Equal(Math.Min(attempt, 3), CInt(users.member(4).failedlogin))
                    Next
                End Sub)
        Assert.Equal(New Boolean() {False, False, False, False}, results.ToArray())
        ' All four results are False, and loggedin 0 confirms that no one, not even the operator
        ' with the right PIN, ended up logged in.
        Assert.Equal(0, CInt(users.loggedin))
        ' The syslog text is matched exactly, so the numbered message for the second attempt must
        ' be written once and the lockout message once.
        Assert.Equal(1L, syslog.count("text='User operator failed to login. (Attempt 2)'"))
        Assert.Equal(1L, syslog.count("text='User operator locked out.'"))
        ' nor does the locked-out operator's badge
        Dim tagfile As String = Path.Combine(Path.GetTempPath(), "adp600-rfid-tag")
        File.WriteAllText(tagfile, "")
        Environment.SetEnvironmentVariable("ADP600_RFID_TAG", tagfile)
        Try
            ' The badge is paired in memory only. It is enough for this login and is not saved
            ' before the reload below.
            users.member(4).tagid = "0A1B2C3D4E"
            RunOnUi(Sub()
                        ' initialiseports opens the badge reader as power-up does. Without it, the
                        ' login would not see the badge.
                        initialiseports() ' the badge reader, as at power-up
                        results.Add(users.login("Login"))
                    End Sub,
                    Sub()
                        ' Waiting for the name entry means the badge is presented while the login
                        ' is asking, not before it started.
                        WaitForForm(Of frm_UIAlphaEntry)()
                        File.WriteAllText(tagfile, "0A1B2C3D4E")
                    End Sub)
        Finally
            ' The variable is cleared in Finally so later tests in this process do not read badges
            ' from the file.
            Environment.SetEnvironmentVariable("ADP600_RFID_TAG", Nothing)
        End Try
        Assert.False(results.Last())
        Assert.Equal(0, CInt(users.loggedin))
        users.loadfromdatabase()
        ' After a reload, active 0 and a non-empty lockedoutinfo show that the lockout was saved
        ' to the database, not only counted.
        Assert.Equal(0, CInt(users.member(4).active))
        Assert.NotEqual("", users.member(4).lockedoutinfo)

        ' Setup > Users > operator > Advanced: active again
        RunOnUi(Sub()
                    users.loginuser(classusers.special.maintenance)
                    ' userindex 4 opens the operator's own screen directly, without going through
                    ' the users list.
                    Dim f As New frmMenuSetupUsersUser With {.userindex = 4}
                    f.ShowDialog()
                    users.logoutuser()
                End Sub,
                Sub()
                    Touch(WaitForForm(Of frmMenuSetupUsersUser)(), "picMenu3")
                    Touch(WaitForForm(Of frmMenuSetupUsersUserAdvanced)(), "picMenu1")
                    ' picMenu1 on Advanced is the active setting, and list row 1 sets it active
                    ' again.
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList1")
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersUserAdvanced)(), "picQuit")
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersUser)(), "picQuit")
                End Sub)
        Dim ok As Boolean
        ' The login succeeds with the same PIN that was refused while locked out, so reactivating
        ' also cleared the refusal.
        RunOnUi(Sub() ok = users.login("Login"),
                Sub()
                    EnterText("operator")
                    EnterPin("0123")
                End Sub)
        Assert.True(ok)
        Assert.Equal("operator", users.loggedinuser().name)
    End Sub

    <Fact>
    Public Sub PinRulesRefuseADuplicateAMismatchAndAPasswordThatIsNotComplex()
        FreshUsers()
        ' protection low, PIN only: Setup > Users > operator > Change PIN
        RunOnUi(Sub()
                    ' No ProtectionLevel call is made, so the level left by FreshUsers applies,
                    ' which is low and PIN only.
                    users.loginuser(classusers.special.maintenance)
                    Dim f As New frmMenuSetupUsersUser With {.userindex = 4}
                    f.ShowDialog()
                    users.logoutuser()
                End Sub,
                Sub()
                    ' picMenu2 is Change PIN. The three rounds below are a PIN already held by
                    ' another user, a confirmation that differs, and finally a matching pair.
                    Touch(WaitForForm(Of frmMenuSetupUsersUser)(), "picMenu2")
                    EnterPin("355") ' the calibrator's
                    ' Only the refusal popup closes here. The PIN entry then opens again for a new
                    ' attempt.
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    EnterPin("777")
                    EnterPin("778") ' confirmation differs
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    EnterPin("777")
                    EnterPin("777")
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersUser)(), "picQuit")
                End Sub)
        users.loadfromdatabase()
        ' The operator now has 777, and the calibrator, member 3, still has 355. The refused
        ' duplicate therefore changed neither of them.
        Assert.Equal("777", users.member(4).pin)
        Assert.Equal("355", users.member(3).pin)

        ' protection cfr: no user has a password yet, so the login asks for one, which must be complex
        Dim ok As Boolean
        RunOnUi(Sub()
                    ' cfr is set in the same UI delegate right before login. The members are
                    ' re-initialised by ProtectionLevel, which is why nobody has a password yet.
                    ProtectionLevel(classusers.protectionlevels.cfr)
                    ok = users.login("Login")
                End Sub,
                Sub()
                    EnterText("administrator")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' no password set yet
                    EnterText("abcdefgh")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picQuit") ' not complex
                    EnterText("Abcd12#x")
                    ' The password is entered twice: once as the new password and once to confirm
                    ' it.
                    EnterText("Abcd12#x")
                End Sub)
        Assert.True(ok)
        Assert.Equal("administrator", users.loggedinuser().name)
        Assert.Equal(1L, syslog.count("username='administrator' AND text='User logged in.'")) ' the CFR audit
        users.logoutuser()
        ' The logout is also audited under the user's name, exactly once.
        Assert.Equal(1L, syslog.count("username='administrator' AND text='User logged out.'"))
        users.loadfromdatabase()
        ' Member 2 is the administrator. The password entered at the first cfr login is stored in
        ' the pin field.
        Assert.Equal("Abcd12#x", users.member(2).pin)
    End Sub

    <Fact>
    Public Sub ProtectionLevelChangeResetsTheUsersAndTheCustomSettingsApply()
        FreshUsers()
        RunOnUi(Sub()
                    ' bob12 is added before the level change, so the member list asserted at the
                    ' end shows that the reset removed him.
                    users.add(New classusers.classmember With {.name = "bob12", .actualname = "Bob Jones", .usertype = "operator", .pin = "456"})
                    users.loginuser(classusers.special.maintenance)
                    Dim f As New frmMenuSetupUsersSettings
                    f.ShowDialog()
                End Sub,
                Sub()
                    Touch(WaitForForm(Of frmMenuSetupUsersSettings)(), "picMenu0") ' protection level
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList3") ' high
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' users are reset
                    ' Choosing high and confirming the reset leads on to the custom settings
                    ' screen, where the preset values can be adjusted.
                    Dim custom As frmMenuSetupUsersSettingsCustom = WaitForForm(Of frmMenuSetupUsersSettingsCustom)()
                    ' The PIN length is changed to 6. This is what triggers the second reset
                    ' confirmed after Quit.
                    Touch(custom, "picMenu1") ' PIN length
                    EnterNumber("6")
                    Touch(custom, "picMenu3") ' change each ... days
                    EnterNumber("30")
                    Touch(custom, "picQuit")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' users are reset again
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersSettings)(), "picQuit")
                End Sub)
        users.loadfromdatabase()
        Assert.Equal(classusers.protectionlevels.high, users.protectionlevel)
        ' The selection type and the lockout limit of 5 come from the high preset. The PIN length
        ' of 6 and the 30-day maximum age come from the custom entries.
        Assert.Equal(classusers.selectiontypes.userpin, users.selectiontype)
        Assert.Equal(6, CInt(users.pinlength))
        Assert.Equal(30, users.maxage)
        Assert.Equal(5, CInt(users.userlockout))
        Assert.Equal(New String() {"unknown user", "engineer", "administrator", "calibrator", "operator"}, users.member.Select(Function(m) m.name).ToArray())
        ' After the second reset, the operator's PIN is the six-digit 000123, matching the PIN
        ' length of 6.
        Assert.Equal("000123", users.member(4).pin)
    End Sub

    <Fact>
    Public Sub UserTypeIsAddedWithItsRightsAndApprovalAndDeleted()
        FreshUsers()
        Dim added As classusers.classusertype = Nothing
        RunOnUi(Sub()
                    ' an earlier type was deleted, so the list's places no longer match the types' rows
                    users.addtype(New classusers.classusertype With {.name = "temp1"})
                    ' The types are appended after the presets, so temp1 becomes type 5 and temp2
                    ' type 6. removetype(5) removes temp1 and leaves temp2 as type 5.
                    users.addtype(New classusers.classusertype With {.name = "temp2"})
                    users.removetype(5)
                    users.loginuser(classusers.special.maintenance)
                    Dim f As New frmMenuSetupUsersSettings
                    f.ShowDialog()
                End Sub,
                Sub()
                    Dim settings As frmMenuSetupUsersSettings = WaitForForm(Of frmMenuSetupUsersSettings)()
                    ' picMenu1 on the settings screen opens the user types list, and picOptA adds
                    ' a type named by the text entry.
                    Touch(settings, "picMenu1") ' user types
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picOptA")
                    EnterText("qcstaff")
                    Dim rights As frmMenuSetupUsersRights = WaitForForm(Of frmMenuSetupUsersRights)()
                    ' Each right is set by opening its list and picking row 1. DATA and SETUP are
                    ' set here, and the rights assertion below expects exactly these two.
                    Touch(rights, "picMenu5") ' data
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList1")
                    Touch(rights, "picMenu6") ' setup
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList1")
                    PressAndClose(rights, "picQuit")
                    ' After the rights screen closes, the new type's own screen remains. picMenu2
                    ' there is the approval level.
                    Touch(WaitForForm(Of frmMenuSetupUsersSettingsUsertypes)(), "picMenu2") ' approval level
                    PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList1") ' reviewer
                    PressAndClose(WaitForForm(Of frmMenuSetupUsersSettingsUsertypes)(), "picQuit")
                    ' The new type is read from memory while the dialogs are still open, because
                    ' the type is deleted further on in this same delegate.
                    added = users.usertype.Last()
                    Assert.Equal("qcstaff", added.name)
                    Assert.Equal(classusers.enumrights.DATA Or classusers.enumrights.SETUP, added.rights)
                    Assert.Equal(classusers.enumapprovals.REVIEWER, added.approval)
                    ' the new type, fifth in the list, is deleted again
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picList4")
                    ' picMenu3 on the type's screen is Delete, and the popup confirms it.
                    Touch(WaitForForm(Of frmMenuSetupUsersSettingsUsertypes)(), "picMenu3")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picQuit")
                    PressAndClose(settings, "picQuit")
                End Sub)
        users.loadfromdatabase()
        ' Skip(2) starts at the administrator type. qcstaff is gone and temp2 remains, so the
        ' delete removed the row that was picked and not the one at the list's position.
        Assert.Equal(New String() {"administrator", "calibrator", "operator", "temp2"}, users.usertype.Skip(2).Select(Function(t) t.name).ToArray())
        ' Type 4, the operator, still has its preset rights, so the delete did not alter a
        ' neighbouring row either.
        Assert.Equal(classusers.enumrights.READ Or classusers.enumrights.CHANGEMETHOD Or classusers.enumrights.ZERO, users.usertype(4).rights)
    End Sub

    <Fact>
    Public Sub HiddenServiceMenuOpensOnTheKeyedAndTheHeldCode()
        FreshUsers()
        Dim opened As Integer = 0
        RunOnUi(Sub()
                    users.loginuser(classusers.special.maintenance)
                    Dim f As New frmMenu
                    f.ShowDialog()
                End Sub,
                Sub()
                    ' Rows(menu) is read before the code is typed, to compare with the menu after
                    ' the Service menu closes.
                    Dim menu As frmMenu = Screen(Of frmMenu)()
                    Dim own As String = Rows(menu)
                    ' The four digits are typed on the menu as keys, one after another. The
                    ' Service menu must open within 10 s.
                    Typed(menu, "9", "1", "2", "9")
                    PressAndClose(WaitForForm(Of frmMenuService)(10), "picQuit")
                    ' Back: the main menu shows its own rows again, not the Service menu's
                    WaitUntil(Function() Rows(menu) = own, 10, "the main menu's rows")
                    ' Each number is a menu item counted from 1. Item - 1 gives the control, so 2,
                    ' 5, 1 and 4 hold picMenu1, picMenu4, picMenu0 and picMenu3, each for 2500 ms.
                    For Each item As Integer In New Integer() {2, 5, 1, 4}
                        HoldItem(menu, "picMenu" & (item - 1), 2500)
                    Next
                    PressAndClose(WaitForForm(Of frmMenuService)(10), "picQuit")
                    ' Quitting the menu ends the first delegate's ShowDialog.
                    PressAndClose(menu, "picQuit")
                End Sub)
    End Sub

    <Fact>
    Public Sub BadgePairedInSetupLogsItsUserInWhoCannotOpenSetup()
        Const badge As String = "0A1B2C3D4E"
        Dim tagfile As String = Path.Combine(Path.GetTempPath(), "adp600-rfid-tag")
        File.WriteAllText(tagfile, "")
        ' The variable is set before FreshUsers and RunProgram, so the program opens the reader on
        ' the file from the start.
        Environment.SetEnvironmentVariable("ADP600_RFID_TAG", tagfile)
        Try
            FreshUsers()
            ' protection low (PIN only); the administrator's PIN is changed, so Menu asks for a login
            RunOnUi(Sub() users.changepin(classusers.special.maintenance),
                    Sub()
                        EnterPin("246")
                        EnterPin("246")
                    End Sub)
            ' RunProgram starts the whole program, which opens the setup wizard again. That is
            ' passed before the main display appears.
            RunProgram(Sub()
                           Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                           PressAndClose(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                           Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                           ' the administrator pairs the operator's badge: Menu > Setup > Users > operator > Advanced > Pair
                           Press(main, "picButMenu")
                           EnterPin("246")
                           ' picMenu2 on the menu is Setup, picMenu2 on Setup is Users, row 2 is
                           ' the operator, and picMenu3 on the user's screen is Advanced.
                           Touch(WaitForForm(Of frmMenu)(), "picMenu2")
                           Touch(WaitForForm(Of frmMenuSetup)(), "picMenu2")
                           PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picList2")
                           Touch(WaitForForm(Of frmMenuSetupUsersUser)(), "picMenu3")
                           Dim advanced As frmMenuSetupUsersUserAdvanced = WaitForForm(Of frmMenuSetupUsersUserAdvanced)()
                           ' Pair quit with no badge at the reader: a badge presented afterwards pairs nobody
                           Touch(advanced, "picMenu2")
                           PressAndClose(WaitForForm(Of frmMenuSetupUsersUserPairRFID)(), "picQuit")
                           File.WriteAllText(tagfile, badge)
                           ' The 2 s wait gives the reader time to see the badge. An empty tagid
                           ' then shows that no pairing was still pending.
                           Thread.Sleep(2000)
                           Assert.Equal("", users.member(4).tagid)
                           ' The file is emptied before the second Pair, so the badge shows up
                           ' only once the pairing screen is waiting for it.
                           File.WriteAllText(tagfile, "")
                           Touch(advanced, "picMenu2")
                           WaitForForm(Of frmMenuSetupUsersUserPairRFID)()
                           File.WriteAllText(tagfile, badge)
                           PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picQuit") ' paired
                           File.WriteAllText(tagfile, "") ' the badge is taken away
                           PressAndClose(WaitForForm(Of frmMenuSetupUsersUserAdvanced)(), "picQuit")
                           PressAndClose(WaitForForm(Of frmMenuSetupUsersUser)(), "picQuit")
                           PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picQuit")
                           PressAndClose(WaitForForm(Of frmMenuSetup)(), "picQuit")
                           PressAndClose(WaitForForm(Of frmMenu)(), "picQuit")
                           ' The badge is checked only after all the screens have closed, so the
                           ' pairing is still in place after every Quit.
                           Assert.Equal(badge, users.member(4).tagid)
                           ' the administrator stays logged in (keep logged in) until the header is touched
                           Assert.Equal("administrator", users.loggedinuser().name)
                           Touch(main, "picHeader")
                           ' Touching the header logs the administrator out. The wait allows up to
                           ' 10 s for loggedin to reach 0.
                           WaitUntil(Function() users.loggedin = 0, 10, "the logout")

                           ' the operator presents the badge at the login: logged in without a PIN
                           Press(main, "picButMenu")
                           ' The badge is written only once the PIN entry is showing, so the login
                           ' sees it while waiting. The menu opening shows no PIN was needed.
                           WaitForForm(Of frm_UIPasswordEntry)()
                           File.WriteAllText(tagfile, badge)
                           Dim menu As frmMenu = WaitForForm(Of frmMenu)()
                           Assert.Equal("operator", users.loggedinuser().name)
                           ' without the setup right the Setup item does not open
                           Touch(menu, "picMenu2")
                           ' After 1.5 s, the Setup screen must still not be visible, because the
                           ' operator's type lacks the setup right.
                           Thread.Sleep(1500)
                           Assert.DoesNotContain(OpenForms(), Function(f) TypeOf f Is frmMenuSetup AndAlso f.Visible)
                           PressAndClose(menu, "picQuit")
                           ' As in the power-up test, a 2500 ms hold on the menu button asks to
                           ' power off, and option 0 confirms. This ends RunProgram.
                           Hold(main, "picButMenu", 2500)
                           Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       End Sub)
        Finally
            Environment.SetEnvironmentVariable("ADP600_RFID_TAG", Nothing)
        End Try
        ' the engineer's paired badge stays through the loads at each start
        users.member(1).tagid = "1F2E3D4C5B"
        users.member(1).save()
        users.loadfromdatabase()
        ' The second load shows that a load does not clear a tag set by an earlier one.
        users.loadfromdatabase()
        Assert.Equal("1F2E3D4C5B", users.member(1).tagid)
    End Sub

    <Fact>
    Public Sub ExpiredPinMustBeChangedToANewOneAndTheLastUserIsOfferedForAWhile()
        FreshUsers()
        Dim results As New List(Of Boolean)
        RunOnUi(Sub()
                    ProtectionLevel(classusers.protectionlevels.high) ' PIN max age 120 days, remember last user 10 min
                    ' 200 days ago is past the 120-day maximum, so the operator's PIN counts as
                    ' expired at the next login.
                    users.member(4).lastpinchange = Now.AddDays(-200)
                    users.member(4).save()
                    ' Two logins run back to back. The first is answered with the old PIN as the
                    ' new one and fails; the second is answered with a new PIN and succeeds.
                    For attempt As Integer = 1 To 2
                        results.Add(users.login("Login"))
                    Next
                End Sub,
                Sub()
                    ' the old PIN again is refused, and so is the login
                    EnterText("operator")
                    EnterPin("0123")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' expired
                    ' The expired PIN must be replaced: 0123 is entered as the new PIN and its
                    ' confirmation. It is refused as used before, and the first login returns
                    ' False.
                    EnterPin("0123")
                    EnterPin("0123")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' used before
                    ' a new one lets the user in
                    EnterText("operator")
                    EnterPin("0123")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    EnterPin("5678")
                    EnterPin("5678")
                End Sub)
        Assert.Equal(New Boolean() {False, True}, results.ToArray())
        Assert.Equal("operator", users.loggedinuser().name)
        users.loadfromdatabase()
        Assert.Equal("5678", users.member(4).pin)
        ' The replaced PIN moves into prevpins, index 0 first. That list is what refuses 0123 if
        ' it is offered again later.
        Assert.Equal("0123", users.member(4).prevpins(0))
        ' lastpinchange is reset to the time of the change, so the new PIN counts as fresh.
        Assert.True(users.member(4).lastpinchange > Now.AddMinutes(-5))

        ' the next login offers the user who logged out last, but not an hour later
        users.logoutuser()
        Dim offered As New List(Of String)
        Dim ok As Boolean
        RunOnUi(Sub() ok = users.login("Login"),
                Sub()
                    Dim entry As frm_UIAlphaEntry = WaitForForm(Of frm_UIAlphaEntry)()
                    ' The text already in the name entry when it opens is the offered user, and it
                    ' is recorded for the assertion at the end.
                    offered.Add(Ctl(entry, "txtValue").Text)
                    ' Selecting the offered name without typing leads straight to the PIN entry.
                    PressAndClose(entry, "picSelect")
                    EnterPin("5678")
                End Sub)
        Assert.True(ok)
        Assert.Equal("operator", users.loggedinuser().name)
        users.logoutuser()
        ' The last login is moved back 65 minutes, past the 10-minute window of the high preset,
        ' so the next name entry must open empty.
        users.timeloggedin = Now.AddMinutes(-65)
        RunOnUi(Sub() ok = users.login("Login"),
                Sub()
                    Dim entry As frm_UIAlphaEntry = WaitForForm(Of frm_UIAlphaEntry)()
                    offered.Add(Ctl(entry, "txtValue").Text)
                    ' Quitting the name entry ends the login with False.
                    PressAndClose(entry, "picQuit")
                End Sub)
        Assert.False(ok)
        Assert.Equal(New String() {"operator", ""}, offered.ToArray())
    End Sub

    <Fact>
    Public Sub MainMenuLeftIdleReturnsByItself()
        FreshUsers()
        Dim result As DialogResult
        RunOnUi(Sub()
                    users.loginuser(classusers.special.maintenance)
                    ' keeploggedin is in seconds. At 2 the menu should leave by itself well within
                    ' the 20 s wait below.
                    users.keeploggedin = 2 ' seconds
                    Dim f As New frmMenu
                    result = f.ShowDialog()
                End Sub,
                Sub()
                    Dim menu As frmMenu = WaitForForm(Of frmMenu)()
                    WaitUntil(Function() menu.IsDisposed OrElse Not menu.Visible, 20, "the menu's idle exit")
                End Sub)
        ' The idle exit ends the menu with OK. It also sets the idleexit flag in
        ' menus.quittomeasurementdisplay, which the next line checks.
        Assert.Equal(DialogResult.OK, result)
        Assert.NotEqual(0, CInt(menus.quittomeasurementdisplay And classmenu.enumquittomeasdisplay.idleexit))
    End Sub

    <Fact>
    Public Sub NewUserAtHighProtectionIsReviewedThenRenamedAndItsInfoShown()
        FreshUsers()
        RunOnUi(Sub()
                    ProtectionLevel(classusers.protectionlevels.high)
                    users.loginuser(classusers.special.maintenance)
                    Call New frmMenuSetup().listUsers()
                End Sub,
                Sub()
                    ' The same new user is entered twice. The review answered No keeps carol1 out
                    ' of the list, and only the second, answered Yes, creates it.
                    For Each answer As String In New String() {"picNo", "picYes"}
                        PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picOptA")
                        EnterText("carol1")
                        EnterText("Carol Jones")
                        EnterPin("2468")
                        EnterPin("2468")
                        PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList2") ' operator
                        PressAndClose(WaitForForm(Of frmMenuSetupUsersCFRReview)(), answer)
                    Next
                    ' the new user's screen: a name taken by another is refused, a free one taken
                    Dim user As frmMenuSetupUsersUser = WaitForForm(Of frmMenuSetupUsersUser)()
                    Touch(user, "picMenu0")
                    EnterText("operator")
                    ' The popup refuses operator because another member already has that name, and
                    ' the name entry is touched again.
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    Touch(user, "picMenu0")
                    EnterText("carol2")
                    ' Advanced > User info
                    Touch(user, "picMenu3")
                    Dim advanced As frmMenuSetupUsersUserAdvanced = WaitForForm(Of frmMenuSetupUsersUserAdvanced)()
                    Touch(advanced, "picMenu3")
                    Dim info As frmMenuSetupUsersUserInfo = WaitForForm(Of frmMenuSetupUsersUserInfo)()
                    ' Refresh runs on the form's own thread through OnUi, because the test thread
                    ' may not touch the form's controls.
                    OnUi(info, Sub() info.Refresh())
                    PressAndClose(info, "picQuit")
                    PressAndClose(advanced, "picQuit")
                    PressAndClose(user, "picQuit")
                    PressAndClose(WaitForForm(Of frm_UIListOptDialog)(), "picQuit")
                End Sub)
        users.loadfromdatabase()
        ' A single new member, carol2, at index 5 shows that the refused review created nothing
        ' and the rename replaced the name instead of adding a user.
        Assert.Equal(New String() {"unknown user", "engineer", "administrator", "calibrator", "operator", "carol2"}, users.member.Select(Function(m) m.name).ToArray())
        Assert.Equal("Carol Jones", users.member(5).actualname)
        Assert.Equal("2468", users.member(5).pin)
        ' The audit names the user by the name at creation, carol1, and then logs the rename once.
        Assert.Equal(1L, syslog.count("text='User carol1 created.'"))
        Assert.Equal(1L, syslog.count("text='User carol1 renamed to carol2.'"))
    End Sub

    <Fact>
    Public Sub UserListAndUserTypeListArePrintedToPdf()
        FreshUsers()
        Dim folder As String = "/SDMemory/ADP600/User/PDFs"
        RunOnUi(Sub()
                    ProtectionLevel(classusers.protectionlevels.med)
                    ' The extra type with the REVIEWER approval must show up in the type list
                    ' along with the word reviewer.
                    users.addtype(New classusers.classusertype With {.name = "qcstaff", .rights = classusers.enumrights.DATA, .approval = classusers.enumapprovals.REVIEWER})
                    config.record.mode = 1
                    config.record.printer = 3 ' PDF
                    users.userlockout = 3
                    ' The failed logins equal userlockout (3), which is what marks the operator as
                    ' locked out in the list's last column.
                    users.member(4).failedlogin = 3 ' the operator is locked out
                    users.loginuser(classusers.special.maintenance)
                    Dim f As New frmMenuSetupUsersSettings
                    f.ShowDialog()
                End Sub,
                Sub()
                    Dim settings As frmMenuSetupUsersSettings = WaitForForm(Of frmMenuSetupUsersSettings)()
                    ' picMenu2 prints the user list and picMenu3 the user type list. Each is
                    ' followed by a popup that is confirmed.
                    Touch(settings, "picMenu2")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    Touch(settings, "picMenu3")
                    PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    PressAndClose(settings, "picQuit")
                End Sub)
        ' Single requires exactly one user list PDF anywhere under the folder, so a second file
        ' would also fail the test.
        Dim userlist As String = PdfText(Directory.GetFiles(folder, "*_UserList.pdf", SearchOption.AllDirectories).Single())
        For Each value As String In New String() {"administrator", "Calibrator", "operator", "****"}
            Assert.Contains(value, userlist)
        Next
        ' the last column, Locked Out: the operator alone
        Dim lockedout As Func(Of String, String) = Function(user) userlist.Split(ControlChars.Lf).Single(Function(l) l.Contains(" " & user & " ")).TrimEnd().Split(" "c).Last()
        Assert.Equal({"no", "no", "yes"}, {lockedout("administrator"), lockedout("calibrator"), lockedout("operator")})
        Dim typelist As String = PdfText(Directory.GetFiles(folder, "*_UserTypeList.pdf", SearchOption.AllDirectories).Single())
        For Each value As String In New String() {"administrator", "calibrator", "operator", "qcstaff", "reviewer"}
            Assert.Contains(value, typelist)
        Next
        ' The LIKE patterns ignore the file name and the MD5 value, but each list's creation must
        ' be logged exactly once.
        Assert.Equal(1L, syslog.count("text LIKE 'User List created (File %, MD5 %'"))
        Assert.Equal(1L, syslog.count("text LIKE 'User Type List created (File %, MD5 %'"))
    End Sub

    <Fact>
    Public Sub CustomSettingsSwitchToNetworkAuthorisationOnlyOnceTheServerAnswersAndVerifiesTheNewAdministrator()
        FreshUsers()
        TCPServerStop() ' the instrument's own server on port 23 is not wanted here
        ' nua stays Nothing during the first pass, so no server answers the first connection test.
        Dim nua As Authenticator = Nothing
        Try
            RunOnUi(Sub()
                        ProtectionLevel(classusers.protectionlevels.med)
                        ' The server address is set to loopback and saved before the settings
                        ' screen opens. That is where the Authenticator started below listens.
                        users.netauthserverip = Net.IPAddress.Loopback
                        users.savesettingtodatabase()
                        users.loginuser(classusers.special.maintenance)
                        Dim f As New frmMenuSetupUsersSettings
                        f.ShowDialog()
                    End Sub,
                    Sub()
                        Dim settings As frmMenuSetupUsersSettings = WaitForForm(Of frmMenuSetupUsersSettings)()
                        Touch(settings, "picMenu0") ' protection level: medium again, to its custom settings
                        ' Row 2 is medium. Picking it again opens its custom settings, as in test
                        ' 4.
                        PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList2")
                        Dim custom As frmMenuSetupUsersSettingsCustom = WaitForForm(Of frmMenuSetupUsersSettingsCustom)()
                        For Each server As Boolean In New Boolean() {False, True}
                            Touch(custom, "picMenu0") ' selection
                            PressAndClose(WaitForForm(Of frm_UIListDialog)(), "picList4") ' network authorisation
                            Touch(custom, "picMenu5") ' shared password
                            EnterText("labsecret")
                            If server Then
                                Touch(custom, "picMenu1") ' keep logged in
                                EnterNumber("120")
                                Touch(custom, "picMenu2") ' remember last user
                                EnterNumber("15")
                                ' The Authenticator uses the same shared password that was just
                                ' entered, and it is created before Quit, so it answers the
                                ' connection test Quit starts.
                                nua = New Authenticator("labsecret")
                            End If
                            Touch(custom, "picQuit") ' the connection test
                            If Not server Then
                                ' nobody answers: the settings stay as they were
                                PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                                ' After the failed test, the selection goes back to userpin, the
                                ' medium preset, and the wait confirms that before the second
                                ' pass.
                                WaitUntil(Function() users.selectiontype = classusers.selectiontypes.userpin, 10, "the settings put back")
                            End If
                        Next
                        PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' the server answered: save
                        PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' users are reset
                        ' The reset is followed by the entry of an administrator known to the
                        ' server: login name, actual name, then password. The server must verify
                        ' them.
                        PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' an administrator known to the server
                        EnterText("joebloggs")
                        EnterText("Joe Bloggs")
                        EnterText("password")
                        PressAndClose(WaitForForm(Of frm_UIPopupMessage)(), "picOption0") ' verified
                        PressAndClose(settings, "picQuit")
                    End Sub)
        Finally
            ' The Authenticator is disposed in Finally, so it is not left running if a step above
            ' throws.
            If nua IsNot Nothing Then nua.Dispose()
        End Try
        users.loadfromdatabase()
        Assert.Equal(classusers.selectiontypes.networkauthorisation, users.selectiontype)
        Assert.Equal("labsecret", users.netauthsharedpass)
        Assert.Equal("127.0.0.1", users.netauthserverip.ToString())
        ' keeploggedin 120 and rememberlastuser 15 come from the second pass, so the second pass's
        ' values were kept.
        Assert.Equal(120, users.keeploggedin)
        Assert.Equal(15, users.rememberlastuser)
        Dim admin As classusers.classmember = users.member(users.findname("joebloggs"))
        ' The administrator entered at the reset is now a member with the administrator type.
        Assert.Equal("administrator", admin.usertype)
        Assert.Equal(1L, syslog.count("text='User network authentication password changed.'"))
        ' The text is matched exactly, including the two spaces after the first sentence.
        Assert.Equal(1L, syslog.count("text='Pin length changed.  Users reset.'"))
    End Sub

    ' ---- helpers: the user's hand on the login and entry dialogs

    ''' <summary>A loaded instrument with nobody logged in, as at power-up (earlier tests of this process may have left a login).</summary>
    Private Sub FreshUsers()
        ' LoadedInstrument prepares the instrument. The logout then clears any login that an
        ' earlier test in this process may have left.
        LoadedInstrument()
        users.logoutuser()
    End Sub

    ''' <summary>Sets the protection level as Users > Settings does once its reset is confirmed.</summary>
    Private Sub ProtectionLevel(ByVal level As classusers.protectionlevels)
        ' The order matters. The level selects the presets, setpresetprotectionlevel applies them,
        ' initialisemembers resets the users under them, and the save lets a later
        ' loadfromdatabase read them back.
        users.protectionlevel = level
        users.setpresetprotectionlevel()
        users.initialisemembers()
        users.savesettingtodatabase()
    End Sub

    ''' <summary>Types on the text entry dialog's keyboard and presses Select.</summary>
    Private Sub EnterText(ByVal text As String)
        Dim f As frm_UIAlphaEntry = WaitForForm(Of frm_UIAlphaEntry)()
        Dim box As Control = Ctl(f, "txtValue")
        ' All keys are sent inside one Invoke on the form's thread, because the protected handlers
        ' change its controls.
        f.Invoke(Sub()
                     For Each ch As Char In text
                         ' the form previews the key (a first key clears the text offered), then the box takes the character
                         GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {New KeyEventArgs(CType(AscW(Char.ToUpper(ch)), Keys))})
                         ' OnKeyPress on the text box then adds the character in its original
                         ' case.
                         GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, New Object() {New KeyPressEventArgs(ch)})
                     Next
                 End Sub)
        PressAndClose(f, "picSelect")
    End Sub

    ''' <summary>Keys the digits on the PIN pad and presses Select.</summary>
    Private Sub EnterPin(ByVal pin As String)
        Dim f As frm_UIPasswordEntry = WaitForForm(Of frm_UIPasswordEntry)()
        For Each ch As Char In pin
            ' Only digits are expected. For example, '7' gives 55 - 48 = 7, and Keys.D0 + 7 is
            ' Keys.D7.
            Key(f, Keys.D0 + (AscW(ch) - AscW("0"c)))
        Next
        PressAndClose(f, "picSelect")
    End Sub

    ''' <summary>Keys the number on the on-screen number pad and presses Select.</summary>
    Private Sub EnterNumber(ByVal number As String)
        Dim f As frm_UINumericEntry = WaitForForm(Of frm_UINumericEntry)()
        For Each ch As Char In number
            ' The number pad's picNum controls are matched by their Tag, not by their names. For
            ' example, "30" touches the button tagged 3 and then the one tagged 0. First throws if
            ' no button has that digit.
            Touch(f, f.Controls.Cast(Of Control)().First(Function(c) c.Name.StartsWith("picNum") AndAlso CStr(c.Tag) = ch).Name)
        Next
        PressAndClose(f, "picSelect")
    End Sub

    ''' <summary>Presses the control and waits until its dialog has closed.</summary>
    Private Sub PressAndClose(ByVal f As Form, ByVal name As String)
        Dim closed As New ManualResetEvent(False)
        ' The handler is added before the touch, so a dialog that closes at once on the press is
        ' not missed.
        Dim handler As FormClosedEventHandler = Sub(s, e) closed.Set()
        AddHandler f.FormClosed, handler
        Touch(f, name)
        ' Up to 10 s is allowed. The handler is removed before a timeout is raised, so the event
        ' no longer refers to this ManualResetEvent.
        Dim done As Boolean = closed.WaitOne(10000)
        RemoveHandler f.FormClosed, handler
        If Not done Then Throw New TimeoutException(f.Name & " did not close on " & name)
    End Sub

    ''' <summary>
    ''' Gives the form's control of that name its Name where the form made it in code without one (the menu
    ''' screens' picture boxes), so that the harness's Press and Hold find it.
    ''' </summary>
    Private Sub Named(ByVal f As Form, ByVal name As String)
        ' Find searches nested controls too. A control that already has this name is left as it
        ' is.
        If f.Controls.Find(name, True).Any() Then Return
        ' Otherwise the control is read from the form's property of that name, public or not,
        ' through reflection.
        Dim c As Control = CType(f.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(f, Nothing), Control)
        ' The name is set through Invoke, on the form's own thread.
        f.Invoke(Sub() c.Name = name)
    End Sub

    ''' <summary>A touch on the form's control of that name (the harness's Press).</summary>
    Private Sub Touch(ByVal f As Form, ByVal name As String)
        Named(f, name)
        ' Named comes first, so Press can find controls that the form created without a name.
        Press(f, name)
    End Sub

    ''' <summary>A touch held on the menu item (the harness's Hold).</summary>
    Private Sub HoldItem(ByVal f As Form, ByVal name As String, ByVal milliseconds As Integer)
        Named(f, name)
        ' As in Touch, Named makes the menu item findable before Hold.
        Hold(f, name, milliseconds)
    End Sub

End Class
