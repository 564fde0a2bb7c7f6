' Batch-converts the audio files listed in the main window to Vorbis or Opus, and loads and saves
' the settings for that conversion. Each input is first decoded to a temporary WAV under DataPath,
' and then an external encoder process runs on it. Encodovat picks the encoder from nastaveni.opus
' and calls encodovatSoubor once per listed file. Status text and the final poAkci call are
' marshalled onto the window's thread through its Dispatcher. Settings are kept in shared module
' fields: NactiNastaveni pushes the stored config into the window's controls, and ser reads those
' controls back before writing the file.
Option Strict On
Imports System.IO
Imports System.Windows
Imports System.Xml
Imports System.Xml.Serialization

Public Module Module1

    Public Enum EJazyk
        Cesky
        English
        Esperanto
    End Enum

    Public Enum ERezim
        Vorbis
        Opus
    End Enum

    Public Structure STag
        ''' <summary>
        ''' Datová struktura obsahující informace o vlastním tagu.
        ''' </summary>

        Public Nazev As String
        Public Interpret As String
        Public Album As String
        Public Zanr As String
        Public Rok As String

    End Structure

    Public tag As STag
    Public HlavniOkno As MainWindow

    Public nastaveni As New cNastaveni
    ''' <summary>
    ''' Checked only after a file has finished, so a cancel takes effect between files and the
    ''' current file is still completed.
    ''' </summary>
    Public storno As Boolean = False
    Public DataPath As String

    Public AppPath As String
    Public cfgFile As String
    Public prepsatTag As Boolean
    Public VlastniSlozka As Boolean
    ''' <summary>
    ''' Output extension including its dot; kontrolaVystupu also uses its length to find where a
    ''' counter is inserted.
    ''' </summary>
    Public pripona As String
    Public aktualniProfil As Profil
    Public rezim As ERezim

    ''' <summary>
    ''' Parameterless and single-string delegate shapes used to call window methods through
    ''' Dispatcher.Invoke.
    ''' </summary>
    Delegate Sub dBez()
    Delegate Sub dString(ByVal s As String)

    Public Sub Encodovat()
        Dim enkoder As cVystup

        If nastaveni.opus = True Then
            enkoder = New OpusEncoder
        Else
            enkoder = New VorbisEncoder
        End If
        ' The window's list box items are read directly as file paths, in display order.
        For Each soubor In HlavniOkno.ListBox1.Items
            encodovatSoubor(CStr(soubor), enkoder)
            If storno = True Then
                prerusit()
                Exit Sub
            End If
        Next
        ' Removes the temp.wav left by the last conversion once the whole list is done.
        If File.Exists(DataPath & "\temp.wav") Then
            File.Delete(DataPath & "\temp.wav")
        End If

        If nastaveni.jazyk = EJazyk.Cesky Then
            HlavniOkno.Dispatcher.Invoke(New dString(AddressOf HlavniOkno.ZmenStatus), "Dokončeno.")
        Else
            HlavniOkno.Dispatcher.Invoke(New dString(AddressOf HlavniOkno.ZmenStatus), "Finished.")
        End If

        HlavniOkno.Dispatcher.Invoke(New dBez(AddressOf HlavniOkno.poAkci))
    End Sub

    Public Sub encodovatSoubor(soubor As String, enkoder As cVystup)
        Dim zdroj As Vstup = Nothing


        If nastaveni.jazyk = EJazyk.Cesky Then
            HlavniOkno.Dispatcher.Invoke(New dString(AddressOf HlavniOkno.ZmenStatus), "Konvertuje se " & soubor)
        Else
            HlavniOkno.Dispatcher.Invoke(New dString(AddressOf HlavniOkno.ZmenStatus), "Converting " & soubor)
        End If

        ' Clears any temp.wav left from an earlier file before this input is decoded.
        If File.Exists(DataPath & "\temp.wav") Then
            File.Delete(DataPath & "\temp.wav")
        End If

        Dim fi As New System.IO.FileInfo(soubor)

        ' The extension is lowercased, so ".MP3" and ".mp3" both map to the MP3 reader.
        Select Case fi.Extension.ToLower
            Case ".mp3"
                zdroj = New MP3(soubor)
            Case ".mp4", ".m4a"
                zdroj = New MP4(soubor)
            Case ".wav"
                zdroj = New WAV(soubor)
        End Select

        ' When decoding to WAV fails, the file is reported and skipped, and Encodovat moves on to
        ' the next one.
        If Not zdroj.naWave() Then
            chybaVstupu(soubor)
            Exit Sub
        End If

        ' The tag is read from the source only when it is not being overwritten.
        If Not prepsatTag Then
            zdroj.nactiTag()
        End If

        Dim nastavitTag As Boolean = True
        Dim vystup As String
        If VlastniSlozka = False Then
            ' Drops the last four characters, which is a dot plus a three-letter extension:
            ' "C:\a\song.mp3" with pripona ".ogg" becomes "C:\a\song.ogg".
            vystup = soubor.Substring(0, soubor.Length - 4) & pripona
        Else
            vystup = nastaveni.vystupniSlozka & "\" & fi.Name.Substring(0, fi.Name.Length - 4) & pripona
        End If

        ' Renames the target if a file with that name already exists, so existing output is not
        ' overwritten.
        vystup = kontrolaVystupu(vystup)

        ' The encoder builds the process from the temporary WAV and the target path; the process
        ' is started and awaited here.
        Dim proces As Process = enkoder.Encodovat(nastavitTag, vystup, zdroj.wav)
        proces.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        proces.Start()
        proces.WaitForExit()
        ' Only exit code 1 or a missing output file is reported as an error.
        If proces.ExitCode = 1 Or Not File.Exists(vystup) Then
            chybaVystupu(vystup)
        End If
    End Sub

    ''' <summary>
    ''' Run after a cancel to remove the half-used temporary WAV.
    ''' </summary>
    Public Sub prerusit()
        If File.Exists(DataPath & "\temp.wav") Then
            File.Delete(DataPath & "\temp.wav")
        End If
    End Sub

    Public Sub NactiTagZOkna()
        ''' <summary>
        ''' Načte data z "Vlastní nastavení" do struktury tag (typu <see cref="STag"/>
        ''' </summary>
        tag = New STag

        tag.Nazev = HlavniOkno.tNazev.Text
        tag.Interpret = HlavniOkno.tInterpret.Text
        tag.Album = HlavniOkno.tAlbum.Text
        tag.Zanr = HlavniOkno.tZanr.Text
        tag.Rok = HlavniOkno.tRok.Text

    End Sub

    ''' <summary>
    ''' Each candidate is built from the original name, so counters do not pile up: "C:\x\song.ogg"
    ''' becomes "C:\x\song1.ogg", then "C:\x\song2.ogg", until a free name is found.
    ''' </summary>
    Public Function kontrolaVystupu(vystup As String) As String
        'Kontroluje, zda již neispluje soubor se stejným názvem - pokud se někdo nerozhodne přepsat, 
        'vrací nový název souboru.
        Dim novyNazev As String = vystup
        Dim i As Integer = 0
        Do While File.Exists(novyNazev)
            i += 1
            novyNazev = vystup.Insert(vystup.Length - pripona.Length, i.ToString)
        Loop

        Return novyNazev
    End Function

    Public Sub UlozNastaveni()
        ser()
    End Sub

    ''' <summary>
    ''' The newer config is preferred over the older Vorbis.cfg. Any exception while loading either
    ''' file falls back to the defaults, and the window language is refreshed in every case.
    ''' </summary>
    Public Sub NactiNastaveni()
        Try
            If File.Exists(DataPath & "\VorbisOpus.cfg") Then
                deser()
            ElseIf File.Exists(DataPath & "\Vorbis.cfg") Then
                nactiStareNastaveni()
            Else
                DefaultniNastaveni()
            End If
        Catch
            DefaultniNastaveni()
        End Try
        HlavniOkno.ZmenJazyk()
    End Sub

    Public Sub nactiStareNastaveni()
        ''' <summary>
        ''' Načte nastavení ze starší verze aplikace
        ''' </summary>
        Dim doc As New XmlDocument

        cfgFile = DataPath & "\Vorbis.cfg"
        doc.Load(cfgFile)

        Dim root As XmlElement = doc.DocumentElement


        'Načte již existující data
        Dim jeOpus As Boolean = Boolean.Parse(root.GetElementsByTagName("Opus").Item(0).InnerText)

        If jeOpus Then
            aktualniProfil = nastaveni.profilOpus
        Else
            aktualniProfil = nastaveni.profilVorbis
        End If

        nastaveni.profilVorbis.rezimKvality = CBool(root.GetElementsByTagName("Režim_kvality").Item(0).InnerText)
        nastaveni.profilVorbis.kvalita = CSng(root.GetElementsByTagName("Kvalita").Item(0).InnerText)
        nastaveni.profilVorbis.bitrate = CInt(root.GetElementsByTagName("Bitrate").Item(0).InnerText)

        nastaveni.profilOpus.priponaOpus = CBool(root.GetElementsByTagName("Přípona_opus").Item(0).InnerText)
        ' The older file stores a single bitrate, so the Opus profile is given the same value as
        ' Vorbis.
        nastaveni.profilOpus.bitrate = nastaveni.profilVorbis.bitrate

        If jeOpus Then
            nastavRezimOpus()
        Else
            nastavRezimVorbis()
        End If

        HlavniOkno.rStejna.IsChecked = CBool(root.GetElementsByTagName("Stejná_složka").Item(0).InnerText)
        ' Unchecking "same folder" selects the custom-folder option, so one of the two is always
        ' chosen.
        If Not HlavniOkno.rStejna.IsChecked Then
            HlavniOkno.rVlastni.IsChecked = True
        End If
        HlavniOkno.tSlozka.Text = root.GetElementsByTagName("Výstupní_složka").Item(0).InnerText
        ' The language is stored as an integer in enum order: 0 Cesky, 1 English, 2 Esperanto.
        nastaveni.jazyk = CType(CInt(root.GetElementsByTagName("Jazyk").Item(0).InnerText), EJazyk)

    End Sub

    Public Sub chybaVstupu(soubor As String)
        If nastaveni.jazyk = EJazyk.Cesky Then
            MsgBox("Tento soubor má pravděpodobně špatný formát!" & vbNewLine & soubor, vbExclamation)
        Else
            MsgBox("Incorrect input file!" & vbNewLine & soubor, vbExclamation)
        End If
    End Sub

    Public Sub chybaVystupu(vystup As String)
        If nastaveni.jazyk = EJazyk.Cesky Then
            MsgBox("Chyba při encodování nebo zápisu souboru! " & vbNewLine & vystup, vbExclamation)
        Else
            MsgBox("Encoding or writing error! " & vbNewLine & vystup, vbExclamation)
        End If
    End Sub

    Public Sub DefaultniNastaveni()
        nastavRezimVorbis()
    End Sub

    Public Sub ser()
        ' The window's current choices are copied into nastaveni first, so the saved file matches
        ' what the user sees.
        nastaveni.stejnaSlozka = HlavniOkno.rStejna.IsChecked.Value
        nastaveni.vystupniSlozka = HlavniOkno.tSlozka.Text

        nastaveni.opus = HlavniOkno.rOpus.IsChecked.Value

        Dim serializer As New XmlSerializer(GetType(cNastaveni))
        ' Write failures are shown as a message box instead of being thrown to the caller.
        Try
            Dim cfgWriter As New StreamWriter(DataPath + "\VorbisOpus.cfg")
            serializer.Serialize(cfgWriter, nastaveni)
            cfgWriter.Close()
        Catch ex As Exception
            If nastaveni.jazyk = EJazyk.Cesky Then
                MsgBox("Nepodařilo se uložit nastavení! ", vbExclamation)
            Else
                MsgBox("Configuration can't be saved!", vbExclamation)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the whole nastaveni object and then applies its profile and folder settings to the
    ''' window. Exceptions here reach NactiNastaveni's Catch.
    ''' </summary>
    Public Sub deser()
        Dim deserializer As New XmlSerializer(GetType(cNastaveni))
        Using fs As New FileStream(DataPath + "\VorbisOpus.cfg", FileMode.Open)

        nastaveni = DirectCast(deserializer.Deserialize(fs), cNastaveni)

        End Using

        If nastaveni.opus Then
            aktualniProfil = nastaveni.profilOpus
            nastavRezimOpus()
        Else
            aktualniProfil = nastaveni.profilVorbis
            nastavRezimVorbis()
        End If

        HlavniOkno.rStejna.IsChecked = nastaveni.stejnaSlozka
        If Not HlavniOkno.rStejna.IsChecked Then
            HlavniOkno.rVlastni.IsChecked = True
        End If
        HlavniOkno.tSlozka.Text = nastaveni.vystupniSlozka
    End Sub

    ''' <summary>
    ''' Only checks the radio button; the profile itself is chosen by the caller.
    ''' </summary>
    Public Sub nastavRezimVorbis()
        HlavniOkno.rVorbis.IsChecked = True
    End Sub

    Public Sub nastavRezimOpus()
        HlavniOkno.rOpus.IsChecked = True
    End Sub
End Module
