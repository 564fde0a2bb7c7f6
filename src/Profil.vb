''' <summary>
''' Holds the encoder settings: a shared bitrate defaulting to 112, Vorbis quality 3 with quality
''' mode on, and an Opus extension flag. UniversalProfil repeats all four fields without defaults.
''' </summary>
Public MustInherit Class Profil
    Public bitrate As Integer = 112
End Class

Public Class cVorbisProfil
    Inherits Profil
    Public kvalita As Single = 3
    Public rezimKvality As Boolean = True
End Class

Public Class cOpusProfil
    Inherits Profil
    Public priponaOpus As Boolean = True
End Class

Public Class UniversalProfil
    Public bitrate As Integer
    Public kvalita As Single
    Public rezimKvality As Boolean
    Public priponaOpus As Boolean
End Class
