''' <summary>
''' Plain holder for one menu's title, title icon, item texts and item icons, copied field by field
''' from the constructor's arguments.
''' </summary>
Public Class classMenusetup
    Public menutitle As String
    Public menutitleicon As Integer
    Public menutext() As String
    Public menuicons() As Integer
    Public Sub New(ByRef _menutitle As String, ByRef _menutitleicon As Integer, ByRef _menutext() As String, ByRef _menuicons() As Integer)
        menutitle = _menutitle
        menutitleicon = _menutitleicon
        menutext = _menutext
        menuicons = _menuicons
    End Sub
End Class
