''' <summary>
''' Builds a Process that runs tools\oggenc2.exe to encode a WAV file to Ogg Vorbis, and returns it
''' without starting it. The Vorbis profile is read when the object is created. rezimKvality picks
''' the rate switch: when true it is -q with kvalita, for example -q 3; when false it is -b with
''' bitrate, for example -b 112. Next come the encoder comment and the non-empty tag fields, quoted
''' by Uvozovky, which are added only when nastavitTag is set. The arguments end with -o and the
''' output path, followed by the input path.
''' </summary>
Friend Class VorbisEncoder
    Inherits cVystup
    Private parametry As cVorbisProfil
    Public Sub New()
        Me.parametry = nastaveni.profilVorbis
    End Sub
    Public Overrides Function Encodovat(ByVal nastavitTag As Boolean, vystup As String, ByVal wav As String) As System.Diagnostics.Process
        Dim encoder As Process = New Process
        Select Case parametry.rezimKvality
            Case True
                encoder.StartInfo.Arguments = " -q " & parametry.kvalita.ToString
            Case False
                encoder.StartInfo.Arguments = " -b " & parametry.bitrate.ToString
        End Select
        encoder.StartInfo.Arguments &= " --comment " & Chr(34) & "Encoder=WELLELIN Vorbis/Opus Encoder" & Chr(34)
        If nastavitTag Then
            If tag.Nazev <> "" Then encoder.StartInfo.Arguments &= " -t " & Uvozovky(tag.Nazev)
            If tag.Interpret <> "" Then encoder.StartInfo.Arguments &= " -a " & Uvozovky(tag.Interpret)
            If tag.Album <> "" Then encoder.StartInfo.Arguments &= " -l " & Uvozovky(tag.Album)
            If tag.Rok <> "" Then encoder.StartInfo.Arguments &= " -d " & Uvozovky(tag.Rok)
            If tag.Zanr <> "" Then encoder.StartInfo.Arguments &= " -G " & Uvozovky(tag.Zanr)
        End If
        encoder.StartInfo.Arguments &= " -o " & Chr(34) & vystup & Chr(34) & " " & Chr(34) & wav & Chr(34)
        encoder.StartInfo.FileName = AppPath & "\tools\oggenc2.exe"
        Return encoder
    End Function
End Class
