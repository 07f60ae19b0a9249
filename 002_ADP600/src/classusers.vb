Imports System.Text
Imports System.Net

''' <summary>
''' Keeps the instrument's user accounts, user types and login policy, reads and writes them in the
''' config database's users, usertypes and config tables, and runs the login and PIN-change dialogs.
''' Many methods work through the shared `users` object rather than Me. So they read and change that
''' object's lists and settings whichever instance they are called on.
''' </summary>
Public Class classusers

    '
    ' Users
    '

    Public usertype As New List(Of classusertype)
    ''' <summary>
    ''' Member list in database order. initialisemembers fixes the first five positions: 0 unknown
    ''' user, 1 engineer, 2 administrator, 3 calibrator, 4 operator. Code in this class depends on
    ''' those positions: find and findname skip 3, login exempts indices below 2 from PIN expiry,
    ''' changepin treats 2 specially, and loadfromdatabase rebuilds rows 0 and 1 from constants.
    ''' </summary>
    Public member As New List(Of classmember)
    ''' <summary>
    ''' Chosen preset. setpresetprotectionlevel turns it into the individual policy fields below,
    ''' and createnewuser and enterpin also compare it directly with cfr and high.
    ''' </summary>
    Public protectionlevel As protectionlevels
    ''' <summary>
    ''' pinonly means the PIN alone identifies the user, through find. Higher values ask for a user
    ''' name first. Values up to userpin use the numeric PIN pad; higher values use the alphanumeric
    ''' entry dialog.
    ''' </summary>
    Public selectiontype As selectiontypes
    ''' <summary>
    ''' Digits in a PIN, or the minimum password length in the password modes. createpin pads to it,
    ''' disablingpin builds a string of this many zeros, and enterpin and ispasswordcomplex reject
    ''' shorter entries.
    ''' </summary>
    Public pinlength As Byte
    ''' <summary>
    ''' Days a PIN stays valid before login forces a change, measured with TimeSpan.Days against
    ''' lastpinchange. 0 turns expiry off.
    ''' </summary>
    Public maxage As Integer
    ''' <summary>
    ''' Minutes after the last login or logout during which the login name prompt is prefilled with
    ''' the previous user's name. 0 turns this off.
    ''' </summary>
    Public rememberlastuser As Integer
    ''' <summary>
    ''' How many of the newest prevpins entries changepin checks a new PIN against, plus the current
    ''' PIN. 0 allows any reuse.
    ''' </summary>
    Public prohibitrecycling As Byte
    ''' <summary>
    ''' Count of consecutive failed logins at which login deactivates a member. find and findtagid
    ''' still return members at or over this count, so they get the locked-out message instead of
    ''' being treated as unknown. 0 disables lockout.
    ''' </summary>
    Public userlockout As Byte
    Public fastchange As Byte  '* change of departmental PIN does not require confirmation or enter current PIN
    Public pinresetonly As Byte
    ''' <summary>
    ''' Set to 30 or 0 by the presets. It is forced to 0 whenever the administrator's PIN equals
    ''' disablingpin, and changepin restores it to 30 when the administrator leaves that PIN.
    ''' </summary>
    Public keeploggedin As Integer
    Public showloggeduser As Byte = 1
    ''' <summary>
    ''' Index into member of the current user. 0 is the unknown-user entry and means nobody is
    ''' logged in, which is why logoutuser and loginuser test for 0.
    ''' </summary>
    Public loggedin As Byte
    ''' <summary>
    ''' Index of the user who logged in or out most recently. login uses it for the rememberlastuser
    ''' prefill, and remove shifts it when an earlier member is deleted.
    ''' </summary>
    Public lastloggedin As Byte
    ''' <summary>
    ''' Stamped by loginuser and logoutuser, then compared with rememberlastuser minutes at the next
    ''' login.
    ''' </summary>
    Public timeloggedin As DateTime
    ''' <summary>
    ''' Cleared at the start of every login. findtagid sets it when one of its built-in tag ids
    ''' matches while the engineer row has no tag of its own.
    ''' </summary>
    Public factoryengineerloggedin As Boolean = False
    ''' <summary>
    ''' Network-authentication defaults. initialise writes these same three values back, and
    ''' savesettingtodatabase stores them as quoted strings.
    ''' </summary>
    Public netauthserverip As IPAddress = New IPAddress(New Byte() {192, 168, 1, 192})
    Public netauthserverdomain As String = "LDAP://global"
    Public netauthsharedpass As String = "password"

    ''' <summary>
    ''' Ordered from weakest to strongest. createnewuser relies on this with `&lt; cfr` and `&gt;=
    ''' high`, and the values are saved to and loaded from the database as a byte.
    ''' </summary>
    Public Enum protectionlevels As Byte
        basic = 0
        low = 1
        med = 2
        high = 3
        cfr = 4
    End Enum

    ''' <summary>
    ''' Numeric order matters. enterpin and changepin use `&lt;= userpin` to choose the PIN pad, and
    ''' login uses `&gt; 0` to decide whether to ask for a user name.
    ''' </summary>
    Public Enum selectiontypes As Byte
        pinonly = 0
        userpin = 1
        userpassword = 2
        usercomplexpassword = 3
        networkauthorisation = 4
        ' The names the user settings compare with: PIN schemes lie up to pinandmachinecode, passwords from measurementusers on
        pinandmachinecode = userpin : measurementusers = userpassword
    End Enum

    ''' <summary>
    ''' Factory reset of users and policy. The order is needed: the preset must be in place before
    ''' initialisemembers, because createpin reads pinlength and selectiontype and the calibrator's
    ''' active flag depends on protectionlevel. Members and types are then rebuilt, the current user
    ''' is logged out and the settings are saved.
    ''' </summary>
    Public Sub initialise()
        netauthserverdomain = "LDAP://global"
        netauthserverip = New IPAddress(New Byte() {192, 168, 1, 192})
        netauthsharedpass = "password"
        protectionlevel = protectionlevels.low
        ' With the low preset, pinlength becomes 3 and selectiontype pinonly. createpin("000")
        ' below therefore gives "000", and the other defaults get "355" and "123".
        setpresetprotectionlevel()
        initialisemembers()
        initialiseusertypes()
        users.logoutuser()
        users.savesettingtodatabase()
    End Sub

    ''' <summary>
    ''' Rebuilds the five fixed members in the order other code indexes them. removeall first
    ''' empties both the list and the users table, so add gives them i values counting up from max+1
    ''' of an empty table.
    ''' </summary>
    Public Sub initialisemembers()

        Dim tmpclassmember As classmember

        ' First member is dummy "unknown user"
        removeall()
        tmpclassmember = New classmember
        tmpclassmember.name = "unknown user"
        tmpclassmember.actualname = "Unknown user"
        tmpclassmember.usertype = "none"
        tmpclassmember.pin = ""
        add(tmpclassmember)

        ' Second member is the factory engineer
        tmpclassmember = New classmember
        tmpclassmember.name = "engineer"
        tmpclassmember.actualname = "Engineer"
        tmpclassmember.usertype = "engineer"
        tmpclassmember.pin = "<engineer-pin>"
        add(tmpclassmember)

        ' Third member administrator
        tmpclassmember = New classmember
        tmpclassmember.name = "administrator"
        tmpclassmember.actualname = "Administrator"
        tmpclassmember.usertype = "administrator"
        ' With pinlength 3 this is "000", the same string disablingpin returns.
        ' setpresetprotectionlevel and changepin then treat the administrator as holding the
        ' disabling PIN. Under the cfr preset createpin returns "", so login sends the user
        ' straight to changepin.
        tmpclassmember.pin = createpin("000")
        add(tmpclassmember)
        ' The administrator is always passed to NTLMSetUserInfo here. add only makes that call for
        ' active members whose type carries the DATA right.
        NTLMSetUserInfo("administrator", tmpclassmember.pin)

        ' Fourth member is the instrument calibrator
        tmpclassmember = New classmember
        tmpclassmember.name = "calibrator"
        tmpclassmember.actualname = "Calibrator"
        tmpclassmember.pin = createpin("355")
        tmpclassmember.usertype = "calibrator"
        ' Unlike the operator, the calibrator is also inactive under the basic preset. Inactive
        ' members are skipped by the name search in login.
        If protectionlevel = protectionlevels.cfr Or protectionlevel = protectionlevels.basic Then tmpclassmember.active = 0 ' inactive under cfr
        add(tmpclassmember)

        ' Fifth member is instrument operator
        tmpclassmember = New classmember
        tmpclassmember.name = "operator"
        tmpclassmember.actualname = "Operator"
        tmpclassmember.pin = createpin("123")
        tmpclassmember.usertype = "operator"
        If protectionlevel = protectionlevels.cfr Then tmpclassmember.active = 0 ' inactive under cfr
        add(tmpclassmember)


        '****NTLM CODE****
        refreshftpservice()

    End Sub

    ''' <summary>
    ''' Starts at index 2, so the unknown user and the engineer keep their PINs. A blank PIN makes
    ''' the next login of that user go through the blank-PIN branch of login, which forces changepin
    ''' (except under network authorisation).
    ''' </summary>
    Public Sub resetallpins()

        Dim i As Integer

        For i = 2 To member.Count - 1
            member(i).pin = ""
            member(i).save()
        Next

    End Sub

    ''' <summary>
    ''' Left-pads a three-digit default with zeros up to pinlength. For example, pinlength 4 and
    ''' "123" give "0123". In complex-password mode it returns "" so the user must set a password at
    ''' first login. A pinlength below 3 gives a negative count, and New String then throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function createpin(ByVal pin3digits As String) As String
        If selectiontype = selectiontypes.usercomplexpassword Then ' single password mode
            Return ""
        Else
            Return New String("0"c, pinlength - 3) + pin3digits
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the default types whose names match the usertype strings given to members in
    ''' initialisemembers. classmember.rights and returnApprovalLevel look types up by those names.
    ''' Positions 0 and 1 matter to loadfromdatabase and selectusertype, which treat them as
    ''' built-ins.
    ''' </summary>
    Public Sub initialiseusertypes()

        Dim usertype As classusertype

        ' Noone
        removeallusertypes()
        usertype = New classusertype
        usertype.name = "none"
        usertype.rights = enumrights.NONE
        usertype.approval = enumapprovals.NONE
        addtype(usertype)

        ' Engineer
        usertype = New classusertype
        usertype.name = "engineer"
        usertype.rights = enumrights.ALL
        usertype.approval = enumapprovals.NONE
        addtype(usertype)

        ' Administrator
        usertype = New classusertype
        usertype.name = "administrator"
        usertype.rights = enumrights.ALL
        usertype.approval = enumapprovals.APPROVER
        addtype(usertype)

        ' calibrator
        usertype = New classusertype
        usertype.name = "calibrator"
        ' 255 Xor (64 Or 128) = 255 Xor 192 = 63, which is every right except SETUP and
        ' MAINTENANCE.
        usertype.rights = enumrights.ALL Xor (enumrights.SETUP Or enumrights.MAINTENANCE)
        usertype.approval = enumapprovals.REVIEWER
        addtype(usertype)

        ' Operator
        usertype = New classusertype
        usertype.name = "operator"
        ' 1 Or 2 Or 8 = 11: read access, changing method values, and zeroing.
        usertype.rights = enumrights.READ Or (enumrights.CHANGEMETHOD Or enumrights.ZERO)
        usertype.approval = enumapprovals.SUBMITTER
        addtype(usertype)

    End Sub

    ''' <summary>
    ''' Copies the ten policy fields that settingsdifferent compares. The network-authentication
    ''' fields and the member and type lists are not copied; copyprotectionsettings also handles the
    ''' network fields.
    ''' </summary>
    Public Sub copysettings(ByRef dest As classusers)
        dest.protectionlevel = protectionlevel
        dest.selectiontype = selectiontype
        dest.pinlength = pinlength
        dest.maxage = maxage
        dest.rememberlastuser = rememberlastuser
        dest.prohibitrecycling = prohibitrecycling
        dest.userlockout = userlockout
        dest.fastchange = fastchange
        dest.pinresetonly = pinresetonly
        dest.keeploggedin = keeploggedin
    End Sub

    ''' <summary>
    ''' Compares the same ten fields copysettings copies and reports whether any differs.
    ''' protectionlevel is included here but not in protectionsettingsdifferent.
    ''' </summary>
    Public Function settingsdifferent(ByRef comparedto As classusers) As Boolean
        Dim diff As Boolean = False
        If Me.protectionlevel <> comparedto.protectionlevel Then diff = True
        If Me.selectiontype <> comparedto.selectiontype Then diff = True
        If Me.pinlength <> comparedto.pinlength Then diff = True
        If Me.maxage <> comparedto.maxage Then diff = True
        If (Me.rememberlastuser <> comparedto.rememberlastuser) Then diff = True
        If Me.prohibitrecycling <> comparedto.prohibitrecycling Then diff = True
        If Me.userlockout <> comparedto.userlockout Then diff = True
        If Me.fastchange <> comparedto.fastchange Then diff = True
        If Me.pinresetonly <> comparedto.pinresetonly Then diff = True
        If Me.keeploggedin <> comparedto.keeploggedin Then diff = True
        Return diff
    End Function

    ''' <summary>
    ''' Runs one login attempt and returns whether it succeeded. First it gets a user name or RFID
    ''' tag (skipped in pinonly mode), then a PIN or password (skipped after a tag login or a
    ''' cancel). The PIN is checked locally, by network authentication, or against the cached
    ''' password. firstentry records progress: 1 once a user is identified, 3 once the PIN also
    ''' matches. Only 3 leads to loginuser; anything else counts as a failure.
    ''' </summary>
    Public Function login(ByVal title As String) As Boolean

        Dim pin As String
        Dim loggedinbytagid As Boolean
        Dim authorisedwith As String = ""
        Dim firstentry As Byte
        Dim cancelled As Byte
        Dim result As enumpasswordentryresult
        Dim authorised As Boolean
        Dim displaystr As String
        Dim test As System.TimeSpan
        Dim userindex As Byte
        Dim testusername As String = ""

        Dim passfound As Boolean
        Dim displaybuilder As StringBuilder
        Dim cachedpass As String
        Dim cachedauth As String

        ' Only findtagid sets this flag, so a stale value from an earlier attempt must not survive
        ' into this one.
        factoryengineerloggedin = False
        pin = ""
        ' Starts True and each failure path clears it. A tag login that finds an active,
        ' not-locked-out member returns True without any PIN.
        authorised = True
        firstentry = 0
        cancelled = 0

        '
        ' Login
        '


        If users.selectiontype > 0 Then

            ' Time since the last login or logout, used only to decide the name prefill below.
            test = Now.Subtract(users.timeloggedin)

            ' look for last user if within time
            If users.rememberlastuser > 0 And _
               test.TotalMinutes <= users.rememberlastuser And _
               users.lastloggedin <> 0 Then
                ' Example: rememberlastuser 10, last logout 7 minutes ago, lastloggedin 4 gives
                ' the operator's name prefilled. At 11 minutes, or with lastloggedin 0, the field
                ' starts blank.
                alphain.text = users.member(users.lastloggedin).name
            Else
                alphain.text = ""
            End If

            alphain.title = title
            alphain.caption = lang.names(160) + ":"
            ' Same 24-character limit createnewuser applies to names.
            alphain.maxtextlen = 24
            alphain.allowcase = False
            alphain.lcase = True

            ' Shows the link state on the prompt. White means the authenticator reports connected.
            ' White slashed means Ethernet is up but the server test failed. Grey slashed means
            ' there is no Ethernet link. waittotestconnection is called before status is read so
            ' the icon reflects a finished test.
            If users.selectiontype = selectiontypes.networkauthorisation Then
                If EthernetConnected() Then
                    userauthenticator.testconnection()
                    userauthenticator.waittotestconnection()
                    If userauthenticator.status = classUserAuthenticator.enumuserauthprogress.connected Then
                        alphain.shownetworkicon = classalphain.enumnetworkicon.white
                    Else
                        alphain.shownetworkicon = classalphain.enumnetworkicon.whiteslashed
                    End If
                Else
                    alphain.shownetworkicon = classalphain.enumnetworkicon.greyslashed
                End If
            End If

            ' Tag scanning is allowed only for this prompt and switched off straight after, so
            ' later uses of the shared alphain dialog do not accept tags.
            alphain.allowrfid = True ' allow user to scan tag
            alphain.showdialog()
            alphain.allowrfid = False
            alphain.shownetworkicon = classalphain.enumnetworkicon.none

            If alphain.action = classalphain.alphainaction.enter Then
                ' If user has entered or scanned tag ID
                testusername = alphain.text
                passfound = False

                ' The search starts at 1, so the unknown-user entry can never be picked by name.
                ' Inactive members, including locked-out ones, are skipped. A name that is not
                ' found leaves userindex equal to member.Count.
                userindex = 1

                loggedinbytagid = alphain.loggedinrfid

                ' scan for user name
                While userindex < users.member.Count And Not passfound
                    If testusername = users.member(userindex).name Then
                        If users.member(userindex).active Then
                            passfound = True
                        Else
                            userindex += 1
                        End If
                    Else
                        userindex += 1
                    End If
                End While

                ' A scanned tag logs the member in immediately with no PIN. It still honours the
                ' lockout count, and an unmatched name clears authorised.
                If alphain.loggedinrfid Then
                    If userindex < users.member.Count Then
                        If users.userlockout > 0 And users.member(userindex).failedlogin >= users.userlockout Then

                            msgpopup.showdialog(lang.dialogs(9), _
                                                lang.dialogsnext(195, 1), _
                                                lang.keyrefs(16), 2, _
                                                False, False, False, False, False, True)
                            ' Pushing userindex to Count makes the check below reset it to 0, the
                            ' unknown user.
                            userindex = users.member.Count
                            users.logoutuser()
                            authorised = False

                        Else

                            If users.member(userindex).active Then
                                users.loginuser(userindex, " (ID Tag used)")
                            End If
                        End If
                    Else
                        authorised = False
                    End If
                End If

                ' firstentry 1 marks an identified user. Otherwise index 0 is used, and its PIN
                ' never passes the userindex <> 0 checks further down.
                If userindex < users.member.Count Then
                    firstentry = 1
                Else
                    userindex = 0
                End If

            Else
                ' 255 marks a cancelled name prompt. The PIN stage is then skipped and the final
                ' ElseIf returns False.
                cancelled = 255
            End If

        Else
            '
            ' If not using user log in, just use pin only
            '

            firstentry = 1
            ' PIN-only mode has no name step, so the user is found from the PIN later by find.
            ' firstentry is already 1, and a matching PIN adds 2.
            userindex = 0


        End If

        If cancelled = 0 And Not loggedinbytagid Then

            ' A blank stored PIN, left by resetallpins or by createpin in complex mode, means the
            ' user must set one before logging in. When changepin succeeds, the new PIN is copied
            ' into pin so the equality check below passes. Network mode is excluded because the
            ' password is checked remotely.
            If userindex <> 0 And users.member(userindex).pin = "" And Not users.selectiontype = selectiontypes.networkauthorisation Then

                ' LOCKED OUT CODE
                ' If pin is blank
                displaybuilder = New StringBuilder
                displaybuilder.AppendFormat(lang.dialogs(147) + lang.dialogs(148), users.member(userindex).name)
                msgpopup.showdialog(lang.dialogs(9), _
                                    displaybuilder.ToString, _
                                    lang.keyrefs(16), 2, _
                                    False, False, False, False, False, True)
                ' The PIN pad may still allow tags from an earlier use, so tag input is switched
                ' off before changepin opens it.
                frm_UIPasswordEntry.allowrfid = False
                If changepin(userindex, False) Then
                    pin = users.member(userindex).pin
                    result = enumpasswordentryresult.ENTER
                Else
                    result = enumpasswordentryresult.QUIT
                End If
            Else
                ' otherwise ask for pin
                'do not allow fast change on pin reset

                Dim tmp_fastchange As Boolean = users.fastchange <> 0
                ' Fast change is never offered under network authorisation, whatever the
                ' fastchange setting.
                If users.selectiontype = selectiontypes.networkauthorisation Then tmp_fastchange = False
                ' QUIT is 0, and both ENTER and CHANGE are nonzero, so `If result` below treats a
                ' change request as an entered PIN. The change itself is handled after a
                ' successful login.
                result = passwordEntry(pin, title, lang.dialogs(1), users.pinlength, tmp_fastchange, True)

            End If

            If result Then
                ' if user has entered pin, need to check if valid
                If users.selectiontype = selectiontypes.pinonly Then
                    ' The first active, or locked-out, member with this PIN wins. The calibrator
                    ' at index 3 is considered only when instrument.cfrenabled is set. No match
                    ' returns 0, which then fails.
                    userindex = find(pin, instrument.cfrenabled)
                End If
                ' Network check for identified users other than the engineer at index 1, whose PIN
                ' is compared locally instead. A pass refreshes the cached password. An explicit
                ' fail clears authorised and leaves firstentry at 1, so the failure branch counts
                ' it. Any other result falls back to the cached password, which must match
                ' exactly.
                If Not userindex = 1 And users.selectiontype = selectiontypes.networkauthorisation And userindex <> 0 Then
                    userauthenticator.authenticate(users.member(userindex).name, pin)
                    userauthenticator.waittoauthenticate()
                    If userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.testedandpassed Then
                        ' if using network authentication and pass checked successfully 
                        userauthenticator.updatecachedpassword(users.member(userindex).name, pin)
                        firstentry = 3
                    ElseIf userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.testedandfailed Then
                        ' if using network authentication and pass checked failed
                        authorised = False
                    Else
                        cachedpass = ""
                        cachedauth = userauthenticator.getcachedpassword(users.member(userindex).name, cachedpass, True)
                        ' The cache lookup's result is used as a Boolean. Only a successful lookup
                        ' whose cached value equals the entered PIN authorises, and the log suffix
                        ' then notes the cached password.
                        If cachedauth AndAlso pin = cachedpass Then
                            firstentry = 3
                            authorisedwith = " (cached password)"
                        Else
                            authorised = False
                        End If
                    End If
                ElseIf userindex <> 0 And users.member(userindex).pin = pin Then
                    ' For example, 1 + 2 = 3 when the user was identified and the stored PIN
                    ' matches.
                    firstentry = firstentry + 2
                End If

                If firstentry = 3 Then

                    ' LOCKED OUT CODE
                    ' check if locked out
                    If users.userlockout > 0 And users.member(userindex).failedlogin >= users.userlockout Then

                        ' if the user is locked out, cancel the pin
                        msgpopup.showdialog(lang.dialogs(9), _
                                            lang.dialogsnext(195, 1), _
                                            lang.keyrefs(16), 2, _
                                            False, False, False, False, False, True)
                        ' Even the correct PIN is refused once failedlogin has reached
                        ' userlockout.
                        authorised = False
                    Else
                        'does user pin need to be changed?
                        'test elapsed time
                        test = Now.Subtract(users.member(userindex).lastpinchange)

                        ' Example: maxage 120 and the last change 121 days ago gives Days 121, so
                        ' a change is forced. Users at index 0 or 1 are never forced. If the
                        ' forced change is cancelled or rejected, the user is not logged in.
                        If users.maxage = 0 Or test.Days <= users.maxage Or userindex < 2 Then
                            ' The suffix ends up in the cfr login log entry written by loginuser.
                            users.loginuser(userindex, authorisedwith)
                        Else
                            msgpopup.showdialog(lang.dialogs(9), _
                                                lang.dialogsnext(197, 1), _
                                                lang.keyrefs(16), 2, _
                                                False, False, False, False, False, True)
                            'if the user has exceeded max age change the PIN
                            If changepin(userindex, False) Then
                                users.loginuser(userindex)
                            Else
                                authorised = False
                            End If
                        End If
                    End If

                Else

                    ' LOCKED OUT CODE
                    ' User is NOT authorised...
                    ' Increment user failed logins
                    Dim lockoutuser As Boolean = False

                    ' lockout code - count the failed login
                    If userindex > 2 And users.userlockout > 0 Then

                        ' increment failed login first
                        If users.member(userindex).failedlogin < 255 Then users.member(userindex).failedlogin += 1

                        ' lock the user out if needed
                        If users.member(userindex).failedlogin = users.userlockout Then

                            ' Failures are counted only for members after index 2, so the engineer
                            ' and the administrator are never locked out. The count stops at 255.
                            ' For example, with userlockout 5 the fifth failure deactivates the
                            ' member, records the lockout time and saves the row. Later failures
                            ' do not repeat this because the test is for equality.
                            users.member(userindex).active = 0
                            ' Date format comes from the configuration, with the time always
                            ' appended in 24-hour form.
                            users.member(userindex).lockedoutinfo = Now.ToString(config.datetime.currentdateformat() + " HH:mm:ss")
                            users.member(userindex).save()
                            lockoutuser = True

                        End If

                    End If

                    ' An identified user is logged by stored name, with the attempt count when
                    ' lockout is on. An unidentified attempt logs the text that was typed.
                    If userindex > 0 Then
                        If users.userlockout > 0 Then
                            syslog.add(classsyslog.types.user, "User " + users.member(userindex).name + " failed to login. (Attempt " + users.member(userindex).failedlogin.ToString + ")")
                        Else
                            syslog.add(classsyslog.types.user, "User " + users.member(userindex).name + " failed to login.")
                        End If
                    Else
                        syslog.add(classsyslog.types.user, "User '" + testusername + "' failed to login.")
                    End If


                    ' compile dialog text
                    displaystr = lang.dialogs(144)
                    displaystr = displaystr + lang.dialogs(145)
                    displaystr = displaystr + lang.dialogs(146)

                    msgpopup.showdialog(lang.dialogs(9), _
                                        displaystr, _
                                        lang.keyrefs(16), 2, _
                                        False, False, False, False, False, True)
                    ' Written after the popup, so it follows the failed-login entry in the log.
                    If lockoutuser Then syslog.add(classsyslog.types.user, "User " + users.member(userindex).name + " locked out.")

                    ' A failure leaves the unknown user selected. loginuser with 0 writes no login
                    ' entry and only clears member 0's failure count.
                    userindex = 0
                    users.loginuser(userindex)
                    authorised = False

                End If

                ' Only for a real user past the engineer. The CHANGE request from the PIN pad is
                ' honoured after login, with a confirmation popup. loggedin is passed by reference
                ' to changepin.
                If users.loggedin > 1 Then
                    If result = enumpasswordentryresult.CHANGE Then
                        changepin(users.loggedin, True)
                    End If
                End If

            Else
                ' PIN entry was abandoned, so no user stays logged in.
                userindex = 0
                users.loginuser(userindex)
                authorised = False
            End If

        ElseIf Not loggedinbytagid Then

            ' Reached only when the name prompt was cancelled. A tag login never reaches here.
            authorised = False

        End If

        Return authorised

    End Function

    '
    ' User and user type add/remove/edit
    '

    Public Function add(ByRef newmember As classmember) As Boolean

        ' Gives the new row the next i after the table's current highest; for example, max 7 gives
        ' 8. Creation date and last PIN change are set to now, so maxage counts from creation.
        ' Failures are cleared. The value order of output(False) matches the column list passed to
        ' Add_To_Table.
        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
        newmember.i = SQL.Max("users", "i") + 1
        newmember.dob = Now
        newmember.lastpinchange = Now ' for new users use last pin change to prevent expiration
        newmember.failedlogin = 0
        newmember.lockedoutinfo = ""
        SQL.Add_To_Table("users", "name,actualname,usertype,pin,tagid,active,prevpins,dob,lastpinchange,failedlogins,lockedoutinfo,i", newmember.output(False))
        SQL.DB_Open(False)

        ' The member is appended to the shared users list, so its position is the next index used
        ' by login and find.
        users.member.Add(newmember)

        '****NTLM CODE****
        ' we add to config database above before checking password ; causes some problems with FTP service
        ' must refresh FTP service after update
        ' send user password to NTLM if needed
        If newmember.active = 1 And _
           (newmember.rights() And enumrights.DATA) And _
           Not (selectiontype = selectiontypes.networkauthorisation) Then
            ' rights() looks the type up in the currently loaded users.usertype list, so whether
            ' the NTLM call happens depends on which types are loaded at that moment. Under
            ' network authorisation nothing is sent.
            NTLMSetUserInfo(newmember.name, newmember.pin)
            users.refreshftpservice()
        End If

        add = True

    End Function

    Public Function remove(ByVal username As String) As Boolean
        ' Find the identifying number and convert to disk reference
        ' remove member from database and user member list

        Dim diskrefi As Integer
        ' The name must exist and must not be the calibrator. findname with default arguments
        ' skips index 3 and returns -1 when nothing matches.
        Dim index As Integer = users.findname(username)

        ' The row key is read before the member leaves the list.
        diskrefi = users.member(index).i

        ' Check if user being removed is logged in
        If index < users.loggedin Then
            ' Removing a member before the logged-in one shifts later indices down by one, so both
            ' indices are decremented to keep pointing at the same people. For example, loggedin 6
            ' with member 5 removed becomes 5. Removing the logged-in member logs out and forgets
            ' the last user instead.
            users.loggedin -= 1
            users.lastloggedin -= 1
        ElseIf index = users.loggedin Then
            users.logoutuser()
            users.lastloggedin = 0
        End If

        ' Check if user has any rights to network functionality. If so remove them. 
        If users.member(index).rights And enumrights.DATA Then NTLMDeleteUser(users.member(index).name)

        users.member.Remove(users.member(index))

        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
        ' Rows are deleted by their i key, not by list position.
        SQL.Remove_From_Table("users", "i", diskrefi.ToString)
        SQL.DB_Open(False)

        ' If no longer a member of user list, remove from cache
        userauthenticator.clearsinglecached(username)

        remove = True
    End Function

    ''' <summary>
    ''' Empties the list, the users table and every cached network password. initialisemembers calls
    ''' this before rebuilding the defaults.
    ''' </summary>
    Public Function removeall() As Boolean
        users.member.Clear()
        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
        SQL.Delete_All("users")
        SQL.DB_Open(False)

        userauthenticator.clearallcached()
        Return True
    End Function

    Public Function addtype(ByRef newtype As classusertype) As Boolean
        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
        ' Same next-key rule as add. output(False) lists i, name, active, rights and approval in
        ' the order of the column list.
        newtype.i = SQL.Max("usertypes", "i") + 1
        SQL.Add_To_Table("usertypes", "i,name,active,rights,approval", newtype.output(False))
        SQL.DB_Open(False)
        users.usertype.Add(newtype)
        addtype = True
    End Function

    ''' <summary>
    ''' userindex is a position in usertype, not in member. The type is removed from the list and
    ''' table only when no member's usertype string names it; otherwise the method returns False and
    ''' changes nothing.
    ''' </summary>
    Public Function removetype(ByVal userindex As Integer) As Boolean
        ' first, check if this type is used
        Dim found As Boolean = False
        For item As Integer = 0 To users.member.Count - 1
            If users.member(item).usertype = users.usertype(userindex).name Then found = True
        Next
        If Not found Then
            Dim diskrefi As Long = users.usertype(userindex).i
            users.usertype.Remove(users.usertype(userindex))
            SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
            SQL.Remove_From_Table("usertypes", "i", diskrefi.ToString)
            SQL.DB_Open(False)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function removeallusertypes() As Boolean
        users.usertype.Clear()
        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
        SQL.Delete_All("usertypes")
        SQL.DB_Open(False)
        Return True
    End Function


    '
    ' Setup Database
    '

    Public Function loadfromdatabase() As Boolean

        ' Rows come back ordered by i, so list positions follow insertion order. That is what
        ' keeps the fixed positions 0 to 4 and the built-in types 0 and 1 in place.
        Const sortby As String = "i"
        Const fields As String = "*"
        Const condition As String = ""

        Dim tmpset As String = ""

        Dim num_rows As Integer
        Dim num_cols As Integer
        Dim response As Integer

        ' One buffer indexed (column, row), reused for both tables. It holds columns 0 to 20 and
        ' rows 0 to 200.
        Dim out_recordset(0 To 20, 0 To 200) As String

        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)

        '
        ' Read in user types
        '

        users.usertype.Clear()
        ' Both lists are emptied before reading, so a failed table read leaves that list empty.
        users.member.Clear()

        ' Call Get_Table to get the table of records based on the sort and condition requested - it will grab only the 
        ' fields requested/

        response = SQL.Get_Table("usertypes", out_recordset, num_cols, num_rows, sortby, fields, condition)

        ' if Get_Table was successful read the table into the member_array

        If response Then

            For rowindex As Integer = 0 To num_rows - 1

                Dim newtype As New classusertype()

                ' Column 0 is dbref
                newtype.i = CLng(out_recordset(0, rowindex))

                ' The first two type rows are rebuilt from constants. Only their i comes from the
                ' table; stored name, rights and approval are ignored.
                If rowindex = 0 Then
                    newtype.name = "norights"
                    newtype.rights = enumrights.NONE
                    newtype.approval = enumapprovals.NONE
                ElseIf rowindex = 1 Then
                    newtype.name = "engineer"
                    newtype.rights = enumrights.ALL
                    newtype.approval = enumapprovals.NONE
                Else
                    ' Column 1 is name
                    newtype.name = out_recordset(1, rowindex)

                    ' Column 2 is rights
                    newtype.rights = CType(Convert.ToByte(out_recordset(2, rowindex)), enumrights)

                    ' Column 3 is approval level
                    newtype.approval = CType(Convert.ToByte(out_recordset(3, rowindex)), enumapprovals)
                End If

                ' add usertype
                users.usertype.Add(newtype)

            Next

        End If

        ' Column positions used below follow the column list in add: name, actualname, usertype,
        ' pin, tagid, active, prevpins, dob, lastpinchange, failedlogins, lockedoutinfo, i. The
        ' first column read here is the key i.
        response = SQL.Get_Table("users", out_recordset, num_cols, num_rows, sortby, fields, condition)

        If response Then

            Dim prevpins As String
            Dim prevpinsarray As String()
            Dim index As Integer

            For forrowindex As Integer = 0 To num_rows - 1

                Dim newuser As New classmember

                ' Column 0 is dbref
                newuser.i = CLng(out_recordset(0, forrowindex))

                ' Row 0 is always the unknown user with a blank PIN, whatever the table holds.
                If forrowindex = 0 Then

                    newuser.name = "unknown user"
                    newuser.actualname = "Unknown user"
                    newuser.pin = ""
                    newuser.usertype = "none"

                ElseIf forrowindex = 1 Then

                    newuser.name = "engineer"
                    newuser.actualname = "Engineer"
                    newuser.pin = "<engineer-pin>"
                    newuser.usertype = "engineer"
                    ' For the engineer only the stored tag id is kept. When one exists, the dates
                    ' are reset to now and the row is saved with the database kept open, because
                    ' this method is still reading and closes it at the end.
                    If out_recordset(5, forrowindex) <> "" Then
                        newuser.dob = Date.Now
                        newuser.lastpinchange = Date.Now
                        newuser.tagid = out_recordset(5, forrowindex)
                        newuser.save(True)
                    End If

                Else

                    newuser.name = out_recordset(1, forrowindex)
                    newuser.actualname = out_recordset(2, forrowindex)
                    newuser.usertype = out_recordset(3, forrowindex)
                    newuser.pin = out_recordset(4, forrowindex)
                    newuser.tagid = out_recordset(5, forrowindex)
                    newuser.active = CByte(out_recordset(6, forrowindex))
                    prevpins = out_recordset(7, forrowindex)
                    ' Previous PINs are stored tab-separated, newest first. The array is resized
                    ' to slots 0 to 15, which fits the at most 15 entries output writes. An empty
                    ' column splits into a single empty entry in slot 0.
                    prevpinsarray = prevpins.Split(New Char() {ControlChars.Tab})
                    ReDim newuser.prevpins(15)
                    For index = 0 To prevpinsarray.Count - 1
                        newuser.prevpins(index) = prevpinsarray(index)
                    Next

                    ' Missing dates become the load time, so a blank lastpinchange restarts the
                    ' maxage clock.
                    If out_recordset(8, forrowindex) <> "" Then
                        newuser.dob = CDate(out_recordset(8, forrowindex))
                    Else
                        ' Align with settings menu changes
                        newuser.dob = Date.Now
                    End If

                    If out_recordset(9, forrowindex) <> "" Then
                        newuser.lastpinchange = CDate(out_recordset(9, forrowindex))
                    Else
                        ' Align with settings menu changes
                        newuser.lastpinchange = Date.Now
                    End If

                    newuser.failedlogin = CByte(out_recordset(10, forrowindex))

                    newuser.lockedoutinfo = out_recordset(11, forrowindex)

                End If

                ' add user
                If newuser.tagid = " " Then newuser.tagid = ""
                ' The administrator's credentials are passed to NTLMSetUserInfo on every load,
                ' alongside any other member rules.
                If newuser.name = "administrator" Then NTLMSetUserInfo("administrator", newuser.pin)
                users.member.Add(newuser)

            Next

        End If

        ' Get_Text_Generic returns the number of rows found. Nonzero means the stored text is
        ' parsed as a byte and cast to the enum.
        num_rows = SQL.Get_Text_Generic("value", "config", "lookup='users_protectionlevel'", tmpset)
        If num_rows Then users.protectionlevel = CType(Convert.ToByte(tmpset), protectionlevels)

        num_rows = SQL.Get_Text_Generic("value", "config", "lookup='users_selectiontype'", tmpset)
        If num_rows Then users.selectiontype = CType(Convert.ToByte(tmpset), selectiontypes)

        ' The remaining items load as a chain. As soon as one call returns zero, every later item
        ' is skipped and keeps its current value. The last count is the method's result, and
        ' nonzero reads as True.
        If num_rows Then num_rows = config.Load_Config_Item("users_pinlength", users.pinlength, users.pinlength.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_maxage", users.maxage, users.maxage.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_rememberlastuser", users.rememberlastuser, users.rememberlastuser.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_prohibitrecycling", users.prohibitrecycling, users.prohibitrecycling.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_userlockout", users.userlockout, users.userlockout.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_fastchange", users.fastchange, users.fastchange.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_pinresetonly", users.pinresetonly, users.pinresetonly.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_keeploggedin", users.keeploggedin, users.keeploggedin.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_netauthserverdomain", users.netauthserverdomain, users.netauthserverdomain)
        If num_rows Then num_rows = config.Load_Config_Item("users_netauthserverip", users.netauthserverip, users.netauthserverip.ToString)
        If num_rows Then num_rows = config.Load_Config_Item("users_netauthsharedpass", users.netauthsharedpass, users.netauthsharedpass)

        SQL.DB_Open(False)

        Return num_rows

    End Function

    Public Function savesettingtodatabase() As Boolean

        Dim failed As Boolean

        SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)

        ' Numeric settings are written as bare text. The three string settings further down are
        ' wrapped in quotes with apostrophes doubled.
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_protectionlevel'", Convert.ToByte(users.protectionlevel).ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_selectiontype'", Convert.ToByte(users.selectiontype).ToString)

        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_pinlength'", users.pinlength.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_maxage'", users.maxage.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_rememberlastuser'", users.rememberlastuser.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_prohibitrecycling'", users.prohibitrecycling.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_userlockout'", users.userlockout.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_fastchange'", users.fastchange.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_pinresetonly'", users.pinresetonly.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_keeploggedin'", users.keeploggedin.ToString)
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_netauthserverdomain'", "'" + Replace(users.netauthserverdomain, "'", "''") + "'")
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_netauthserverip'", "'" + users.netauthserverip.ToString + "'")
        failed = SQL.Set_Text_Generic("value", "config", "lookup='users_netauthsharedpass'", "'" + Replace(users.netauthsharedpass, "'", "''") + "'")

        SQL.DB_Open(False)
    End Function

    ''' <summary>
    ''' Turns protectionlevel into the individual policy fields. basic and low use 3-digit PIN-only
    ''' login; low adds keeploggedin 30. med uses named users with 4-digit PINs and a 10-minute name
    ''' recall. high adds 120-day expiry, a 10-entry PIN history, lockout after 5 failures,
    ''' fastchange and pinresetonly. cfr uses complex passwords of at least 8 characters.
    ''' </summary>
    Public Sub setpresetprotectionlevel()
        If protectionlevel = protectionlevels.basic Then
            selectiontype = selectiontypes.pinonly
            pinlength = 3
            keeploggedin = 0
            maxage = 0
            rememberlastuser = 0
            prohibitrecycling = 0
            userlockout = 0
            fastchange = 0
            pinresetonly = 0
        ElseIf protectionlevel = protectionlevels.low Then
            selectiontype = selectiontypes.pinonly
            pinlength = 3
            keeploggedin = 30
            maxage = 0
            rememberlastuser = 0
            prohibitrecycling = 0
            userlockout = 0
            fastchange = 0
            pinresetonly = 0
        ElseIf protectionlevel = protectionlevels.med Then
            selectiontype = selectiontypes.userpin
            pinlength = 4
            keeploggedin = 30
            maxage = 0
            rememberlastuser = 10
            prohibitrecycling = 0
            userlockout = 0
            fastchange = 0
            pinresetonly = 0
        ElseIf protectionlevel = protectionlevels.high Then
            selectiontype = selectiontypes.userpin
            pinlength = 4
            keeploggedin = 0
            maxage = 120
            rememberlastuser = 10
            prohibitrecycling = 10
            userlockout = 5
            fastchange = 1
            pinresetonly = 1
        ElseIf protectionlevel = protectionlevels.cfr Then
            selectiontype = selectiontypes.usercomplexpassword
            pinlength = 8
            keeploggedin = 0
            maxage = 120
            rememberlastuser = 10
            prohibitrecycling = 10
            userlockout = 5
            fastchange = 1
            pinresetonly = 1
            ' The cfr preset also turns config.read.recurrence from 1 to 0 and saves that config.
            If config.read.recurrence = 1 Then
                config.read.recurrence = 0
                config.read.save()
            End If

        End If

        ' Needs the administrator at index 2 to exist. For example, with pinlength 3 and an
        ' administrator PIN of "000", keeploggedin ends at 0 whatever the preset chose.
        If member(2).pin = disablingpin() Then
            ' disable timed log out if the administrator pin is the disabling pin
            keeploggedin = 0
        End If

    End Sub

    ''' <summary>
    ''' testpin is a member index, not a PIN. Only indices 2 and 4 are compared: when the loop
    ''' reaches 3 it jumps to 4, checks it, and the next step ends the loop. The result is False
    ''' when either of those, other than testpin itself, has the same PIN.
    ''' </summary>
    Public Function checkpinuniqueness(ByVal testpin As Byte, Optional ByVal showcalibpin As Boolean = False) As Boolean
        Dim result As Boolean = True
        For index As Byte = 2 To 4
            If index = 3 Then index += 1 ' skip calibrator
            If Not index = testpin AndAlso _
                users.member(index).pin = users.member(testpin).pin Then
                result = False
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' QUIT must stay 0. login and enterpin test the result as a Boolean, so ENTER and CHANGE both
    ''' count as success there.
    ''' </summary>
    Public Enum enumpasswordentryresult As Byte
        QUIT = 0
        ENTER = 1
        CHANGE = 2
    End Enum

    ''' <summary>
    ''' Returns the lowest index whose PIN matches and which is either active or at the lockout
    ''' count, so login can show the locked-out message. Index 3 is skipped unless cfrenabled. 0
    ''' means not found, which is also the unknown user's index.
    ''' </summary>
    Public Function find(ByVal pin As String, Optional ByVal cfrenabled As Boolean = False) As Integer
        For userindex As Integer = 0 To member.Count - 1
            If userindex = 3 And Not cfrenabled Then
                'Exclude calibrator in non-calibration mode
            ElseIf member(userindex).pin = pin Then
                If users.member(userindex).active <> 0 Then
                    Return userindex
                ElseIf (users.userlockout > 0 And users.member(userindex).failedlogin >= users.userlockout) Then
                    Return userindex
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' No early exit, so the last matching index wins. -1 means not found, and the calibrator at
    ''' index 3 is excluded unless cfrenabled.
    ''' </summary>
    Public Function findname(ByVal name As String, Optional ByVal cfrenabled As Boolean = False) As Integer
        Dim index As Integer = -1
        For userindex As Integer = 0 To member.Count - 1
            If userindex = 3 And Not cfrenabled Then
                'Exclude calibrator in non-calibration mode
            ElseIf member(userindex).name = name Then
                index = userindex
            End If
        Next
        Return index
    End Function

    ''' <summary>
    ''' Same rules as findname but on the display name. findactualname, by contrast, returns the
    ''' first match and never skips index 3.
    ''' </summary>
    Public Function findactual(ByVal actualname As String, Optional ByVal cfrenabled As Boolean = False) As Integer
        Dim index As Integer = -1
        For userindex As Integer = 0 To member.Count - 1
            If userindex = 3 And Not cfrenabled Then
                'Exclude calibrator in non-calibration mode
            ElseIf member(userindex).actualname = actualname Then
                index = userindex
            End If
        Next
        Return index
    End Function

    ''' <summary>
    ''' Asks for the new PIN twice through enterpin, then checks it. PIN-only mode rejects
    ''' duplicates. The recycling check rejects any of the newest prohibitrecycling history entries
    ''' and the current PIN. On success the history shifts, the row is saved with a fresh
    ''' lastpinchange and zero failures, and the change is logged. Returns True only if the PIN was
    ''' stored.
    ''' </summary>
    Public Function changepin(ByRef userindex As Byte, Optional ByVal showpinchanged As Boolean = False) As Boolean

        ' Returns if user wishes to keep changes

        Dim tmppin As String = ""
        ' A Byte holding False is 0 and one holding True is 255. Any nonzero value means the PIN
        ' is still acceptable, and the final Return converts it back to a Boolean.
        Dim diditwork As Byte = False
        Dim result As String
        Dim index As Byte

        Dim title As String = lang.names(59)
        If selectiontype > selectiontypes.userpin Then title = lang.names(414)

        If enterpin(tmppin, userindex, title) Then

            If selectiontype = selectiontypes.pinonly Then

                ' The user's own current PIN does not count as a duplicate.
                If duplicatepin(tmppin, userindex) Then
                    result = msgpopup.showdialog(lang.dialogs(9), _
                                                lang.dialogs(5), _
                                                lang.keyrefs(16), 2, _
                                                False, False, False, False, False, True)
                    diditwork = False
                Else
                    diditwork = True
                End If
            Else
                diditwork = True
            End If

            If diditwork Then ' if pin isn't a duplicate

                ' main password recycle check
                If (prohibitrecycling And _
                     (userindex = 2) And _
                     tmppin = disablingpin()) = 0 Then

                    ' The enclosing test is bitwise. For example, prohibitrecycling 10 And True
                    ' And True gives 10, not 0, so the history check is skipped only when
                    ' recycling is on and the administrator picks the disabling PIN. In every
                    ' other case the history is checked when prohibitrecycling is nonzero.
                    If prohibitrecycling Then

                        ' check if pin has been used from list of sequentially previously used pins
                        ' check against prevpins
                        index = 0
                        ' Checks slots 0 to prohibitrecycling-1. For example, a setting of 10
                        ' checks the ten most recent previous PINs.
                        Do While index < prohibitrecycling And Not (diditwork = 0)

                            If users.member(userindex).prevpins(index) = tmppin Then
                                diditwork = 0
                            Else
                                index += 1
                            End If

                        Loop

                        ' check also against current pin
                        If member(userindex).pin = tmppin Then diditwork = 0

                    End If

                End If

            End If

            ' if user hasnt met any requirements
            If diditwork Then

                'changes the users pin
                If Not member(userindex).pin = "" Then
                    ' push history back and store current pin
                    For index = 1 To 14
                        ' Copies from the end so nothing is overwritten before it moves. The first
                        ' pass copies slot 13 into 14, the last copies 0 into 1; the old slot 14
                        ' is dropped. The current PIN then goes to slot 0. A blank current PIN
                        ' never enters the history.
                        member(userindex).prevpins(15 - index) = member(userindex).prevpins(14 - index)
                    Next
                    member(userindex).prevpins(0) = member(userindex).pin
                End If

                ' administrator
                If userindex = 2 And _
                   member(userindex).pin = disablingpin() And _
                   Not tmppin = disablingpin() And _
                   Not protectionlevel = protectionlevels.basic _
                   Then

                    ' When the administrator leaves the disabling PIN, timed logout is switched
                    ' back on at 30 and saved. This is the reverse of the rule in
                    ' setpresetprotectionlevel, and it is skipped under basic, whose preset keeps
                    ' it at 0.
                    keeploggedin = 30
                    savesettingtodatabase()

                End If


                member(userindex).pin = tmppin


                ' The new date restarts the maxage clock, failures are cleared, and save also
                ' syncs the NTLM account.
                member(userindex).lastpinchange = DateTime.Now
                member(userindex).failedlogin = 0 ' lock out code
                member(userindex).save()
                syslog.add(classsyslog.types.user_pinchanged, "User " + users.member(userindex).name + " PIN changed.")

                ' Picks a different second message for the operator (4), administrator (2) and
                ' calibrator (3) when they choose the disabling PIN. Other members get no message
                ' in that case.
                If users.member(userindex).pin = disablingpin() Then
                    If userindex = 4 Then
                        msgpopup.showdialog(lang.dialogs(9), _
                                            lang.dialogs(124) + lang.dialogs(126), _
                                            lang.keyrefs(16), 2, _
                                            False, False, False, False, False, True)
                    ElseIf userindex = 2 Then
                        msgpopup.showdialog(lang.dialogs(9), _
                                            lang.dialogs(124) + lang.dialogs(125), _
                                            lang.keyrefs(16), 2, _
                                            False, False, False, False, False, True)
                    ElseIf userindex = 3 Then
                        msgpopup.showdialog(lang.dialogs(9), _
                                            lang.dialogs(124) + lang.dialogs(297), _
                                            lang.keyrefs(16), 2, _
                                            False, False, False, False, False, True)
                    End If
                Else
                    If showpinchanged Then
                        msgpopup.showdialogicons(lang.dialogs(9), _
                                                 lang.dialogs(633), _
                                                 lang.keyrefs(16), 2, _
                                                 False, False, False, 25, 0, 0, 0)
                    End If
                End If

            Else

                ' Reached for a duplicate in PIN-only mode (after its own popup) and for a
                ' recycled PIN.
                msgpopup.showdialog(lang.dialogs(9), _
                                    lang.dialogsnext(199, 2), _
                                    lang.keyrefs(16), 2, _
                                    False, False, False, False, False, True)

            End If

        End If

        Return diditwork

    End Function


    'edit user in config table
    Public Function edit(ByRef newmember As classmember, ByVal memberindex As Integer) As Boolean

        ' Check if anything has changed
        If newmember.different(member(memberindex)) Then

            ' Writes only when something that different() compares has changed. A change limited
            ' to failedlogin or lockedoutinfo is not detected. The row is found by the stored
            ' member's i, and the new values are then copied into the list entry so list and table
            ' agree.
            Const tablename As String = "users"

            SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
            SQL.Edit_Table(tablename, newmember.output(True), "i=" + member(memberindex).i.ToString)
            SQL.DB_Open(False)
            newmember.copycontents(member(memberindex))

        End If

        edit = True
    End Function

    'enter pin if quit index returns zero
    Public Function enterpin(ByRef entered As String, ByVal ignoreuser As Integer, ByRef title As String, Optional ByVal showchange As Boolean = False) As Integer

        ' Loops until entrycomplete. Each round asks for a PIN or password, checks it (length,
        ' complexity, and uniqueness in PIN-only mode), then asks again for confirmation. Returns
        ' -1 and sets entered when both entries match. Returns 0 when the user quits or declines
        ' to retry. ignoreuser is the member whose own PIN is allowed to match.
        Dim diditwork As Integer
        Dim checkpin As String
        Dim duplicatepin As Integer
        Dim checkresult As String
        Dim entrycomplete As Boolean
        Dim pinresult As Integer
        Dim checked As Integer
        Dim compcharsmsg As Integer

        '
        ' enter pin
        '

        Do

            ' Per-round state. pinresult -1 keeps the inner entry loop running, and diditwork -1
            ' means no check has failed yet.
            checked = 0
            pinresult = -1

            diditwork = -1 ' no so far
            entrycomplete = False
            checkpin = ""

            ' loop until a pin has been entered that is unique from other users
            Do While pinresult <> 0

                ' PIN modes use the numeric pad. Both pad settings and the title set here are
                ' reused by the confirmation prompt below.
                If users.selectiontype <= selectiontypes.userpin Then

                    frm_UIPasswordEntry.title = title
                    frm_UIPasswordEntry.pinlen = users.pinlength
                    frm_UIPasswordEntry.caption = lang.dialogs(123)
                    frm_UIPasswordEntry.allowoverride = False
                    frm_UIPasswordEntry.allowrfid = False
                    frm_UIPasswordEntry.showchange = showchange
                    frm_UIPasswordEntry.ShowDialog()
                    checkpin = frm_UIPasswordEntry.enteredpin

                    ' Anything other than ENTER, including a CHANGE request, abandons the whole
                    ' entry.
                    If Not frm_UIPasswordEntry.result = enumpasswordentryresult.ENTER Then
                        diditwork = 0
                        entrycomplete = True
                    End If

                Else

                    ' Re-prompts until the text is at least pinlength long or the user quits. For
                    ' example, with pinlength 8, six typed characters bring up the length message
                    ' and the prompt again.
                    Do

                        Dim stmp As StringBuilder
                        Const text As Integer = 1

                        alphain.title = title
                        alphain.maxtextlen = 24 ' max length used in caption
                        ' Under cfr no typed character is shown. Otherwise only the most recent
                        ' one is revealed.
                        If protectionlevel = protectionlevels.cfr Then
                            alphain.entrytype = classalphain.enumentrytypes.hide
                        Else
                            alphain.entrytype = classalphain.enumentrytypes.reveallastchr
                        End If
                        alphain.caption = lang.names(416) + ":"
                        alphain.allowrfid = False
                        alphain.lcase = True
                        alphain.allowcase = True
                        alphain.showchange = showchange
                        alphain.text = ""

                        alphain.showdialog()

                        If alphain.action = classalphain.alphainaction.enter And alphain.text.Length < pinlength Then

                            stmp = New StringBuilder

                            stmp.AppendFormat(lang.dialogsnext(631, text), pinlength.ToString)
                            msgpopup.showdialog(alphain.title, _
                                                stmp.ToString, _
                                                "", 2, _
                                                False, False, False, False, False, True)

                        End If

                    Loop Until _
                        (alphain.action = classalphain.alphainaction.enter And alphain.text.Length >= pinlength) Or _
                        alphain.action = classalphain.alphainaction.quit

                    ' if user quits, exit and do not save
                    If Not alphain.action = classalphain.alphainaction.enter Then
                        diditwork = 0
                        entrycomplete = True
                    Else
                        checkpin = alphain.text
                        ' A password that fails the complexity rules sets diditwork to 0. The
                        ' inner loop then ends with nothing accepted, checked stays 0 and
                        ' entrycomplete stays False, so the outer loop asks again from the start.
                        If selectiontype = selectiontypes.usercomplexpassword Then
                            If Not ispasswordcomplex(checkpin) Then
                                ' check if password is complex under new rules 
                                msgpopup.showdialog(alphain.title, _
                                                    lang.dialogsnext(634, 2), _
                                                    "", 2, _
                                                    False, False, False, False, False, True)

                                diditwork = 0
                            End If

                        ElseIf selectiontype = selectiontypes.userpassword Then

                            ' seems to be doing this anyway but will do in case people change length
                            If checkpin.Length < users.pinlength Then

                                ' Same length message as the prompt loop, repeated for the
                                ' plain-password mode.
                                Dim stmp As StringBuilder
                                Const text As Integer = 1

                                stmp = New StringBuilder

                                stmp.AppendFormat(lang.dialogsnext(631, text), pinlength.ToString)
                                msgpopup.showdialog(alphain.title, _
                                                    stmp.ToString, _
                                                    "", 2, _
                                                    False, False, False, False, False, True)

                                diditwork = 0

                            End If

                        End If

                    End If

                End If

                ' if it worked...
                If diditwork Then

                    ' Only PIN-only mode needs unique PINs, because find identifies the user from
                    ' the PIN alone.
                    If selectiontype = selectiontypes.pinonly Then

                        ' Now check the entered pin is unique from other users pins

                        duplicatepin = Me.duplicatepin(checkpin, ignoreuser)

                        If duplicatepin Then
                            ' if it is a duplicate..pop up a message
                            compcharsmsg = msgpopup.showdialog(lang.dialogs(9), _
                                                               lang.dialogs(5), _
                                                               lang.keyrefs(16), 2, _
                                                               False, False, False, False, False, True)
                            ' Button 1 on the duplicate popup clears the entry and asks again. Any
                            ' other choice ends with nothing entered.
                            If compcharsmsg = 1 Then
                                pinresult = -1 'clear and try again
                            Else
                                pinresult = 0 ' exit without change
                                diditwork = 0
                                entrycomplete = True
                            End If
                        Else
                            pinresult = 0
                            diditwork = -1
                        End If

                    Else ' if not checking duplicate

                        pinresult = 0
                        diditwork = -1

                    End If

                Else

                    pinresult = 0
                    diditwork = 0

                End If

            Loop

            If diditwork Then

                ' Confirmation uses the same dialog as the first entry, changing only its caption.
                If selectiontype <= selectiontypes.userpin Then

                    ' Confirm the user enter the same pin again
                    frm_UIPasswordEntry.caption = lang.names(84)
                    frm_UIPasswordEntry.ShowDialog()
                    checkresult = frm_UIPasswordEntry.enteredpin
                    If Not frm_UIPasswordEntry.result = enumpasswordentryresult.ENTER Then
                        diditwork = 0
                        entrycomplete = True
                    End If

                Else

                    alphain.caption = lang.names(417) + ":"
                    alphain.text = ""

                    alphain.showdialog()

                    ' save pin 
                    checkresult = alphain.text

                    If Not (alphain.action = classalphain.alphainaction.enter) Then
                        diditwork = 0
                        entrycomplete = True
                    End If

                End If

                If diditwork Then

                    ' For example, first entry "0123" and confirmation "0123" give the value in
                    ' entered and a return of -1. A mismatch shows a popup; button 1 restarts from
                    ' the first prompt, anything else ends with 0.
                    If checkpin = checkresult Then

                        entered = checkresult
                        entrycomplete = True
                        checked = -1

                    Else

                        compcharsmsg = msgpopup.showdialog(lang.dialogs(9), _
                                                           lang.dialogs(6), _
                                                           lang.keyrefs(16), 2, _
                                                           False, False, False, False, False, True)

                        If Not compcharsmsg = 1 Then
                            ' exit without changing pin
                            entrycomplete = True
                        End If

                        ' loop again
                        checked = 0

                    End If

                End If

            Else

                checked = 0

            End If

        Loop Until entrycomplete

        ' Restores the shared dialog's defaults changed above so later callers do not inherit
        ' them.
        alphain.allowcase = False
        alphain.entrytype = classalphain.enumentrytypes.show

        Return checked

    End Function


    'return the available complex characters
    Public Function complexcharacters() As String
        ' The only characters that count as special for ispasswordcomplex.
        Return ";,./<>#@*+?-%."
    End Function

    'Return if password is complex
    Public Function ispasswordcomplex(ByVal password As String) As Boolean
        ' password protection level is cfr compliant
        ' 8 characters, uppercase, lowercase, numeric, special characters

        Dim settoret As Boolean
        Dim i As Integer
        Dim complexchars As String

        complexchars = complexcharacters()

        ' check length
        settoret = True

        ' Length alone is not enough. The loop below must also find at least one uppercase letter,
        ' lowercase letter, digit and special character. Characters outside those groups are
        ' allowed but count for nothing.
        If password.Length < pinlength Then settoret = False

        Dim haslowercase As Boolean
        Dim hasuppercase As Boolean
        Dim hasnumerals As Boolean
        Dim hasspecial As Boolean
        Dim chrtocheck As String

        Dim passwordlen As Integer

        haslowercase = False
        hasuppercase = False
        hasnumerals = False
        hasspecial = False

        ' check contents
        passwordlen = password.Length - 1

        For i = 0 To passwordlen

            chrtocheck = password.Substring(i, 1)

            ' Character-code ranges are 65–90 for A–Z, 97–122 for a–z and 48–57 for 0–9. For
            ' example, with pinlength 8, "Abc1234#" passes, while "abc12345#" fails for lack of an
            ' uppercase letter.
            If (Asc(chrtocheck) >= 65 And Asc(chrtocheck) <= 90) Then
                hasuppercase = True
            ElseIf (Asc(chrtocheck) >= 97 And Asc(chrtocheck) <= 122) Then
                haslowercase = True
            ElseIf (Asc(chrtocheck) >= 48 And Asc(chrtocheck) <= 57) Then
                hasnumerals = True
            ElseIf complexchars.Contains(chrtocheck) Then
                hasspecial = True
            End If
        Next

        settoret = settoret And haslowercase And hasuppercase And hasnumerals And hasspecial

        ispasswordcomplex = settoret

    End Function

    'return 255 if a duplicate is found
    Public Function duplicatepin(ByVal newpin As String, ByVal ignoreuser As Integer) As Integer
        Dim userindex As Byte
        duplicatepin = 0
        ' Starts at 1, so the unknown user's blank PIN never counts. Returns 255 on any match
        ' other than ignoreuser, and 0 otherwise.
        For userindex = 1 To member.Count - 1
            If newpin = member(userindex).pin And Not userindex = ignoreuser Then
                duplicatepin = 255
            End If
        Next
    End Function

    'return 255 if a duplicate is found
    Public Function duplicatename(ByVal newname As String, ByVal ignoreuser As Integer) As Integer
        Dim userindex As Byte
        duplicatename = 0
        ' Starts at 0, so the unknown user's name counts as taken too.
        For userindex = 0 To member.Count - 1
            If newname = member(userindex).name And Not userindex = ignoreuser Then
                duplicatename = 255
            End If
        Next
    End Function

    'return 255 if a duplicate is found
    Public Function duplicateactualname(ByVal newname As String, ByVal ignoreuser As Integer) As Integer
        Dim userindex As Byte
        duplicateactualname = 0
        For userindex = 0 To member.Count - 1
            If newname = member(userindex).actualname And Not userindex = ignoreuser Then
                duplicateactualname = 255
            End If
        Next
    End Function

    'return 255 if a duplicate is found
    Public Function duplicateusertypename(ByVal newname As String, ByVal ignoreuser As Integer) As Integer
        Dim userindex As Byte
        duplicateusertypename = 0
        For userindex = 0 To usertype.Count - 1
            If newname = usertype(userindex).name And Not userindex = ignoreuser Then
                duplicateusertypename = 255
            End If
        Next
    End Function

    Public Function disablingpin() As String
        Dim returnpin As String
        ' A string of pinlength zeros; for example, 4 gives "0000". Under network authorisation it
        ' is "".
        Dim comparepin As String = New String("0"c, users.pinlength)
        If selectiontype = selectiontypes.networkauthorisation Then
            returnpin = "" ' This disabling pin disable auto login
        Else
            returnpin = comparepin
        End If
        Return returnpin
    End Function

    ''' <summary>
    ''' foundat ends one higher than the member index, for example 2 for the engineer at index 1.
    ''' The built-in tag list is consulted only while the engineer row has no tag id. Otherwise the
    ''' last member with this tag that is active, or at the lockout count, wins. With userlockout 0
    ''' any inactive member qualifies, since failedlogin &gt;= 0 always holds. Returns True when
    ''' something was found.
    ''' </summary>
    Public Function findtagid(ByVal testtagid As String, ByRef foundat As Integer) As Boolean
        Dim TagIDs As String() = {"<engineer-tag-01>", _
                                  "<engineer-tag-02>", _
                                  "<engineer-tag-03>", _
                                  "<engineer-tag-04>", _
                                  "<engineer-tag-05>", _
                                  "<engineer-tag-06>", _
                                  "<engineer-tag-07>", _
                                  "<engineer-tag-08>", _
                                  "<engineer-tag-09>", _
                                  "<engineer-tag-10>", _
                                  "<engineer-tag-11>", _
                                  "<engineer-tag-12>", _
                                  "<engineer-tag-13>"}
        Dim memberindex As Integer

        ' Find tag id
        foundat = -1
        If member(1).tagid = "" AndAlso TagIDs.Contains(testtagid) Then
            ' engineer can log in on a clean database
            foundat = 2
            factoryengineerloggedin = True
        Else

            For memberindex = 0 To member.Count - 1
                If member(memberindex).tagid = testtagid Then
                    If member(memberindex).active <> 0 Then
                        foundat = memberindex + 1
                    ElseIf member(memberindex).failedlogin >= userlockout Then
                        foundat = memberindex + 1
                    End If
                End If
            Next
        End If

        Return foundat >= 0

    End Function

    'select user type 
    Public Function selectusertype(ByRef user As classusers.classmember, Optional ByVal defaultoption As Boolean = False) As Boolean

        ' Lists only types from position 2 on, so the built-ins at 0 and 1 are never offered. The
        ' array has Count-2 slots; for example, five types give three entries.
        Dim usertypes(users.usertype.Count - 3) As String

        ' exclude the first two standard user types
        Dim usertypeindex As Integer = 2

        For index As Integer = 2 To usertype.Count - 1

            usertypes(index - 2) = usertype(index).name

            If (Not defaultoption) AndAlso usertype(index).name = user.usertype Then
                usertypeindex = index - 2
            End If


        Next

        alist.autolistfromarray(usertypeindex, lang.names(395), usertypes, False, True, False)


        ' usertypeindex is read back after the list closes as the chosen position.
        If alist.action = classalist.actionresult.selected Then
            user.usertype = usertypes(usertypeindex)
        End If

        Return (alist.action = classalist.actionresult.selected)

    End Function


    '****NTLM CODE****
    Public Function refreshftpservice() As Boolean

        Dim ftpservice As Process

        ' Runs the SERVICES command to refresh FTP0: and blocks until it exits. It is called after
        ' changes to the NTLM account details.
        ftpservice = Process.Start("SERVICES", "REFRESH FTP0:")
        ftpservice.WaitForExit()
        ftpservice.Close()

    End Function

    ' in settings check if protection settings has changed - save to database
    Public Sub copyprotectionsettings(ByRef destination As classusers)

        ' Unlike copysettings, this also copies the network-authentication fields but not
        ' protectionlevel. The IP address is rebuilt from its bytes, so the destination gets its
        ' own IPAddress object.
        With destination
            .protectionlevel = Me.protectionlevel
            .selectiontype = Me.selectiontype
            .pinlength = Me.pinlength
            .keeploggedin = Me.keeploggedin
            .maxage = Me.maxage
            .rememberlastuser = Me.rememberlastuser
            .prohibitrecycling = Me.prohibitrecycling
            .userlockout = Me.userlockout
            .fastchange = Me.fastchange
            .pinresetonly = Me.pinresetonly
            .netauthserverdomain = Me.netauthserverdomain
            .netauthserverip = New System.Net.IPAddress(Me.netauthserverip.GetAddressBytes())
            .netauthsharedpass = Me.netauthsharedpass
        End With

    End Sub

    ' compare existing in settings (index 0) with saved copy (index 1)
    Public Function protectionsettingsdifferent(ByRef comparedto As classusers, ByRef checksettings As Boolean, _
                                                Optional ByRef checknetauthdomain As Boolean = False, _
                                                Optional ByRef checknetauthserverip As Boolean = False, _
                                                Optional ByRef checknetauthpass As Boolean = False) As Boolean
        ' checksettings gates the policy fields, and each network field has its own switch.
        ' protectionlevel is never compared, userlockout is ignored under network authorisation,
        ' and IP addresses are compared as strings.
        Dim diff As Boolean = False
        If checksettings Then
            If comparedto.selectiontype <> selectiontype Then diff = True
            If comparedto.pinlength <> pinlength Then diff = True
            If comparedto.keeploggedin <> keeploggedin Then diff = True
            If comparedto.maxage <> maxage Then diff = True
            If comparedto.rememberlastuser <> rememberlastuser Then diff = True
            If comparedto.prohibitrecycling <> prohibitrecycling Then diff = True
            If comparedto.userlockout <> userlockout And Not (selectiontype = selectiontypes.networkauthorisation) Then diff = True
            If comparedto.fastchange <> fastchange Then diff = True
            If comparedto.pinresetonly <> pinresetonly Then diff = True
        End If
        If checknetauthdomain And Not (comparedto.netauthserverdomain = netauthserverdomain) Then diff = True
        If checknetauthserverip And Not (comparedto.netauthserverip.ToString = netauthserverip.ToString) Then diff = True
        If checknetauthpass And Not (comparedto.netauthsharedpass = netauthsharedpass) Then diff = True
        Return diff
    End Function

    ' currently logged in user
    Public Function loggedinuser() As classmember
        ' loggedin 0 returns the unknown-user entry, not Nothing.
        Return member(loggedin)
    End Function

    ' find user by actual name
    Public Function findactualname(ByVal actualname As String) As Integer
        ' Returns the first match, does not skip index 3, and returns -1 when nothing matches.
        For index As Integer = 0 To member.Count - 1
            If member(index).actualname = actualname Then
                Return index
            End If
        Next
        Return -1
    End Function

    ' login user
    Public Sub loginuser(ByVal userindex As Integer, Optional ByVal authorisedusing As String = "")
        ' A nonzero index stamps the login time and becomes lastloggedin. The failure count is
        ' cleared even for index 0. The cfr log entry is skipped when the same user is selected
        ' again or when index 0 is set; for example, calling with 4 while loggedin is already 4
        ' writes nothing.
        Dim prevloggedin As Byte = loggedin

        loggedin = CByte(userindex)

        If users.loggedin Then
            users.timeloggedin = DateTime.Now
            users.lastloggedin = users.loggedin
        End If

        ' lockout code - reset failed login
        member(users.loggedin).failedlogin = 0

        If users.loggedin = prevloggedin Or users.loggedin = 0 Then Exit Sub

        ' log user login in syslog
        If protectionlevel = protectionlevels.cfr Then
            syslog.add(classsyslog.types.user, users.loggedinuser().name, "User logged in." + authorisedusing)
        End If


    End Sub

    ' logout user

    Public Sub logoutuser()
        ' A no-op when nobody is logged in, so lastloggedin and the time stamp keep the real last
        ' user.
        If users.loggedin = 0 Then Exit Sub
        If users.protectionlevel = protectionlevels.cfr Then
            syslog.add(classsyslog.types.user, users.loggedinuser().name, "User logged out.")
        End If
        users.timeloggedin = DateTime.Now
        users.lastloggedin = users.loggedin
        users.loggedin = 0
    End Sub

    'create new user from setup menu
    Public Function createnewuser(ByRef newuser As classusers.classmember, ByVal showcfrwarning As Boolean, ByVal checkduplicate As Boolean, Optional ByVal setusertype As String = "") As Boolean

        ' if setupdata flagged create a user type rather than data

        Dim stepsdone As Boolean = True

        ' first set user name
        alphain.title = lang.names(165)
        ' Walks through the steps for a new account: name (5 to 24 characters, lower case),
        ' duplicate check, display name, duplicate check, PIN (only below cfr and not in network
        ' mode), type, and, for high and cfr, the review form. Any quit or duplicate stops the
        ' remaining steps. Only newuser is filled in; nothing is added to the list or table here.
        alphain.caption = lang.names(160) + ":"
        alphain.lcase = True
        alphain.allowcase = False
        alphain.maxtextlen = 24
        alphain.mintextlen = 5

        alphain.text = ""

        alphain.showdialog()

        ' -1 removes the minimum again for every later use of the shared dialog.
        alphain.mintextlen = -1

        If alphain.action = classalphain.alphainaction.quit Then stepsdone = False

        ' save entry
        If stepsdone Then

            ' member.Count matches no existing index, so every member, including the unknown user,
            ' is compared. checkduplicate False skips the check.
            If users.duplicatename(alphain.text, users.member.Count) = 0 Or Not checkduplicate Then
                newuser.name = alphain.text
            Else
                ' ID already taken error...
                msgpopup.showdialog(lang.dialogs(9), _
                                    lang.dialogs(4), _
                                    lang.keyrefs(1) + ",,,", _
                                    8, _
                                    False, False, False, False, False, True)
                stepsdone = False

            End If
        End If


        If stepsdone Then

            ' set user actual name
            alphain.title = lang.names(165)
            alphain.caption = lang.names(396) + ":"
            alphain.maxtextlen = 24
            alphain.mintextlen = 5
            alphain.allowcase = True
            alphain.text = ""

            alphain.showdialog()

            alphain.allowcase = False
            alphain.mintextlen = -1

            If alphain.action = classalphain.alphainaction.quit Then stepsdone = False

        End If

        ' save entry
        If stepsdone Then

            If users.duplicateactualname(alphain.text, users.member.Count) = 0 Or Not checkduplicate Then
                newuser.actualname = alphain.text
            Else
                ' ID already taken error...
                msgpopup.showdialog(lang.dialogs(9), _
                                    lang.dialogs(4), _
                                    lang.keyrefs(16), _
                                    8, _
                                    False, False, False, False, False, True)
                stepsdone = False

            End If
        End If

        ' then set user pin
        If stepsdone And _
           users.protectionlevel < protectionlevels.cfr And _
           Not users.selectiontype = selectiontypes.networkauthorisation Then
            ' enterpin returns -1 on success and 0 on quit. Comparing with 0 turns that into the
            ' step result.
            stepsdone = users.enterpin(newuser.pin, users.member.Count, lang.names(165), False) <> 0
        End If

        ' set user type or if data type set setup type
        If stepsdone And setusertype = "" Then
            ' A type given by the caller is assigned directly, with no list shown.
            stepsdone = users.selectusertype(newuser, True)
        Else
            newuser.usertype = setusertype
        End If

        ' if no errors and user wants to save warn about cfr
        If showcfrwarning And stepsdone And users.protectionlevel >= protectionlevels.high Then

            ' The review form must return Yes for the user to be accepted.
            frmMenuSetupUsersCFRReview.username = newuser.name
            frmMenuSetupUsersCFRReview.actname = newuser.actualname
            If Not (frmMenuSetupUsersCFRReview.ShowDialog() = System.Windows.Forms.DialogResult.Yes) Then stepsdone = False

        End If

        Return stepsdone

    End Function

    ''' <summary>
    ''' One row of the users table. The fields in the region below are the columns written by output
    ''' and read back by loadfromdatabase.
    ''' </summary>
    Public Class classmember

#Region "database row"

        Public i As Long
        Public name As String
        Public actualname As String
        Public usertype As String
        Public pin As String
        Public tagid As String
        Public active As Byte
        ''' <summary>
        ''' Slot 0 is the most recent previous PIN. Only slots 0 to 14 are written, copied and
        ''' compared, and loadfromdatabase replaces the array with 16 slots.
        ''' </summary>
        Public prevpins(20) As String ' 0 starts from lastpin
        Public dob As DateTime
        Public lastpinchange As DateTime
        Public failedlogin As Byte
        Public lockedoutinfo As String

#End Region

        Public Sub New()
            For inewp As Integer = 0 To prevpins.Length - 2
                Dim newp(inewp) As String
            Next

            ' A new member starts active with empty tag and lockout text. Its PIN stays unset
            ' until the caller assigns one.
            tagid = ""
            lockedoutinfo = ""
            active = 1

        End Sub


        ''' <summary>
        ''' Rights come from the first loaded type whose name equals this member's usertype string.
        ''' An unknown name gives NONE.
        ''' </summary>
        Public Function rights() As enumrights
            Dim rightsset As enumrights = enumrights.NONE
            Dim usertypeiterator As classusertype

            For Each usertypeiterator In users.usertype
                If usertype = usertypeiterator.name Then
                    rightsset = usertypeiterator.rights
                    Exit For
                End If
            Next
            Return rightsset
        End Function

        ' pack structure as string 
        Public Function output(ByVal includefieldnames As Boolean, Optional ByVal includename As Boolean = True) As String

            ' Builds one of two SQL fragments. With field names, it builds "column=value" pairs
            ' for an update. Without them, it builds bare values in the column order add inserts.
            ' Text uses SQL.FormatString or doubled apostrophes, and the previous PINs are joined
            ' with tabs. includename False leaves the name out. The last trailing comma is cut off
            ' at the end.
            Dim outputstr As String = ""

            If includefieldnames Then

                If includename Then
                    outputstr = "name='" + SQL.FormatString(name) + "',"
                End If
                outputstr = outputstr + "actualname='" + SQL.FormatString(actualname) + "',"
                outputstr = outputstr + "usertype='" + SQL.FormatString(usertype) + "',"
                outputstr = outputstr + "pin='" + Replace(pin, "'", "''") + "',"
                outputstr = outputstr + "tagid='" + Replace(tagid, "'", "''") + "',"
                outputstr = outputstr + "active=" + active.ToString + ","

                outputstr = outputstr + "prevpins='"
                For index As Byte = 0 To 14
                    ' In VB comparing a string with Nothing treats "" as equal, so empty slots are
                    ' skipped as well as unset ones. For example, slots "1234" and "5678" are
                    ' written as 1234, tab, 5678.
                    If Not prevpins(index) = Nothing Then
                        outputstr = outputstr + Replace(prevpins(index).ToString, "'", "''") + ControlChars.Tab
                    End If
                Next

                If Not prevpins(0) = Nothing Then
                    outputstr = outputstr.TrimEnd(New Char() {ControlChars.Tab})
                End If

                outputstr = outputstr + "',"

                outputstr = outputstr + "dob='" + SQL.FormatDateAsString(dob) + "',"
                outputstr = outputstr + "lastpinchange='" + SQL.FormatDateAsString(lastpinchange) + "',"
                outputstr = outputstr + "failedlogins=" + failedlogin.ToString + ","
                outputstr = outputstr + "lockedoutinfo='" + Replace(lockedoutinfo, "'", "''") + "',"

                outputstr = outputstr + "i=" + i.ToString + ","

            Else

                If includename Then
                    outputstr = "'" + SQL.FormatString(name) + "',"
                End If
                outputstr = outputstr + "'" + SQL.FormatString(actualname) + "',"
                outputstr = outputstr + "'" + SQL.FormatString(usertype) + "',"
                outputstr = outputstr + "'" + Replace(pin, "'", "''") + "',"
                outputstr = outputstr + "'" + Replace(tagid, "'", "''") + "',"
                outputstr = outputstr + active.ToString + ","

                outputstr = outputstr + "'"
                For index As Byte = 0 To 14
                    If Not prevpins(index) = Nothing Then
                        outputstr = outputstr + Replace(prevpins(index).ToString, "'", "''") + ControlChars.Tab
                    End If
                Next

                If Not prevpins(0) = Nothing Then
                    outputstr = outputstr.TrimEnd(New Char() {ControlChars.Tab})
                End If

                outputstr = outputstr + "',"

                outputstr = outputstr + "'" + SQL.FormatDateAsString(dob) + "',"
                outputstr = outputstr + "'" + SQL.FormatDateAsString(lastpinchange) + "',"
                outputstr = outputstr + failedlogin.ToString + ","
                outputstr = outputstr + "'" + Replace(lockedoutinfo, "'", "''") + "',"
                outputstr = outputstr + i.ToString + ","
            End If

            ' Drops the comma left after the last value.
            outputstr = outputstr.Substring(0, outputstr.Length - 1)
            Return outputstr

        End Function ' convert to string for writing to db

        ' copy 
        Public Sub copycontents(ByRef dest As classmember)
            ' Writes into the destination's existing prevpins array, so that array needs at least
            ' 15 slots.
            dest.name = name
            dest.actualname = actualname
            dest.pin = pin
            For pinnumber As Integer = 0 To 14
                dest.prevpins(pinnumber) = prevpins(pinnumber)
            Next
            dest.tagid = tagid
            dest.dob = dob
            dest.usertype = usertype
            dest.lastpinchange = lastpinchange
            dest.active = active
            dest.failedlogin = failedlogin
            dest.lockedoutinfo = lockedoutinfo
            dest.i = i
        End Sub

        ' check if different
        Public Function different(ByRef comparedto As classmember) As Boolean
            ' failedlogin and lockedoutinfo are not compared, which is why edit does not write
            ' changes limited to them.
            Dim foundchange As Boolean = False
            If Not (name = comparedto.name) Then foundchange = True
            If Not (actualname = comparedto.actualname) Then foundchange = True
            If Not (pin = comparedto.pin) Then foundchange = True
            For index As Integer = 0 To 14
                If Not (prevpins(index) = comparedto.prevpins(index)) Then foundchange = True
            Next
            If Not (tagid = comparedto.tagid) Then foundchange = True
            If Not (usertype = comparedto.usertype) Then foundchange = True
            If Not (dob = comparedto.dob) Then foundchange = True
            If Not (lastpinchange = comparedto.lastpinchange) Then foundchange = True
            If Not (i = comparedto.i) Then foundchange = True
            If Not (active = comparedto.active) Then foundchange = True
            Return foundchange
        End Function

        ' save user to disk
        Public Function save(Optional ByVal keepdbopen As Boolean = False) As Boolean

            ' Updates the row matching i. keepdbopen lets a caller that is still using the
            ' database, such as loadfromdatabase, keep it open.
            Const tablename As String = "users"

            SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
            SQL.Edit_Table(tablename, output(True), "i='" + i.ToString + "'")
            If Not keepdbopen Then SQL.DB_Open(False)

            ' An active member whose type has DATA gets its NTLM details set and the FTP service
            ' refreshed. Any active value other than 1 leads to NTLMDeleteUser, so deactivating or
            ' locking out a member removes its NTLM entry on the next save.
            If active = 1 Then
                '****NTLM CODE****
                If rights() And enumrights.DATA Then
                    NTLMSetUserInfo(name, pin)
                    users.refreshftpservice()
                End If
            Else
                NTLMDeleteUser(name)
            End If

            Return True

        End Function


        Public Function returnApprovalLevel() As enumapprovals

            ' Uses the first type with a matching name. An unknown type gives NONE.
            Dim usertypeIndex As Integer = -1
            For items As Integer = 0 To users.usertype.Count - 1
                If users.usertype(items).name = usertype Then
                    usertypeIndex = items
                    Exit For
                End If
            Next

            If usertypeIndex > -1 Then
                Return users.usertype(usertypeIndex).approval
            End If

            Return enumapprovals.NONE

        End Function


        ' approvals - classapproval
        ' 0 = none
        ' 1 = submiter
        ' 2 = reviewer
        ' 3 = approver

    End Class

    ''' <summary>
    ''' One row of the usertypes table, looked up by name from classmember.
    ''' </summary>
    Public Class classusertype

#Region "database row"
        Public i As Long
        Public name As String
        Public active As Byte
        Public rights As enumrights
        Public approval As enumapprovals
#End Region

#Region "misc functions"

        ' pack structure as string 
        Public Function output(ByVal includefieldnames As Boolean, Optional ByVal includename As Boolean = True) As String

            Dim outputstr As String = ""

            If includefieldnames Then

                ' The field-name form begins with the key i. The plain form's value order matches
                ' the column list in addtype.
                outputstr = "i=" + i.ToString + ","
                If includename Then outputstr = outputstr + "name='" + SQL.FormatString(name) + "',"
                outputstr = outputstr + "active=" + Convert.ToByte(active).ToString + ","
                outputstr = outputstr + "rights=" + Convert.ToByte(rights).ToString + ","
                outputstr = outputstr + "approval=" + Convert.ToByte(approval).ToString

            Else

                outputstr = outputstr + i.ToString + ","
                If includename Then outputstr = outputstr + "'" + SQL.FormatString(name) + "',"
                outputstr = outputstr + Convert.ToByte(active).ToString + ","
                outputstr = outputstr + Convert.ToByte(rights).ToString + ","
                outputstr = outputstr + Convert.ToByte(approval).ToString

            End If

            Return outputstr

        End Function ' convert to string for writing to db

        ' copy 
        Public Sub copycontents(ByRef dest As classusertype)
            dest.i = i
            dest.name = name
            dest.active = active
            dest.rights = rights
            dest.approval = approval
        End Sub

        ' check if different after edit
        Public Function different(ByRef comparedto As classusertype, Optional ByVal ignorenamechange As Boolean = False) As Boolean
            Dim foundchange As Boolean = False
            If Not i = comparedto.i Then foundchange = True
            If Not active = comparedto.active Then foundchange = True
            If Not (name = comparedto.name) And Not ignorenamechange Then foundchange = True
            If Not rights = comparedto.rights Then foundchange = True
            If Not approval = comparedto.approval Then foundchange = True

            Return foundchange

        End Function

#End Region

#Region "database"

        ' save user type to disk
        Public Function save(Optional ByVal keepdbopen As Boolean = False) As Boolean

            Const tablename As String = "usertypes"

            SQL.DB_Open(True, SQL.dbCONFIG, SQL.dbCONFIGpass)
            ' Updates the row matching i, with the same keepdbopen rule as classmember.save.
            SQL.Edit_Table(tablename, output(True), "i='" + i.ToString + "'")
            If Not keepdbopen Then SQL.DB_Open(False)
            Return True

        End Function

#End Region

#Region "privileges"

        Public Sub New()
            active = 1
            name = ""
            active = 1
            ' New types start with no rights at the lowest approval level, not NONE.
            approval = enumapprovals.SUBMITTER ' lowest approval
            rights = enumrights.NONE ' no rights
        End Sub

#End Region

        Public Function approvalstring() As String


            ' The approval value is used as a position in this list. For example, REVIEWER (2)
            ' gives "reviewer", and anything above APPROVER gives "error".
            Dim approvalstr As String = "none,submitter,reviewer,approver"
            Dim approvalarray As String()

            approvalarray = approvalstr.Split(New Char() {","c})

            If approval <= enumapprovals.APPROVER Then
                Return approvalarray(approval)
            Else
                Return "error"
            End If

        End Function

    End Class

    ''' <summary>
    ''' Ordered so that a higher value is a higher approval level, matching the list in
    ''' approvalstring.
    ''' </summary>
    Public Enum enumapprovals As Byte
        NONE = 0
        SUBMITTER = 1
        REVIEWER = 2
        APPROVER = 3

    End Enum

    ''' <summary>
    ''' Bit flags combined with Or and removed with Xor, as in initialiseusertypes. ALL is 255,
    ''' every bit set, and rights are stored as a byte.
    ''' </summary>
    Public Enum enumrights As Byte
        NONE = 0 ' allow nothing - new user type
        READ = 1 ' allow viewing but not changing some settings under particular menus - same as real time plus
        CHANGEMETHOD = 2 ' allow user to change the following values under method: zero and spans (CFR required)
        EDITMETHOD = 4 ' allow user to edit all method values (except data capture values)
        ZERO = 8
        SPAN = 16
        DATA = 32
        SETUP = 64
        MAINTENANCE = 128 ' edit and change maintenance schedule as required 
        ALL = 255 ' set all rights - engineer level only
        ' The names the menus test: the Calibration menu needs zero or span, the Setup menu setup or method editing
        CALIBRATION = ZERO Or SPAN : factorycalibration = SPAN : digipolcfgfunctions = SETUP : digipoldatafunctions = EDITMETHOD
    End Enum

    ' Default members (initialisemembers) and user types (initialiseusertypes) the code names by index
    Public Enum special As Byte
        maintenance = 2 ' administrator
        spanuser = 3 ' calibrator
        zerouser = 4 ' operator
    End Enum
    Public Enum enumusertype As Byte
        admin = 2
    End Enum

    Public Enum drawlogged_result As Integer
        unknown = 0
        loggedin = 1
        loggedout = 2
    End Enum

End Class
