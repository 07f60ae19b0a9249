''' <summary>
''' Holds the settings for one modal popup message, shows them through frm_UIPopupMessage, and
''' returns the value left in result. Both show methods follow the same order: copy their arguments
''' into the public fields, pad the comma-separated soft key captions to four entries, set the soft
''' key icons and exit flags, then call ShowDialog and read result once it returns. showdialog
''' clears every soft key icon and lets the caller choose each exit condition. showdialogicons sets
''' the four icons, always turns the two FTDI exits off and the idle exit on, and narrows the result
''' to a Byte. A call overwrites any settings left on the instance by an earlier call.
''' </summary>
Public Class classmsgpopup

    Public title As String
    Public message As String
    Public softCaptions() As String
    ''' <summary>
    ''' Declared with upper bound 3, so it has four elements, indexes 0 to 3, one per soft key.
    ''' </summary>
    Public softIcons(3) As Integer  '0: no icon, 1:ok icon, 2:cross icon
    Public icon As Byte
    ''' <summary>
    ''' Both show methods read this only after the form has closed.
    ''' </summary>
    Public result As Integer
    Public waitforkeyrelease As Boolean
    Public exitonrfid As Boolean
    Public exitonftdiempty As Boolean
    Public exitonftdisingle As Boolean
    Public exitontick As Boolean
    Public exitonidle As Boolean

    Public Const ICON_NONE As Byte = 0
    Public Const ICON_INFO As Byte = 1
    Public Const ICON_INFOGREEN As Byte = 2
    Public Const ICON_INFORED As Byte = 3
    Public Const ICON_QUESTION As Byte = 4
    Public Const ICON_QUESTIONGREEN As Byte = 5
    Public Const ICON_QUESTIONRED As Byte = 6
    Public Const ICON_WARNING As Byte = 7
    Public Const ICON_WARNINGGREEN As Byte = 8
    Public Const ICON_WARNINGRED As Byte = 9
    Public Const ICON_USBDISCONNECT As Byte = 10
    Public Const ICON_USBCONNECT As Byte = 11
    ' The names callers give the icon (the ICON_ codes) and the key pressed (the OPT codes below)
    Public Enum msgicon As Byte
        none = ICON_NONE
        info = ICON_INFO
        question = ICON_QUESTION
        warning = ICON_WARNING
        [error] = ICON_WARNINGRED
    End Enum
    Public Enum buttontypes As Byte
        YesNo = ICON_QUESTION
    End Enum
    Public Enum ipopuptype As Byte
        typeok = ICON_INFO
        typeyesno = ICON_QUESTION
    End Enum
    ''' <summary>
    ''' key1 and key2 take the values of OPTA and OPTB, so a returned result can be compared against
    ''' either set of names.
    ''' </summary>
    Public Enum msgresult As Integer
        key1 = OPTA
        key2 = OPTB
    End Enum

    '------------------------------------------------------------------------------
    ' Soft key MSG code: 8 BITS (LEFT to RIGHT: 1, 2, 4, 8, 16, 32, 64, 128))
    ' BIT:3: Opt A 
    ' BIT:2: Opt B
    ' BIT:1: Opt C
    ' BIT:0: Not Used
    ' BIT:5: Quit Key
    ' BIT:6: RFID Key
    ' BIT:7: 1 Sec Timer Key
    ' BIT:8: FT Empty
    ' BIT:9: One count
    '------------------------------------------------------------------------------
    Public Const OPTA As Integer = 1
    ''' <summary>
    ''' Each value is a different power of two, so codes can be combined with Or and tested with
    ''' And.
    ''' </summary>
    Public Const OPTB As Integer = 2
    Public Const OPTC As Integer = 4
    Public Const OPTQUIT As Integer = 32
    Public Const OPTRFID As Integer = 64
    Public Const OPTTICK As Integer = 128
    Public Const OPTRFIDEMPTY As Integer = 256
    Public Const OPTRFIDSINGLE As Integer = 512

    Function showdialog(ByVal title As String, ByVal message As String, Optional ByVal softkeys As String = "", Optional ByVal icon As Byte = ICON_NONE, _
                        Optional ByVal waitforkeyrelease As Boolean = False, Optional ByVal exitonrfid As Boolean = False, Optional ByVal exitontick As Boolean = False, Optional ByVal exitonftdiempty As Boolean = False, _
                        Optional ByVal exitonftdisingle As Boolean = False, Optional ByVal exitonidle As Boolean = True) As Integer
        Dim ubnd As Integer
        Me.title = title
        Me.message = message
        Me.icon = icon
        ' An empty softkeys gives one empty entry, so ubnd is 0. For "Yes,No", ubnd is 1 and
        ' entries 2 and 3 are filled with "". With more than four captions, the array is left as
        ' it is.
        Me.softCaptions = softkeys.Split(",")
        ubnd = UBound(Me.softCaptions)
        If ubnd < 3 Then
            ' Preserve keeps the captions already split while the array grows to index 3.
            ReDim Preserve Me.softCaptions(3)
            For i As Integer = ubnd + 1 To 3
                Me.softCaptions(i) = ""
            Next
        End If
        ' Clears any icons left on this instance by an earlier showdialogicons call.
        Me.softIcons(0) = 0
        Me.softIcons(1) = 0
        Me.softIcons(2) = 0
        Me.softIcons(3) = 0
        ' Execute on open
        Me.waitforkeyrelease = waitforkeyrelease
        Me.exitonrfid = exitonrfid
        Me.exitontick = exitontick
        Me.exitonftdiempty = exitonftdiempty
        Me.exitonftdisingle = exitonftdisingle
        Me.exitonidle = exitonidle

        ' Blocks until the form closes, so result is read only after the popup is done.
        frm_UIPopupMessage.ShowDialog()
        showdialog = Me.result
    End Function

    Function showdialogicons(ByVal title As String, ByVal message As String, ByVal softkeys As String, ByVal icon As Byte, _
                             Optional ByVal waitforkeyrelease As Boolean = False, Optional ByVal exitonrfid As Boolean = False, Optional ByVal exitontick As Boolean = False, _
                             Optional ByVal softicon0 As Integer = 0, Optional ByVal softicon1 As Integer = 0, Optional ByVal softicon2 As Integer = 0, _
                             Optional ByVal softicon3 As Integer = 0) As Byte
        Dim ubnd As Integer
        Me.title = title
        Me.message = message
        Me.icon = icon
        Me.softCaptions = softkeys.Split(",")
        ubnd = UBound(Me.softCaptions)
        If ubnd < 3 Then
            ReDim Preserve Me.softCaptions(3)
            For i As Integer = ubnd + 1 To 3
                Me.softCaptions(i) = ""
            Next
        End If


        Me.softIcons(0) = softicon0
        Me.softIcons(1) = softicon1
        Me.softIcons(2) = softicon2
        Me.softIcons(3) = softicon3

        ' Execute on open
        Me.waitforkeyrelease = waitforkeyrelease
        Me.exitonrfid = exitonrfid
        Me.exitontick = exitontick
        ' These exits are not parameters of this method. Setting them here stops values from an
        ' earlier showdialog call on the same instance from carrying over.
        Me.exitonftdiempty = False
        Me.exitonftdisingle = False
        Me.exitonidle = True
        frm_UIPopupMessage.ShowDialog()

        ' CByte raises an OverflowException if result is outside 0 to 255. For example,
        ' OPTRFIDEMPTY (256) or OPTRFIDSINGLE (512) would raise it.
        showdialogicons = CByte(result)

    End Function

End Class
