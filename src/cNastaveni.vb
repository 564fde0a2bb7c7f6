''' <summary>
''' Holds the user settings: version, output folder choice, an opus flag, language, and one profile
''' per encoder.
''' </summary>
Public Class cNastaveni
    Public verze As String = "3.2"
    Public stejnaSlozka As Boolean = True
    Public vystupniSlozka As String
    Public opus As Boolean
    Public jazyk As EJazyk = EJazyk.Cesky
    Public profilVorbis As New cVorbisProfil
    Public profilOpus As New cOpusProfil
End Class
