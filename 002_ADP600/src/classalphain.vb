''' <summary>
''' Carries public settings and results for a text entry prompt, with length limits, case, entry
''' type, network icon, caption and title, plus the chosen action. showdialog shows frm_UIAlphaEntry
''' modally and returns its DialogResult.
''' </summary>
Public Class classalphain


    Public maxtextlen As Integer
    Public mintextlen As Integer
    Public action As AlphaInAction
    Public allowcase As Boolean
    Public lcase As Boolean
    Public text As String
    Public note As String
    Public allowrfid As Boolean
    Public caption As String
    Public allownull As Boolean = False
    Public allowfilerestricted As Boolean = True
    Public showchange As Boolean = False
    Public loggedinrfid As Boolean
    Public shownetworkicon As enumNetworkIcon
    Public entrytype As enumEntryTypes = enumEntryTypes.show
    Public title As String
    Public enum AlphaInAction As Byte
        Quit = 0
        Enter = 1
        Change = 2
    End Enum
    Public Enum enumEntryTypes As Byte
        Show = 0
        Hide = 1
        RevealLastChr = 2
    End Enum
    ''' <summary>
    ''' Combined values add bits to White: Grey 3 is 1 plus updown 2, WhiteSlashed 5 is 1 plus flash
    ''' 4, and GreySlashed 7 sets all three bits.
    ''' </summary>
    Public Enum enumNetworkIcon As Byte
        None = 0
        White = 1
        WhiteSlashed = 5
        Grey = 3
        GreySlashed = 7
        updown = 2 ' bit picking the grey row of the icon strip
        flash = 4 ' bit picking the slashed column
    End Enum

    Function showdialog() As DialogResult
        showdialog = frm_UIAlphaEntry.ShowDialog
    End Function


End Class
