' Shows and edits the network settings (DHCP on or off, IP address, subnet mask, gateway) that
' live under the Tcpip registry key, as a touch and keyboard menu. Load reads the registry into
' working fields and copies them into backup fields. Menu actions edit only the working fields,
' except that a DHCP change is written and applied at once. On quit, UpdateIPSettingsInRegistry
' writes only the fields that differ from the backups, and the interfaces are restarted if
' anything was written. Mouse, key and idle-timer events all set menus.curpos and menus.action and
' then funnel into MenuActions, while a one-second timer re-reads the registry whenever DHCP is
' on.
Imports System.Net
Imports Microsoft.Win32
Imports ADP600.classmenu
Public Class frmMenuSetupRecordingPortsNetwork
    ''' <summary>
    ''' Handed to menus.presetmenu in SetupMenuItems to build this form's menu items.
    ''' </summary>
    Dim presetmenuindex As Integer = 62
    Dim backuprecord As New classconfig.classrecord
    ''' <summary>
    ''' Working DHCP state, shown by menu item 0. UpdateIPSettingsInRegistry compares it against
    ''' backupdhcpenabled to decide whether to write.
    ''' </summary>
    Dim dhcpenabled As Boolean
    ''' <summary>
    ''' Working addresses shown by menu items 1 to 3. Every path through LoadIPSettingsFromRegistry
    ''' assigns all three on first load, and they must be set before UpdateMenuValues calls ToString
    ''' on them.
    ''' </summary>
    Dim ipadd As IPAddress, subnet As IPAddress, gateway As IPAddress
    ''' <summary>
    ''' Re-reads the registry each second while DHCP is on, so that addresses assigned from outside
    ''' the form appear in the menu.
    ''' </summary>
    WithEvents timerUpdateIPSettings As New Timer
    ''' <summary>
    ''' Last DHCP state known to be in the registry. It is updated after each write, so a repeated
    ''' save with no edits returns False.
    ''' </summary>
    Dim backupdhcpenabled As Boolean
    ''' <summary>
    ''' Last static addresses known to be in the registry. They are compared by text in
    ''' UpdateIPSettingsInRegistry and replaced after each write.
    ''' </summary>
    Dim backupipaddress As IPAddress, backupsubnet As IPAddress, backupgateway As IPAddress
    ''' <summary>
    ''' Sender of the last KeyDown. Further KeyDowns from the same sender are ignored until KeyUp
    ''' clears it, which filters out key auto-repeat.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a touched value, so the Click event that
    ''' follows does not run the action a second time.
    ''' </summary>
    Dim noclickevent As Boolean

#Region "Menu Actions"

    ''' <summary>
    ''' Central dispatcher: acts on menus.action for the item at menus.curpos, handles quitting, and
    ''' otherwise restores the menu state and redraws. Callers set curpos and action first.
    ''' </summary>
    Private Sub MenuActions()
        Dim tempmenus As New classmenu
        Dim tempstring As String = ""
        Dim byteVal As Byte

        'make sure that timer is disabled to stop conflicts
        timerUpdateHeader.Enabled = False
        timerUpdateIPSettings.Enabled = False
        timerIdleExit.Enabled = False

        ' Clears the key-repeat guard, so the next KeyDown after a dialog is not swallowed.
        lastkeydownobject = Nothing

        ' Backup current menu, preventing events kicking in unexpectedly
        menus.backupto(tempmenus)

        ' Items 1 to 3 are hidden while DHCP is on (see UpdateMenuValues), so selecting them does
        ' nothing in that state.
        If (menus.item(menus.curpos).flags And tMenuitemFlags.hidden) = 0 Then
            If (menus.action And classmenu.menuaction.selected) Then

                ' *****************************************         
                ' ******** Specific Menu Functions ********         
                ' *****************************************   
                Select Case menus.curpos

                    Case 0  ' Enable DHCP 
                        ' The choice travels as 0 or 1: CInt(True) is -1, so Math.Abs maps True to
                        ' 1 and False to 0. The value is read back after alist.autolist, and
                        ' assigning it to the Boolean turns any nonzero value into True.
                        byteVal = Math.Abs(CInt(dhcpenabled))
                        alist.autolist(byteVal, menus.item(menus.curpos).name, 2, 2)
                        dhcpenabled = byteVal

                        ' A DHCP change is applied immediately rather than at quit. The new state
                        ' is written, and when DHCP is turned on the interfaces are restarted,
                        ' followed by a one-second pause. The reload then replaces the working
                        ' addresses with whatever the registry holds for the new mode.
                        If backupdhcpenabled <> dhcpenabled Then
                            UpdateIPSettingsInRegistry()
                            If dhcpenabled Then
                                RestartNetworkInterfaces()
                                System.Threading.Thread.Sleep(1000)
                            End If
                            ' The 0/1 form of dhcpenabled indexes the two-word array, so True logs
                            ' "on" and False logs "off".
                            syslog.add(classsyslog.types.alteration, "Network settings changed, DHCP turned " + (New String() {"off", "on"})(Math.Abs(CInt(dhcpenabled))) + ".")
                            LoadIPSettingsFromRegistry()
                        End If

                    Case 1  ' Enter IP Address
                        ' The address dialogs change only the working field, and only when the
                        ' user confirms with enter. Nothing reaches the registry until quit.
                        ipaddressin.title = menus.item(menus.curpos).name
                        ipaddressin.caption = lang.names(101)
                        ipaddressin.address = ipadd
                        ipaddressin.showdialog()
                        If ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                            ipadd = ipaddressin.address
                        End If

                    Case 2  ' Enter Subnet
                        ipaddressin.title = menus.item(menus.curpos).name
                        ipaddressin.caption = lang.names(101)
                        ipaddressin.address = subnet
                        ipaddressin.showdialog()
                        If ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                            subnet = ipaddressin.address
                        End If

                    Case 3  ' Enter Gateway
                        ipaddressin.title = menus.item(menus.curpos).name
                        ipaddressin.caption = lang.names(101)
                        ipaddressin.address = gateway
                        ipaddressin.showdialog()
                        If ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                            gateway = ipaddressin.address
                        End If

                End Select

                ' Reset the menu action
                menus.action = classmenu.menuaction.none

            ElseIf (menus.action And (classmenu.menuaction.left + classmenu.menuaction.right)) Then

                ' **************************************
                ' ******** Specific Menu Functions ********         
                ' *****************************************        

                Select Case menus.curpos

                    ' No item on this form reacts to left or right, so the action is only cleared.
                    Case Else
                        'Do nothing

                End Select

                ' Reset the menu action
                menus.action = classmenu.menuaction.none

            End If

        End If

        ' Check for DMA.
        If (menus.action And classmenu.menuaction.dma) Then

            ' Allow UI updates
        ElseIf (menus.action And classmenu.menuaction.quit) <> 0 Or menus.quittomeasurementdisplay Then
            ' *****************************************         
            ' ******** Specific Quit Functions ********         
            ' *****************************************   

            ' quit the menu
            Dim changes As Boolean

            ' The registry is written only for fields that differ from their backups, and the
            ' interfaces are restarted only when something was written. For example, an unchanged
            ' form quits without a restart.
            changes = UpdateIPSettingsInRegistry()
            If changes Then
                RestartNetworkInterfaces()
                syslog.add(classsyslog.types.alteration, "Network settings changed.")
            End If
            menus.action = classmenu.menuaction.quit
            ' Setting DialogResult on a modal form closes it.
            Me.DialogResult = DialogResult.Cancel

        End If

        ' Restore the backed-up menu as needed
        If menus.action <> classmenu.menuaction.quit Then
            ' Restore the backed-up menu
            menus.restorefrom(tempmenus)
            ' Update menu values
            UpdateMenuValues()
            ' Redraw the buttons
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            ' Update the header
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            ' Kick the idle exit timer
            menus.kickIdleExit(timerIdleExit)
            ' Matches the Load rule: the refresh timer runs only in DHCP mode.
            If dhcpenabled Then
                timerUpdateIPSettings.Enabled = True
            End If
        End If

    End Sub

    Function UpdateIPSettingsInRegistry() As Boolean
        Dim reg As RegistryKey
        Dim changes As Boolean

        changes = False
        ' The key is opened writable because SetValue needs write access.
        reg = Registry.LocalMachine.OpenSubKey("Comm\FEC1\Parms\Tcpip", True)

        ' Check Dhcp parameter.
        If backupdhcpenabled <> dhcpenabled Then
            ' Stored as 1 or 0 through the same Math.Abs(CInt()) mapping used for the menu list.
            reg.SetValue("EnableDHCP", Math.Abs(CInt(dhcpenabled)))
            backupdhcpenabled = dhcpenabled
            changes = True
        End If

        ' Check other parameters if not dhcp enabled.
        If Not dhcpenabled Then
            ' Comparing by text means two separate IPAddress objects with the same address count
            ' as unchanged.
            If backupipaddress.ToString <> ipadd.ToString Then
                reg.SetValue("IPAddress", ipadd.ToString)
                backupipaddress = ipadd
                changes = True
            End If
            If backupsubnet.ToString <> subnet.ToString Then
                reg.SetValue("SubnetMask", subnet.ToString)
                backupsubnet = subnet
                changes = True
            End If
            If backupgateway.ToString <> gateway.ToString Then
                reg.SetValue("DefaultGateway", gateway.ToString)
                backupgateway = gateway
                changes = True
            End If
        End If

        ' The key is closed whether or not anything was written.
        reg.Close()
        Return changes
    End Function

    ''' <summary>
    ''' Stops the TCP server (when enabled in config) before running NDISConfig.exe with "adapter
    ''' rebind FEC1", and starts the server again afterwards. WaitForExit blocks the UI thread until
    ''' the tool ends, so the server restarts only after the rebind has finished.
    ''' </summary>
    Sub RestartNetworkInterfaces()
        ' Stop the tcp component if needed.
        If config.service.networkcomms Then
            TCPServerStop()
        End If
        ' Stop/start network interfaces.
        Dim ret As Process
        ret = New Process
        ret = Process.Start("NDISConfig.exe", "adapter rebind FEC1")
        ret.WaitForExit()
        ret.Dispose()

        ' Restart the tcp component if needed.
        If config.service.networkcomms Then
            TCPServerStart()
        End If
    End Sub

    Sub LoadIPSettingsFromRegistry()
        Dim reg As RegistryKey, ipaddstring As String, subnetstring As String, gatewaystring As String
        Dim regobj As Object
        Dim temp() As Byte = New Byte() {0, 0, 0, 0}

        ' Establish the registry keys.
        reg = Registry.LocalMachine.OpenSubKey("Comm\FEC1\Parms\Tcpip", True)

        ' Check if dhcp is enabled.
        dhcpenabled = reg.GetValue("EnableDHCP", "1")
        If dhcpenabled Then
            ' Get IP Address.
            If EthernetConnected() Then
                Try
                    ipadd = stringarrayiptoipaddress(reg.GetValue("DHCPIPAddress", "0.0.0.0"))
                Catch ex As Exception
                    ipadd = New IPAddress(temp)
                End Try
                ' The stored DHCP values are trusted only when they agree with the address
                ' actually in use; the subnet and gateway are read only in that case.
                If GetIPv4Address() = ipadd.ToString Then
                    Try
                        subnet = stringarrayiptoipaddress(reg.GetValue("DHCPSubnetMask", "0.0.0.0"))
                    Catch ex As Exception
                        subnet = New IPAddress(temp)
                    End Try
                    Try
                        gateway = stringarrayiptoipaddress(reg.GetValue("DHCPDefaultGateway", "0.0.0.0"))
                    Catch ex As Exception
                        gateway = New IPAddress(temp)
                    End Try
                Else
                    ipadd = IPAddress.Parse(GetIPv4Address)
                    subnet = New IPAddress(temp)
                    gateway = New IPAddress(temp)
                End If
            Else
                ipadd = New IPAddress(temp)
                subnet = New IPAddress(temp)
                gateway = New IPAddress(temp)
            End If
        Else
            ' Get IP address.
            regobj = reg.GetValue("IPAddress")
            ' Static values may be stored as a single string or as a multi-string; for a
            ' multi-string only the first entry is used. If the value is absent or of another
            ' type, the field keeps its previous value.
            If TypeOf regobj Is String Then
                ipaddstring = regobj
                ipadd = stringiptoipaddress(ipaddstring)
            ElseIf TypeOf regobj Is String() Then
                Dim temp2() As String = regobj
                ipadd = stringiptoipaddress(temp2(0))
            End If
            ' Get Subnet.
            regobj = reg.GetValue("SubnetMask")
            If TypeOf regobj Is String Then
                subnetstring = regobj
                subnet = stringiptoipaddress(subnetstring)
            ElseIf TypeOf regobj Is String() Then
                Dim temp2() As String = regobj
                subnet = stringiptoipaddress(temp2(0))
            End If
            ' Get Gateway.
            regobj = reg.GetValue("DefaultGateway")
            If TypeOf regobj Is String Then
                gatewaystring = regobj
                gateway = stringiptoipaddress(gatewaystring)
            ElseIf TypeOf regobj Is String() Then
                Dim temp2() As String = regobj
                gateway = stringiptoipaddress(temp2(0))
            End If
        End If
        reg.Close()
    End Sub

#End Region

#Region "Menu Setup"

    ''' <summary>
    ''' Builds the items from the preset and then forces item 0's flags to disabled alone, replacing
    ''' whatever flags the preset gave it. UpdateMenuValues then fills the displayed values and the
    ''' flags for items 1 to 3.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        ' Setup the menu item
        menus.presetmenu(presetmenuindex, init)

        'Disable first menu (time)
        menus.item(0).flags = tMenuitemFlags.disabled

        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Copies the working settings into the item texts. Item 0 uses lang.values(2) when DHCP is off
    ''' and lang.values(3) when it is on. Flags are assigned whole rather than combined, so preset
    ''' flags on items 1 to 3 are replaced. Adding hidden in DHCP mode is what makes MenuActions and
    ''' the Enter, Left, Right and digit keys ignore those items.
    ''' </summary>
    Public Sub UpdateMenuValues()
        ' Set the dhcp parameter.
        menus.item(0).value = lang.values(2 + Math.Abs(CInt(dhcpenabled)))

        ' Update IP Address.
        menus.item(1).value = ipadd.ToString
        ' Update Subnet.
        menus.item(2).value = subnet.ToString
        ' Update Gateway.
        menus.item(3).value = gateway.ToString

        If dhcpenabled Then
            menus.item(1).flags = tMenuitemFlags.disabled + tMenuitemFlags.hidden
            menus.item(2).flags = tMenuitemFlags.disabled + tMenuitemFlags.hidden
            menus.item(3).flags = tMenuitemFlags.disabled + tMenuitemFlags.hidden
        Else
            menus.item(1).flags = tMenuitemFlags.disabled
            menus.item(2).flags = tMenuitemFlags.disabled
            menus.item(3).flags = tMenuitemFlags.disabled
        End If

    End Sub
#End Region

#Region "Form Setup"

    ''' <summary>
    ''' The header timer redraws the title each second; the idle timer is driven by
    ''' menus.setupIdleExit and menus.kickIdleExit.
    ''' </summary>
    WithEvents timerUpdateHeader As New Timer, timerIdleExit As New Timer
    ''' <summary>
    ''' Order matters: the position of each box in this list matches its menu index when
    ''' menus.drawbuttons draws them.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)
    Dim backupmenus As New classmenu

#Region "Form Designer Vars"
    'EVERY ONE OF THESE VARIABLES MUST BE REPEATED EXACTLY AS THEY APPEAR HERE IN THE TEMPLATE.VB FORM
    'Form Designer variables are always stored in alphabetical order when saved

    Friend WithEvents picHeader As New PictureBox
    Friend WithEvents picQuit As New PictureBox
    Friend WithEvents picHome As New PictureBox

    Friend WithEvents picSeparator As New PictureBox

    Friend WithEvents picMenu0 As New PictureBox
    Friend WithEvents picMenu1 As New PictureBox
    Friend WithEvents picMenu2 As New PictureBox
    Friend WithEvents picMenu3 As New PictureBox
    Friend WithEvents picMenu4 As New PictureBox
    Friend WithEvents picMenu5 As New PictureBox
    Friend WithEvents picMenu6 As New PictureBox

#End Region


#Region "Form Code"

    'EVERYTHING AFTER HERE CAN BE UNIQUE TO THE FORM, EXCEPT FOR KEY EVENTS & TIMERS WHICH MUST APPEAR AS PER BELOW.
    Dim headerbitmap As New Bitmap(480, 78)
    ''' <summary>
    ''' These track the bitmaps this form created, so only those are disposed when a button image is
    ''' replaced.
    ''' </summary>
    Dim lastquitbmp As Bitmap = Nothing, lasthomebmp As Bitmap = Nothing

    ''' <summary>
    ''' Stops all timers so no tick runs against a form that is closing.
    ''' </summary>
    Private Sub frmMenuSetupRecordingPortsNetwork_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stop any timers that could still be running.
        timerUpdateHeader.Enabled = False
        timerUpdateIPSettings.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' The registry must be loaded before the backups are copied and before SetupMenuItems formats
    ''' the addresses. The refresh timer starts only after SetupForm has created the controls it
    ''' redraws.
    ''' </summary>
    Private Sub frmMenuSetupRecordingPortsNetwork_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' time entry variable for UI update.
        timerUpdateIPSettings.Interval = 1000
        ' Load general network parameters.
        LoadIPSettingsFromRegistry()
        lastkeydownobject = Nothing
        ' Preset backups.
        backupdhcpenabled = dhcpenabled
        backupipaddress = ipadd
        backupsubnet = subnet
        backupgateway = gateway
        ' Setup menus
        SetupMenuItems(True)
        ' Setup the form
        SetupForm()
        ' Enable timer after form setup.
        If dhcpenabled Then
            timerUpdateIPSettings.Enabled = True
        End If
        ' Start idle exit.
        menus.setupIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Lays out a fixed 480-pixel-wide screen. Menu rows are 76 pixels high at 84-pixel steps (for
    ''' example, picMenu0 at y=94 and picMenu1 at 178). Each row's Tag holds its menu index, and the
    ''' quit and home boxes hold tMenuItemLevels values.
    ''' </summary>
    Public Sub SetupForm()
        Dim i As Integer

        ' *****************************************         
        ' ******** Specific Form Setup Code *******         
        ' ********** Always keep this line ********         
        ' *****************************************           

        picSeparator.Location = New System.Drawing.Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New System.Drawing.Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        picQuit.Tag = tMenuItemLevels.quit

        picHome.Location = New System.Drawing.Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = tMenuItemLevels.home

        picHeader.Location = New System.Drawing.Point(0, 0)
        picHeader.Size = New System.Drawing.Size(480, 78)

        picMenu0.Location = New System.Drawing.Point(16, 94)
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New System.Drawing.Point(16, 178)
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New System.Drawing.Point(16, 262)
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New System.Drawing.Point(16, 346)
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3
     
        picMenu4.Location = New System.Drawing.Point(16, 430)
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New System.Drawing.Point(16, 514)
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New System.Drawing.Point(16, 598)
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6

        ' *****************************************         
        ' **************** Form Color *************  
        ' **** To Change Colors, See Globals.VB ***
        ' ********** Do Not Change Below **********         
        ' *****************************************  

        ' Add the Header
        Me.Controls.Add(picHeader)

        ' Add the menu
        Me.Controls.Add(picMenu0)
        Me.Controls.Add(picMenu1)
        Me.Controls.Add(picMenu2)
        Me.Controls.Add(picMenu3)
        Me.Controls.Add(picMenu4)
        Me.Controls.Add(picMenu5)
        Me.Controls.Add(picMenu6)

        'Add the wrapper
        Me.Controls.Add(picSeparator)

        'Add the bottom buttons
        Me.Controls.Add(picQuit)
        Me.Controls.Add(picHome)

        ' Form Backcolour
        Me.BackColor = mainbackcolour

        'Separator Colour
        picSeparator.BackColor = separatorcolor

        ' Add menus to the list
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Setup visible based on the number of menus
        For i = 0 To picMenuItems.Count - 1
            ' Only as many rows are shown as the menu has items; the rest stay hidden.
            picMenuItems.Item(i).Visible = (i < menus.count)
        Next

        ' Set the menu buttons
        menus.drawbuttons(picQuit, picHome, picMenuItems)
        ' The header is drawn once straight away, so it does not stay blank until the first
        ' one-second tick.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Draws a fresh quit button bitmap in the given pressed or released state. The previous image
    ''' is disposed only if it is the bitmap this method created last time, so an image set
    ''' elsewhere is never disposed here.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim buttonbmp As New Bitmap(picQuit.Width, picQuit.Height)

        ' draw quit button
        drawiconbutton(buttonbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        ' add to picture box
        Dim oldbmp As Image = picQuit.Image
        picQuit.Image = buttonbmp
        If oldbmp IsNot Nothing AndAlso oldbmp Is lastquitbmp Then oldbmp.Dispose()
        lastquitbmp = buttonbmp
    End Sub

    ''' <summary>
    ''' Same pattern as updateQuitButton, applied to the home button.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbmp As New Bitmap(picHome.Width, picHome.Height)

        ' draw home button
        drawiconbutton(buttonbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        ' add to picture box
        Dim oldbmp As Image = picHome.Image
        picHome.Image = buttonbmp
        If oldbmp IsNot Nothing AndAlso oldbmp Is lasthomebmp Then oldbmp.Dispose()
        lasthomebmp = buttonbmp
    End Sub

    ''' <summary>
    ''' For menu rows, a touch on the value area runs the action at once and sets noclickevent so
    ''' the following Click is ignored. Otherwise the row is only drawn as pressed. The quit and
    ''' home buttons are only drawn pressed here; their action runs on Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False ' Reset the sel button click event
        If buttonid >= 0 And buttonid <> tMenuItemLevels.toprow Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            ' Change the image to make it looked pressed
            menus.picMenuUpDown(sender, tMenuupDownState.down)
        ElseIf buttonid = tMenuItemLevels.quit Then
            updateQuitButton(tMenuupDownState.down, picQuit)
        ElseIf buttonid = tMenuItemLevels.home Then
            updateHomeButton(tMenuupDownState.down, picHome)
        End If
    End Sub

    ''' <summary>
    ''' The idle timer is disabled first and re-armed only for menu rows, so after releasing quit or
    ''' home it stays off while the Click handler quits.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If buttonid >= 0 And buttonid <> tMenuItemLevels.toprow Then
            menus.picMenuUpDown(sender, tMenuupDownState.up)
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = tMenuItemLevels.quit Then
            updateQuitButton(tMenuupDownState.up, picQuit)
        ElseIf buttonid = tMenuItemLevels.home Then
            updateHomeButton(tMenuupDownState.up, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Quit and home both set the quit action, and home also ORs homepress into
    ''' quittomeasurementdisplay. A menu row selects its own index. The top row resets the position
    ''' to 0 with no action and skips MenuActions. Passing Nothing as e is fine, because e is not
    ''' used.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click, picQuit.Click

        If Not noclickevent Then
            Dim buttonid As Integer = menus.buttonid(sender)
            If buttonid = tMenuItemLevels.quit Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = tMenuItemLevels.home Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> tMenuItemLevels.toprow Then
                menus.curpos = buttonid
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If
            If buttonid <> tMenuItemLevels.toprow Then
                'ensure top row nav buttons aren't activated here
                MenuActions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also called directly from SetupForm and MenuActions to redraw the header immediately.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' KeyDown only prepares the action; KeyUp completes it. Escape (with Shift for home) shows the
    ''' pressed quit or home button. Keys 1 to 9 select item key minus 1: if count is 4, key 4
    ''' passes the check 4 &lt;= 4 and sets curpos to 3.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

        End Select

        ' The idle timer is not restarted once a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Finishes what KeyDown started. Escape clicks quit or home. Enter selects the current item
    ''' unless it is hidden. Left and Right act only on items flagged left_right that are not
    ''' hidden. Up and Down move the highlight. A digit runs MenuActions with the selection that
    ''' KeyDown set.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim ex As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                If (menus.item(menus.curpos).flags And tMenuitemFlags.hidden) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                If (menus.item(menus.curpos).flags And tMenuitemFlags.left_right) <> 0 And Not ((menus.item(menus.curpos).flags And tMenuitemFlags.hidden) <> 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And tMenuitemFlags.left_right) <> 0 And Not ((menus.item(menus.curpos).flags And tMenuitemFlags.hidden) <> 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If


            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)

            Case Keys.D0 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count And Not ((menus.item(menus.curpos).flags And tMenuitemFlags.hidden) <> 0) Then
                    MenuActions()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' On idle timeout, menus.actionIdleExit runs first, then a Home click is simulated.
    ''' noclickevent is cleared so the simulated click is not suppressed.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Runs every 1000 ms (interval set in Load) only while DHCP is on: reloads the settings,
    ''' refreshes the item texts and flags, and redraws.
    ''' </summary>
    Private Sub timerUpdateIPSettings_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateIPSettings.Tick
        LoadIPSettingsFromRegistry()
        UpdateMenuValues()
        menus.drawbuttons(picQuit, picHome, picMenuItems)
    End Sub

#End Region

#End Region

End Class
