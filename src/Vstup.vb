' Models an input audio file that must be turned into WAV, and have its tags read, before
' encoding. WAV uses the source file as it is. MP3 and MP4 decode through the shared
' naWave(nastroj) with madplay or faad into DataPath\temp.wav, and run the same tool again to read
' tags from its standard error. Each nactiTag replaces the shared tag object. After naWave returns
' True, the wav field holds the path to hand to an encoder.
Imports System.Diagnostics
Friend MustInherit Class Vstup
    Public soubor As String
    Public wav As String

    MustOverride Sub nactiTag()
    MustOverride Function naWave() As Boolean
    Sub New(ByVal soubor As String)
        Me.soubor = soubor
    End Sub
    ''' <summary>
    ''' Runs tools\&lt;nastroj&gt;.exe in DataPath, waits for it to exit, and returns True only when
    ''' the exit code is not positive and temp.wav exists. wav is set before the run.
    ''' </summary>
    Overridable Function naWave(ByVal nastroj As String) As Boolean
        wav = DataPath & "\temp.wav"
        Dim decoderProces As Process = New Process With {
            .StartInfo = New ProcessStartInfo With {
                .FileName = AppPath & "\tools\" & nastroj & ".exe",
                .WorkingDirectory = DataPath,
                .Arguments = " -o " & Chr(34) & "temp.wav" & Chr(34) & " " & Chr(34) & soubor & Chr(34),
                .WindowStyle = ProcessWindowStyle.Hidden
            }
        }
        decoderProces.Start()
        decoderProces.WaitForExit()
        If decoderProces.ExitCode > 0 Or Not IO.File.Exists(DataPath & "\temp.wav") Then
            Return False
        Else
            Return True
        End If
    End Function
End Class

Friend Class WAV
    Inherits Vstup
    Public Sub New(ByVal soubor As String)
        MyBase.New(soubor)
    End Sub
    ''' <summary>
    ''' No decoding is needed, so wav points at the source file and the call always succeeds.
    ''' </summary>
    Public Overrides Function naWave() As Boolean
        wav = soubor
        Return True
    End Function

    Public Overrides Sub nactiTag()
        ' No tags are read, so a new STag replaces the earlier one.
        tag = New STag
    End Sub
End Class

Friend Class MP3
    Inherits Vstup
    Public Sub New(ByVal soubor As String)
        MyBase.New(soubor)
    End Sub
    Public Overrides Function naWave() As Boolean
        Return naWave("madplay")
    End Function
    ''' <summary>
    ''' madplay -T writes tags to standard error, which is read to its end before WaitForExit.
    ''' </summary>
    Public Overrides Sub nactiTag()
        Using tagReader As Process = New Process
        tagReader.StartInfo.FileName = AppPath & "\tools\madplay.exe"
        tagReader.StartInfo.Arguments = "-T " & Chr(34) & soubor & Chr(34)
        tagReader.StartInfo.WorkingDirectory = AppPath & "\tools"
        tagReader.StartInfo.UseShellExecute = False
        tagReader.StartInfo.RedirectStandardError = True
        tagReader.StartInfo.CreateNoWindow = True
        tagReader.Start()
        Dim umelec As String = ""
        tag = New STag
        While tagReader.StandardError.EndOfStream = False
            ' Each line splits at its first colon only, so "Title: A: B" gives the value "A: B".
            ' Keys match in any case.
            Dim s = tagReader.StandardError.ReadLine.Trim.Split(New Char() {":"c}, 2)
            If s(0).ToLower = "genre" Then tag.Zanr = s(1).Trim
            If s(0).ToLower = "title" Then tag.Nazev = s(1).Trim
            If s(0).ToLower = "album" Then tag.Album = s(1).Trim
            If s(0).ToLower = "orchestra" Then tag.Interpret = s(1).Trim
            If s(0).ToLower = "year" Then tag.Rok = s(1).Trim
            If s(0).ToLower = "artist" Then umelec = s(1).Trim
        End While
        ' An orchestra line wins over an artist line in either order, and the artist is only the
        ' fallback.
        If tag.Interpret = "" Then tag.Interpret = umelec
        tagReader.WaitForExit()
        End Using
    End Sub
End Class

Friend Class MP4
    Inherits Vstup
    Public Sub New(ByVal soubor As String)
        MyBase.New(soubor)
    End Sub
    Public Overrides Function naWave() As Boolean
        Return naWave("faad")
    End Function
    Public Overrides Sub nactiTag()
        Using tagReader As Process = New Process
        tagReader.StartInfo.FileName = AppPath & "\tools\faad.exe"
        tagReader.StartInfo.Arguments = "-i " & Chr(34) & soubor & Chr(34)
        tagReader.StartInfo.WorkingDirectory = AppPath & "\tools"
        tagReader.StartInfo.UseShellExecute = False
        tagReader.StartInfo.RedirectStandardError = True
        tagReader.StartInfo.CreateNoWindow = True
        tagReader.Start()
        Dim umelec As String = ""
        tag = New STag
        While tagReader.StandardError.EndOfStream = False
            Dim s = tagReader.StandardError.ReadLine.Trim.Split(New Char() {":"c}, 2)
            If s(0).ToLower = "genre" Then tag.Zanr = s(1).Trim
            If s(0).ToLower = "title" Then tag.Nazev = s(1).Trim
            If s(0).ToLower = "album" Then tag.Album = s(1).Trim
            ' album_artist takes the orchestra role here, and artist is again the fallback.
            If s(0).ToLower = "album_artist" Then tag.Interpret = s(1).Trim
            If s(0).ToLower = "date" Then tag.Rok = s(1).Trim
            If s(0).ToLower = "artist" Then umelec = s(1).Trim
        End While
        If tag.Interpret = "" Then tag.Interpret = umelec
        tagReader.WaitForExit()
        End Using
    End Sub
End Class
