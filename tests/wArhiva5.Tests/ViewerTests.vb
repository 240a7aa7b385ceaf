Imports System.IO
Imports wArhDokPregled

''' <summary>
''' The viewer (001_wArhDokPregled): MaskPregled as modPrv.Main creates it, and Main itself started
''' as a user starts it.
''' </summary>
<TestFixture>
Public Class ViewerTests
    Private Shared Papka As String = Path.Combine(Path.GetTempPath(), "viewer-tests")
    Private Shared Slika1, Slika2, Tekst As String
    Private Shared ReadOnly ExePapka As String = Path.GetDirectoryName(GetType(MaskPregled).Assembly.Location) & Path.DirectorySeparatorChar

    <OneTimeSetUp>
    Public Sub Podgotvi()
        Directory.CreateDirectory(Papka)
        Slika1 = Path.Combine(Papka, "slika1.jpg")
        Slika2 = Path.Combine(Papka, "slika2.png")
        Tekst = Path.Combine(Papka, "zapis.txt")
        Using b As New Bitmap(40, 30)
            b.Save(Slika1, Imaging.ImageFormat.Jpeg)
            b.Save(Slika2, Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(Tekst, "tekst")
    End Sub

    ''' <summary>
    ''' Started as a user starts it: N= gives the title, D= the documents, the images come from the
    ''' exe's folder when there is no E=. A failure shows a message box instead of the window.
    ''' </summary>
    <Test>
    Public Sub MainOtvoraPregledSoNaslovOdArgumentite()
        Dim Naslov As String = "Pregled-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Pr As Process = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
            """" & ExePapka & "wArhDokPregled.exe"" ""N=" & Naslov & """ ""D=" & Slika1 & ";" & Tekst & """") With {.UseShellExecute = False})
        Try
            Dim Baraj As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name " & Naslov) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.IsTrue(Baraj.WaitForExit(30000), "no window titled " & Naslov)
            Assert.AreNotEqual("", Baraj.StandardOutput.ReadToEnd().Trim())
        Finally
            If Not Pr.HasExited Then Pr.Kill()
        End Try
    End Sub

    <Test>
    Public Sub PregledOtvoraPrviotDokumentSoSliceniZaSiteDokumenti()
        Using Forma As New MaskPregled(ExePapka, "Primer", New String() {Slika1, Slika2, Tekst})
            Forma.Show()
            Application.DoEvents()
            Assert.AreEqual("Primer", Forma.Text)
            Assert.AreEqual(0, Pole(Of Integer)(Forma, "tekovenDok"))
            Dim Kopcina = Pole(Of List(Of Button))(Forma, "wKopcina")
            Assert.AreEqual(3, Kopcina.Count)
            Assert.IsNotNull(Kopcina(0).BackgroundImage)
            Assert.AreEqual(Tekst, Kopcina(2).Text)
            ' A new layout (the window resized) releases the thumbnail it replaces.
            Dim Bese As Image = Kopcina(0).BackgroundImage
            Forma.WindowState = FormWindowState.Normal
            Forma.Size = New Size(700, 500)
            Application.DoEvents()
            Assert.AreNotSame(Bese, Kopcina(0).BackgroundImage)
            Assert.Throws(Of ArgumentException)(Sub() Bese.GetThumbnailImage(1, 1, Nothing, IntPtr.Zero))
            ' Napred and Nazad stop at the ends of the list.
            Dim Napred As Button = Pole(Of Button)(Forma, "wbNapred")
            Dim Nazad As Button = Pole(Of Button)(Forma, "wbNazad")
            Nazad.PerformClick()
            Assert.AreEqual(0, Pole(Of Integer)(Forma, "tekovenDok"))
            Napred.PerformClick() : Napred.PerformClick() : Napred.PerformClick()
            Assert.AreEqual(2, Pole(Of Integer)(Forma, "tekovenDok"))
            Nazad.PerformClick()
            Assert.AreEqual(1, Pole(Of Integer)(Forma, "tekovenDok"))
            ' With a document open, "Prevzemi" and "Pecati" hand on to the browser, which has no
            ' engine under Mono and says so.
            Dim Spusti As Button = Pole(Of Button)(Forma, "wbSpusti")
            Assert.Throws(Of NotImplementedException)(Sub() Spusti.PerformClick())
        End Using
    End Sub

    <Test>
    Public Sub BezDokumentiNemaSliceniNitiPrevzemanje()
        Using Forma As New MaskPregled(ExePapka, "Prazno", Nothing)
            Forma.Show()
            Application.DoEvents()
            Assert.AreEqual(0, Pole(Of List(Of Button))(Forma, "wKopcina").Count)
            Assert.AreEqual(-1, Pole(Of Integer)(Forma, "tekovenDok"))
            Dim Spusti As Button = Pole(Of Button)(Forma, "wbSpusti")
            Assert.DoesNotThrow(Sub() Spusti.PerformClick())
        End Using
    End Sub

    <Test>
    Public Sub PraznaStavkaVoListataNemaSlicence()
        Using Forma As New MaskPregled(ExePapka, "Prazni", New String() {Slika1, "", Slika2, ""})
            Forma.Show()
            Application.DoEvents()
            Assert.AreEqual(2, Pole(Of List(Of Button))(Forma, "wKopcina").Count)
        End Using
    End Sub
End Class
