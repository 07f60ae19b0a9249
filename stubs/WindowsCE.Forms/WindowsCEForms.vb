' Stands in for Microsoft.WindowsCE.Forms (.NET Compact Framework): only the members 002_ADP600 calls,
' InputPanel (the on-screen keyboard, which a desktop has no need of) and LogFont with its enums.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits System.ComponentModel.Component

        ''' <summary>
        ''' Only stores the value in this stub; on a device, setting Enabled to True shows the
        ''' on-screen keyboard and False hides it.
        ''' </summary>
        Public Property Enabled As Boolean

        Public Sub New(container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class LogFont
        Public Height As Integer
        Public Width As Integer
        Public Escapement As Integer
        Public Orientation As Integer
        Public Weight As LogFontWeight
        Public Italic As Byte
        Public Underline As Byte
        Public StrikeOut As Byte
        Public CharSet As LogFontCharSet
        Public OutPrecision As LogFontPrecision
        Public ClipPrecision As LogFontClipPrecision
        Public Quality As LogFontQuality
        Public PitchAndFamily As LogFontPitchAndFamily
        Public FaceName As String
    End Class

    Public Enum LogFontWeight
        Normal = 400
        Regular = 400
        Bold = 700
        FW_BOLD = 700
    End Enum

    Public Enum LogFontQuality As Byte
        ClearType = 5
    End Enum

    Public Enum LogFontCharSet As Byte
        [Default] = 1
    End Enum

    Public Enum LogFontPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontClipPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontPitchAndFamily As Byte
        [Default] = 0
    End Enum

End Namespace
