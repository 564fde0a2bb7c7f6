''' <summary>
''' Builds a Process that runs tools\opusenc.exe under AppPath to encode a WAV file to Opus, and
''' returns it without starting it. The bitrate comes from the Opus profile that is read from
''' nastaveni when the object is created. The encoder comment is always added. Title, artist, album,
''' date and genre come from the shared tag only when nastavitTag is set and the field is not empty,
''' and each is quoted by Uvozovky. The arguments end with the quoted input path, then the quoted
''' output path.
''' </summary>
Friend Class OpusEncoder
    Inherits cVystup
    Private parametry As cOpusProfil
    Public Sub New()
        parametry = nastaveni.profilOpus
    End Sub
    Public Overrides Function Encodovat(ByVal nastavitTag As Boolean, vystup As String, ByVal wav As String) As System.Diagnostics.Process
        Dim encoder As Process = New Process
        encoder.StartInfo.Arguments = " --bitrate " & parametry.bitrate.ToString
        encoder.StartInfo.Arguments &= " --comment " & Chr(34) & "Encoder=WELLELIN Vorbis/Opus Encoder" & Chr(34)
        If nastavitTag Then
            If tag.Nazev <> "" Then encoder.StartInfo.Arguments &= " --title " & Uvozovky(tag.Nazev)
            If tag.Interpret <> "" Then encoder.StartInfo.Arguments &= " --artist " & Uvozovky(tag.Interpret)
            If tag.Album <> "" Then encoder.StartInfo.Arguments &= " --album " & Uvozovky(tag.Album)
            If tag.Rok <> "" Then encoder.StartInfo.Arguments &= " --date " & Uvozovky(tag.Rok)
            If tag.Zanr <> "" Then encoder.StartInfo.Arguments &= " --genre " & Uvozovky(tag.Zanr)
        End If
        encoder.StartInfo.Arguments &= " " & Chr(34) & wav & Chr(34) & " " & Chr(34) & vystup & Chr(34)
        encoder.StartInfo.FileName = AppPath & "\tools\opusenc.exe"
        Return encoder
    End Function
End Class
