' Stand-in for the Windows CE Compact Framework library Microsoft.WindowsCE.Forms, which is not
' to be had off the device: the LogFont class and its enums with the Win32 LOGFONT values, only
' the members that aokoneko uses.
Namespace Microsoft.WindowsCE.Forms

    Public Enum LogFontQuality
        [Default] = 0
        Draft = 1
        Proof = 2
        NonAntiAliased = 3
        AntiAliased = 4
        ClearType = 5
    End Enum

    Public Enum LogFontWeight
        DoNotCare = 0
        Normal = 400
        Bold = 700
        Heavy = 900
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

End Namespace
