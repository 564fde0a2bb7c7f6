Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Every test sets Module1's shared fields, so they all stay in this one class and run in turn.
''' </summary>
Public Class EncodingTests

    ''' <summary>
    ''' Rewrites every ` --comment "..."` (a space, the switch, then a quoted run with no inner
    ''' quote) to ` --comment C`, so the expected strings hold fixed text whatever that constant is.
    ''' </summary>
    Private Shared Function BezKomentare(ByVal argumenty As String) As String
        ' The encoder comment is the program's own constant; the tests check what surrounds it.
        Return Regex.Replace(argumenty, " --comment ""[^""]*""", " --comment C")
    End Function

    <Fact>
    Public Sub VorbisQualityModePassesQualityTagAndFiles()
        nastaveni = New cNastaveni
        AppPath = "C:\app"
        ' Title and album check the escaping: `Say "Hi"` must come out as `"Say \"Hi\""`, and the
        ' trailing backslash of `C:\` is doubled to `"C:\\"` so it cannot escape the closing
        ' quote.
        tag = New STag With {.Nazev = "Say ""Hi""", .Interpret = "Band", .Album = "C:\", .Rok = "2001", .Zanr = "Rock"}
        Dim proces = New VorbisEncoder().Encodovat(True, "out.ogg", "in.wav")
        Assert.Equal("C:\app\tools\oggenc2.exe", proces.StartInfo.FileName)
        ' A fresh cNastaveni gives quality 3, and the switches follow in the order comment, -t,
        ' -a, -l, -d, -G, then -o output and finally the input.
        Assert.Equal(" -q 3 --comment C -t ""Say \""Hi\"""" -a ""Band"" -l ""C:\\"" -d ""2001"" -G ""Rock"" -o ""out.ogg"" ""in.wav""",
                     BezKomentare(proces.StartInfo.Arguments))
    End Sub

    <Fact>
    Public Sub VorbisBitrateModeWithEmptyTagPassesBitrateOnly()
        nastaveni = New cNastaveni
        ' Turning quality mode off swaps `-q` for `-b` with the profile bitrate, here 128.
        nastaveni.profilVorbis.rezimKvality = False
        nastaveni.profilVorbis.bitrate = 128
        ' An empty STag adds no tag switches at all, so only bitrate, comment, output and input
        ' remain.
        tag = New STag
        Dim argumenty = New VorbisEncoder().Encodovat(True, "out.ogg", "in.wav").StartInfo.Arguments
        Assert.Equal(" -b 128 --comment C -o ""out.ogg"" ""in.wav""", BezKomentare(argumenty))
    End Sub

    <Fact>
    Public Sub OpusPassesBitrateTagAndWavBeforeOutput()
        nastaveni = New cNastaveni
        nastaveni.profilOpus.bitrate = 96
        AppPath = "C:\app"
        tag = New STag With {.Nazev = "Song", .Interpret = "Band", .Album = "LP", .Rok = "2001", .Zanr = "Jazz"}
        Dim proces = New OpusEncoder().Encodovat(True, "out.opus", "in.wav")
        Assert.Equal("C:\app\tools\opusenc.exe", proces.StartInfo.FileName)
        ' Unlike Vorbis, opusenc takes no -o switch: the WAV input comes before the output name.
        Assert.Equal(" --bitrate 96 --comment C --title ""Song"" --artist ""Band"" --album ""LP"" --date ""2001"" --genre ""Jazz"" ""in.wav"" ""out.opus""",
                     BezKomentare(proces.StartInfo.Arguments))
    End Sub

    <Fact>
    Public Sub OutputNameGetsFirstFreeNumber()
        ' The extension is set to match the .ogg files created below.
        pripona = ".ogg"
        Dim slozka = Directory.CreateTempSubdirectory().FullName
        Try
            Dim volny = Path.Combine(slozka, "free.ogg")
            Assert.Equal(volny, kontrolaVystupu(volny))
            File.WriteAllText(Path.Combine(slozka, "song.ogg"), "")
            File.WriteAllText(Path.Combine(slozka, "song1.ogg"), "")
            ' A free name is returned unchanged, while song.ogg and song1.ogg both existing gives
            ' song2.ogg, the first unused number.
            Assert.Equal(Path.Combine(slozka, "song2.ogg"), kontrolaVystupu(Path.Combine(slozka, "song.ogg")))
        Finally
            Directory.Delete(slozka, True)
        End Try
    End Sub

    <Fact>
    Public Sub WavSourceGoesStraightToEncoderWithoutPreviousTag()
        nastaveni = New cNastaveni
        ' The tag starts filled with "Old" values, so the missing tag switches below show that
        ' reading a WAV source clears it.
        tag = New STag With {.Nazev = "Old", .Interpret = "Old", .Album = "Old", .Rok = "1999", .Zanr = "Old"}
        Dim zdroj = New WAV("take.wav")
        ' A WAV source needs no decoding, and its wav name stays the input name.
        Assert.True(zdroj.naWave())
        Assert.Equal("take.wav", zdroj.wav)
        zdroj.nactiTag()
        Dim argumenty = New VorbisEncoder().Encodovat(True, "take.ogg", zdroj.wav).StartInfo.Arguments
        Assert.Equal(" -q 3 --comment C -o ""take.ogg"" ""take.wav""", BezKomentare(argumenty))
    End Sub

    <Fact>
    Public Sub Mp3TagIsReadByDecoderOutsideTheCurrentDirectory()
        Dim slozka = Directory.CreateTempSubdirectory().FullName
        Try
            ' On Linux the Windows separators stay inside the names, so "app\tools" is one folder.
            AppPath = Path.Combine(slozka, "app")
            Directory.CreateDirectory(AppPath & "\tools")
            Dim madplay = AppPath & "\tools\madplay.exe"
            ' The script ignores its arguments and writes tag lines to standard error, where the
            ' decoder output is parsed.
            File.WriteAllText(madplay, "#!/bin/sh" & vbLf & "printf ' Title: Song\n Artist: Band\n Year: 2001\n' >&2" & vbLf)
            ' Without the execute bit the process cannot start the script.
            File.SetUnixFileMode(madplay, UnixFileMode.UserRead Or UnixFileMode.UserExecute)
            tag = New STag With {.Album = "Old"}
            Call New MP3("song.mp3").nactiTag()
            ' The preset Album "Old" is gone, so reading the MP3 tag replaces the whole tag rather
            ' than merging fields.
            Assert.Equal(New STag With {.Nazev = "Song", .Interpret = "Band", .Rok = "2001"}, tag)
        Finally
            Directory.Delete(slozka, True)
        End Try
    End Sub
End Class
