' Collects audio file paths by drag-and-drop or a file dialog, lets the user choose Vorbis or Opus
' with quality or average-bitrate settings, an output folder and an optional tag override, then
' starts Encodovat on a new thread. Shared state declared outside this class (nastaveni with its
' per-codec profiles, aktualniProfil, rezim, pripona, prepsatTag, VlastniSlozka, storno) is read
' and written by the handlers. Window_Loaded raises OknoNacteno before loading settings and
' OknoNastaveno after it, and the handlers check these flags so events raised during start-up do
' not overwrite stored values. Closing the window sets storno and saves the settings.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Partial Public Class MainWindow

    ''' <summary>
    ''' Set as the first step of Window_Loaded; until then, change events raised while the XAML
    ''' initializes skip writing to labels and settings.
    ''' </summary>
    Dim OknoNacteno As Boolean
    ''' <summary>
    ''' Set only after NactiNastaveni returns, so when loading checks a codec radio button, slider
    ''' values that are still defaults are not saved into the other codec's profile.
    ''' </summary>
    Dim OknoNastaveno As Boolean

    Private Sub ListBox1_DragEnter(sender As Object, e As DragEventArgs) Handles ListBox1.DragEnter

    End Sub

    Private Sub ListBox1_DragOver(sender As Object, e As DragEventArgs) Handles ListBox1.DragOver

    End Sub

    Private Sub ListBox1_Drop(sender As Object, e As DragEventArgs) Handles ListBox1.Drop
        ' GetData returns Nothing when the drop carries no file list, for example dragged text;
        ' the empty array then makes the loop run zero times.
        Dim vstupniSoubory As System.Collections.IEnumerable = If(e.Data.GetData(DataFormats.FileDrop), New String() {})
        For Each str As String In vstupniSoubory
            ' A path with no extension, such as most folders, gives an empty string and is
            ' skipped.
            Dim Koncovka = System.IO.Path.GetExtension(str).ToLower
            ' The comparison ignores case, so ".WAV" is accepted too. Duplicate paths are not
            ' filtered.
            If Koncovka = ".wav" OrElse Koncovka = ".mp3" OrElse Koncovka = ".m4a" OrElse Koncovka = ".mp4" Then
                ListBox1.Items.Add(str)
            End If
        Next
    End Sub

    Private Sub ListBox1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox1.SelectionChanged

    End Sub

    Private Sub sKvalita_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sKvalita.ValueChanged
        If OknoNacteno Then
            ' Button1_Click later reads the Vorbis quality from this label's content, not from the
            ' slider.
            lKvalita.Content = sKvalita.Value
        End If
    End Sub

    Private Sub sBitrate_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sBitrate.ValueChanged
        If OknoNacteno Then
            lBitrate.Content = sBitrate.Value
            ' Writes into aktualniProfil, which rOpus_Checked and rVorbis_Checked assign from the
            ' Opus or Vorbis profile.
            aktualniProfil.bitrate = sBitrate.Value
        End If
    End Sub

    Private Sub rKvalita_Checked(sender As Object, e As RoutedEventArgs) Handles rKvalita.Checked
        If OknoNacteno Then
            sKvalita.IsEnabled = True
            sBitrate.IsEnabled = False
            ' rKvalita is shown only in Vorbis mode, so quality mode is stored straight into the
            ' Vorbis profile.
            nastaveni.profilVorbis.rezimKvality = True
        End If
    End Sub

    Private Sub rBitrate_Checked(sender As Object, e As RoutedEventArgs) Handles rBitrate.Checked
        If OknoNacteno Then
            sKvalita.IsEnabled = False
            sBitrate.IsEnabled = True
            ' rOpus_Checked also checks rBitrate in code; this mode test stops that forced bitrate
            ' mode from clearing the user's Vorbis quality-mode choice.
            If rezim = ERezim.Vorbis Then
                nastaveni.profilVorbis.rezimKvality = False
            End If
        End If
    End Sub

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        storno = True
        UlozNastaveni()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        OknoNacteno = True
        HlavniOkno = Me
        AppPath = My.Application.Info.DirectoryPath
        ' CreateDirectory also creates any missing intermediate folders.
        DataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\WELLELIN\Vorbis"
        If Directory.Exists(DataPath) = False Then
            Directory.CreateDirectory(DataPath)
        End If

        ' The tag boxes start disabled to match an unchecked cPrepsatTag; if loading the settings
        ' checks it, its Checked handler enables them again.
        tNazev.IsEnabled = False
        tInterpret.IsEnabled = False
        tAlbum.IsEnabled = False
        tZanr.IsEnabled = False
        tRok.IsEnabled = False
        ' Runs while OknoNacteno is True but OknoNastaveno is still False.
        NactiNastaveni()
        OknoNastaveno = True

    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If ListBox1.Items.Count = 0 Then Return
        ' With a custom folder chosen, an empty or whitespace-only path stops the job before
        ' anything is changed.
        If Not rStejna.IsChecked AndAlso tSlozka.Text.Trim = "" Then Return

        nastaveni.profilVorbis.kvalita = lKvalita.Content
        ' Disabled so a second job cannot start; poAkci enables it again.
        Button1.IsEnabled = False
        prepsatTag = cPrepsatTag.IsChecked
        ' Tag values are read from the window here, on the UI thread, before the worker thread
        ' starts.
        If prepsatTag Then NactiTagZOkna()

        VlastniSlozka = Not rStejna.IsChecked
        nastaveni.vystupniSlozka = tSlozka.Text
        nastaveni.opus = rOpus.IsChecked

        ' rVorbis_Checked forces rExtOgg, so Vorbis output always gets ".ogg"; only Opus can get
        ' ".opus".
        If rExtOgg.IsChecked Then pripona = ".ogg" Else pripona = ".opus"

        ' A Thread is a foreground thread by default, so it keeps the process alive after the
        ' window closes until Encodovat returns.
        Dim zacJob As New Thread(AddressOf Encodovat)
        zacJob.Start()
    End Sub

    ''' <summary>
    ''' Sets a WPF control directly, so a caller on another thread must reach it through the
    ''' Dispatcher.
    ''' </summary>
    Sub ZmenStatus(s As String)
        lSoubor.Content = s
    End Sub

    ''' <summary>
    ''' Clears the queue and enables Button1 again; like ZmenStatus, it must run on the UI thread.
    ''' </summary>
    Sub poAkci()
        ListBox1.Items.Clear()
        Button1.IsEnabled = True
    End Sub

    Private Sub cPrepsatTag_Checked(sender As Object, e As RoutedEventArgs) Handles cPrepsatTag.Checked
        tNazev.IsEnabled = True
        tInterpret.IsEnabled = True
        tAlbum.IsEnabled = True
        tZanr.IsEnabled = True
        tRok.IsEnabled = True

    End Sub

    Private Sub cPrepsatTag_Unchecked(sender As Object, e As RoutedEventArgs) Handles cPrepsatTag.Unchecked
        tNazev.IsEnabled = False
        tInterpret.IsEnabled = False
        tAlbum.IsEnabled = False
        tZanr.IsEnabled = False
        tRok.IsEnabled = False
    End Sub


    Private Sub Label9_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Label9.MouseDown
        System.Diagnostics.Process.Start("http://encoder.example")
    End Sub

    Private Sub Image1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Image1.MouseDown

    End Sub

    Private Sub Label9_MouseEnter(sender As Object, e As MouseEventArgs) Handles Label9.MouseEnter
        Label9.FontWeight = FontWeights.Bold
    End Sub

    Private Sub Label9_MouseLeave(sender As Object, e As MouseEventArgs) Handles Label9.MouseLeave
        Label9.FontWeight = FontWeights.Normal
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Dim Titulek As String = "Vybrat soubory"
        ' Unlike the drop handler, paths from this dialog are added with no extension check and
        ' rely only on this filter.
        Dim Filtry As String = "Hudební soubory (wav/mp3/m4a/mp4)|*.wav;*.mp3*;*.m4a;*.mp4"
        Dim Slozka As String = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
        Dim VstupniSoubory() As String = Dlg.dlgOpenMulti(Titulek, Filtry, Slozka)
        For Each str As String In VstupniSoubory
            ListBox1.Items.Add(str)
        Next
    End Sub


    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        ' ItemCollection.Remove deletes the first equal item, so with a duplicate path the earlier
        ' copy may be removed instead of the selected one.
        ListBox1.Items.Remove(ListBox1.SelectedItem)

    End Sub

    Private Sub bSlozka_Click(sender As Object, e As RoutedEventArgs) Handles bSlozka.Click


        Dim dlgSlozka As New Forms.FolderBrowserDialog
        With dlgSlozka
            .Description = "Vyberte výstupní složku:"

            .ShowDialog()
            ' A cancelled dialog leaves SelectedPath empty, so the text box keeps its old value.
            If Not .SelectedPath = "" Then
                tSlozka.Text = dlgSlozka.SelectedPath
            End If
        End With
    End Sub

    Private Sub rStejna_Checked(sender As Object, e As RoutedEventArgs) Handles rStejna.Checked
        If OknoNacteno Then
            tSlozka.IsEnabled = False
            bSlozka.IsEnabled = False
        End If
    End Sub


    Private Sub rVlastni_Checked(sender As Object, e As RoutedEventArgs) Handles rVlastni.Checked
        tSlozka.IsEnabled = True
        bSlozka.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Sets all captions for nastaveni.jazyk, and gives bJazyk the flag of the language a click
    ''' will switch to, so Czech shows en.png.
    ''' </summary>
    Sub ZmenJazyk()
        Dim img As New Image
        If nastaveni.jazyk = EJazyk.Cesky Then
            img.Source = New BitmapImage(New Uri("bmp\en.png", UriKind.Relative))
            Label2.Content = "Sem přetáhněte soubory:"
            gNastaveni.Header = "Nastavení"
            gSlozka.Header = "Výstupní adresář (složka)"
            gTag.Header = "Tag (Informace o skladbě)"
            rKvalita.Content = "Kvalita"
            rBitrate.Content = "Průměrný bitrate"
            rStejna.Content = "Stejná jako vstupní soubory"
            rVlastni.Content = "Vlastní"
            Button1.Content = "Encodovat"
            lNazev.Content = "Název"
            lInterpret.Content = "Interpret"
            lAlbum.Content = "Album"
            lZanr.Content = "Žánr"
            lRok.Content = "Rok"
            lDopV.Content = "Doporučené nastavení: Kvalita 3-4"
            lDopO.Content = "Doporučené nastavení: 112-128"
            lSoubor.Content = "Nic se neděje."
            cPrepsatTag.Content = "Přepsat Tag"
            gCodec.Header = "Kodek"
            gOpus.Header = "Použít příponu"
            bJazyk.ToolTip = "English"
            bVymazatTag.Content = "Vymazat"
        ElseIf nastaveni.jazyk = EJazyk.Esperanto Then
            img.Source = New BitmapImage(New Uri("bmp\cz.png", UriKind.Relative))
            Label2.Content = "Drop files here:"
            gNastaveni.Header = "Agordoj"
            gSlozka.Header = "Output directory (folder)"
            gTag.Header = "Tag (Track info)"
            rKvalita.Content = "Kvalito"
            rBitrate.Content = "Averaĝa bitrapido"
            rStejna.Content = "Sama  as  eniga fajliloj"
            rVlastni.Content = "Elekti"
            Button1.Content = "Enkodigu"
            lNazev.Content = "Titolo"
            lInterpret.Content = "Interpret"
            lAlbum.Content = "Album"
            lZanr.Content = "Genre"
            lRok.Content = "Jaro"
            lDopV.Content = "Rekomendita agordoj: Kvalito 3-4"
            lDopO.Content = "Rekomendita agordoj: 112-128"
            lSoubor.Content = "Nothing to do."
            cPrepsatTag.Content = "Overwrite Tag"
            gCodec.Header = "Codec"
            gOpus.Header = "Použít příponu"
        Else
            img.Source = New BitmapImage(New Uri("bmp\cz.png", UriKind.Relative))
            Label2.Content = "Drop files here:"
            gNastaveni.Header = "Settings"
            gSlozka.Header = "Output directory (folder)"
            gTag.Header = "Tag (Track info)"
            rKvalita.Content = "Quality"
            rBitrate.Content = "Average bitrate"
            rStejna.Content = "Same as input files"
            rVlastni.Content = "Custom"
            Button1.Content = "Encode"
            lNazev.Content = "Title"
            lInterpret.Content = "Interpret"
            lAlbum.Content = "Album"
            lZanr.Content = "Genre"
            lRok.Content = "Year"
            lDopV.Content = "Recommended settings: Quality 3-4"
            lDopO.Content = "Recommended settings: 112-128"
            lSoubor.Content = "Nothing to do."
            cPrepsatTag.Content = "Overwrite Tag"
            gCodec.Header = "Codec"
            gOpus.Header = "Use extension"
            bJazyk.ToolTip = "Česky"
            bVymazatTag.Content = "Clear"
        End If
        ' Done after the branches, so the image is set whichever language is chosen.
        bJazyk.Content = img

    End Sub

    Private Sub bJazyk_Click(sender As Object, e As RoutedEventArgs) Handles bJazyk.Click
        ' Only toggles between Czech and English; any other value, including Esperanto, becomes
        ' Czech.
        If nastaveni.jazyk = EJazyk.Cesky Then
            nastaveni.jazyk = EJazyk.English
        Else
            nastaveni.jazyk = EJazyk.Cesky
        End If
        ZmenJazyk()
    End Sub

    Private Sub rOpus_Checked(sender As Object, e As RoutedEventArgs) Handles rOpus.Checked
        ' Saves the Vorbis slider state before the shared sliders are loaded with Opus values.
        If OknoNastaveno Then
            nastaveni.profilVorbis.bitrate = sBitrate.Value
            nastaveni.profilVorbis.kvalita = sKvalita.Value
            nastaveni.profilVorbis.rezimKvality = rKvalita.IsChecked
        End If
        aktualniProfil = nastaveni.profilOpus
        ' rezim is set before rBitrate is checked below, so rBitrate_Checked sees Opus and leaves
        ' the Vorbis quality-mode flag unchanged.
        rezim = ERezim.Opus
        sBitrate.Value = nastaveni.profilOpus.bitrate
        rExtOgg.IsChecked = Not nastaveni.profilOpus.priponaOpus
        rExtOpus.IsChecked = nastaveni.profilOpus.priponaOpus

        ' Opus has only bitrate mode; checking this runs rBitrate_Checked, which disables the
        ' quality slider.
        rBitrate.IsChecked = True

        sKvalita.Visibility = Visibility.Hidden
        rKvalita.Visibility = Visibility.Hidden
        lKvalita.Visibility = Visibility.Hidden
        lDopV.Visibility = Visibility.Hidden
        lDopO.Visibility = Visibility.Visible
        rExtOpus.Visibility = Visibility.Visible
    End Sub

    Private Sub rVorbis_Checked(sender As Object, e As RoutedEventArgs) Handles rVorbis.Checked
        If OknoNastaveno Then
            ' Saves the Opus bitrate and extension choice before the shared controls are loaded
            ' with Vorbis values.
            nastaveni.profilOpus.bitrate = sBitrate.Value
            nastaveni.profilOpus.priponaOpus = rExtOpus.IsChecked
        End If
        aktualniProfil = nastaveni.profilVorbis
        ' Set before the radio buttons below, so their Checked handlers write the Vorbis mode they
        ' restore and rExtOgg_Checked keeps the Opus extension choice.
        rezim = ERezim.Vorbis
        sBitrate.Value = nastaveni.profilVorbis.bitrate
        sKvalita.Value = nastaveni.profilVorbis.kvalita
        ' Setting IsChecked raises the Checked handlers, which store the same rezimKvality value
        ' back into the profile.
        rKvalita.IsChecked = nastaveni.profilVorbis.rezimKvality
        rBitrate.IsChecked = Not nastaveni.profilVorbis.rezimKvality

        sKvalita.Visibility = Visibility.Visible
        rKvalita.Visibility = Visibility.Visible
        lKvalita.Visibility = Visibility.Visible
        lDopV.Visibility = Visibility.Visible
        lDopO.Visibility = Visibility.Hidden
        rExtOpus.Visibility = Visibility.Hidden
        ' Vorbis output always uses ".ogg"; with rezim already Vorbis, this does not change
        ' profilOpus.priponaOpus.
        rExtOgg.IsChecked = True


    End Sub

    Private Sub bVymazatTag_Click(sender As Object, e As RoutedEventArgs) Handles bVymazatTag.Click
        tNazev.Clear()
        tInterpret.Clear()
        tAlbum.Clear()
        tZanr.Text = ""
        tRok.Clear()
    End Sub

    Private Sub rExtOpus_Checked(sender As Object, e As RoutedEventArgs) Handles rExtOpus.Checked
        If OknoNacteno Then
            ' The guard keeps the checked state set in XAML from overwriting the loaded
            ' preference.
            nastaveni.profilOpus.priponaOpus = True
        End If
    End Sub

    Private Sub rExtOgg_Checked(sender As Object, e As RoutedEventArgs) Handles rExtOgg.Checked
        ' The mode test keeps the forced ".ogg" choice in Vorbis mode out of the Opus preference.
        If OknoNacteno AndAlso rezim = ERezim.Opus Then
            nastaveni.profilOpus.priponaOpus = False
        End If
    End Sub
End Class
