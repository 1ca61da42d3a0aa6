<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ModuuliTests

    ' Main keeps state in module fields and writes RIVO.KIR into the current folder, so every run
    ' gets a fresh folder. Returns the lines of RIVO.KIR, or Nothing when the file holds nothing.
    Private Shared Function AjaMain(ByVal Luk As String, ByRef Loki As String, ByVal ParamArray args() As String) As String()
        ' A new GUID-named temp folder per run keeps an earlier run's RIVO.KIR from leaking into
        ' the next test's result.
        Dim Kansio As String = Path.Combine(Path.GetTempPath(), "rivo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Kansio)
        Environment.CurrentDirectory = Kansio
        ' The input file is named by the first argument, or RIVO.LUK when there are none; passing
        ' Nothing writes no file, so the missing-file path can be tested.
        If Luk IsNot Nothing Then File.WriteAllText(Path.Combine(Kansio, If(args.Length > 0, args(0), "RIVO.LUK")), Luk)
        Dim Vanha As TextWriter = Console.Out
        Dim Konsoli As New StringWriter()
        ' Console output is captured so tests can search Main's log; the Finally restores the real
        ' writer even when Main throws or the assertion fails.
        Console.SetOut(Konsoli)
        Try
            ' Main is expected to return 0 even for inputs it reports as errors.
            Assert.Equal(0, Moduuli.Main(args))
        Finally
            Console.SetOut(Vanha)
        End Try
        Loki = Konsoli.ToString()
        ' The relative path resolves inside the fresh folder because CurrentDirectory was set to
        ' it above.
        If Not File.Exists("RIVO.KIR") OrElse File.ReadAllText("RIVO.KIR") = "" Then Return Nothing
        Return File.ReadAllLines("RIVO.KIR")
    End Function

    <Fact>
    Public Sub RatkaiseeViimeisenRivinJaKirjoittaaVastaukset()
        Dim Loki As String = ""
        ' From the members 2 4 6 8, the expected next two members are 10 and 12, and the log shows
        ' the last answer.
        Assert.Equal({"10", "12"}, AjaMain("4 2 2 4 6 8" & vbLf, Loki))
        Assert.Contains("Vastaus = 12", Loki)
    End Sub

    <Fact>
    Public Sub TarkistaaRatkaistutRivit()
        Dim Loki As String = ""
        Assert.Equal({"1Rivi : OK", "2Rivi : 4 <> 5", "G"}, AjaMain("4 2 2 4 6 8 10 12" & vbLf & "3 1 1 2 3 5" & vbLf & "3 1 A C E" & vbLf, Loki))
    End Sub

    <Fact>
    Public Sub SarakemuotoLuetaanArgumentinTiedostosta()
        Dim Loki As String = ""
        ' The column-format input is read from the file named as the argument instead of RIVO.LUK.
        Assert.Equal({"4D", "5E"}, AjaMain("3 2" & vbLf & "1A" & vbLf & "2B" & vbLf & "3C" & vbLf, Loki, "sarake.luk"))
    End Sub

    <Fact>
    Public Sub VirheetKirjataanJaAjoJatkuu()
        Dim Loki As String = ""
        ' A missing input file gives no RIVO.KIR and only a log message.
        Assert.Null(AjaMain(Nothing, Loki, "puuttuu.luk"))
        Assert.Contains("Tiedostoa puuttuu.luk ei löydy.", Loki)

        ' Each call overwrites Loki, so every Contains checks only the latest run.
        AjaMain(vbLf, Loki)
        Assert.Contains("VIRHE: Rivi tyhjä", Loki)

        Assert.Single(AjaMain("2 1 1 2" & vbLf, Loki))
        Assert.Contains("VIRHE: Sääntörike, jäsenten lukumäärä", Loki)

        ' An over-long member is logged as a rule violation, yet the line is still solved.
        Assert.Equal({"D"}, AjaMain("3 1 AAAAAAAAAAAAAAAAAAAAA B C" & vbLf, Loki))
        Assert.Contains("VIRHE: Sääntörike, jäsenen maxpituus", Loki)
    End Sub

    <Theory>
    <InlineData("3 1 A1 B2 C3", "D4", "+1,+1")>
    <InlineData("3 1 27 18 12", "8", ",*0")>
    <InlineData("3 1 5 5 5", "5", "toisto")>
    <InlineData("6 2 1 A 2 B 3 C", "4|D", "Toisto  = 2")>
    <InlineData("3 1 A AB ABC", "ABCD", "tekstipohjainen")>
    <InlineData("4 1 9 1 2 3", "4", "- Eka jäsen")>
    <InlineData("3 2 1 7 3", "7|3", "PANIC")>
    Public Sub JokainenSaantoRatkaisee(ByVal Rivi As String, ByVal Vastaus As String, ByVal Ratkaisu As String)
        Dim Loki As String = ""
        ' A "|" in the expected value separates answers that arrive as separate RIVO.KIR lines.
        Assert.Equal(Vastaus.Split("|"c), AjaMain(Rivi & vbLf, Loki))
        Assert.Contains(Ratkaisu, Loki)
    End Sub

    ' Prepares a SarjaS as Main does before each call.
    Private Shared Function Sarjaksi(ByVal ParamArray Jasenet() As String) As SarjaS
        Dim Sarja As New SarjaS
        ' ReDim takes an upper bound, so SarjanMaxPituus + 1 members exist, but the loop sizes
        ' Luvut only for the first SarjanMaxPituus.
        ReDim Sarja.Jasen(SarjanMaxPituus)
        For ir = 0 To SarjanMaxPituus - 1
            ReDim Sarja.Jasen(ir).Luvut(SarjanMaxPituus * 2)
        Next
        For ir = 0 To Jasenet.Length - 1
            Sarja.Jasen(ir).Merkkijono = Jasenet(ir)
        Next
        Sarja.JaseniaLaskettu = Jasenet.Length
        Return Sarja
    End Function

    <Fact>
    Public Sub RatkaiseSeuraavaJasenValmiistaSarjasta()
        Dim Sarja As SarjaS = Sarjaksi("3", "6", "12")
        ' 3, 6, 12 doubles each step, so 24 follows.
        Assert.Equal("24", RatkaiseSeuraavaJasen(Sarja))
        Assert.True(Sarja.RatkaisuOK)

        Sarja = Sarjaksi("1", "7", "3")
        ' 1, 7, 3 is expected to leave RatkaisuOK False.
        RatkaiseSeuraavaJasen(Sarja)
        Assert.False(Sarja.RatkaisuOK)
    End Sub

    <Fact>
    Public Sub MuunnoksetKirjaimistaJaKirjaimiksi()
        ' Letters count base 26 from 1 and lowercase is accepted: "ab" = 1*26 + 2 = 28, and 27
        ' gives "AA".
        Assert.Equal(28L, MuunnaKirjaimetLuvuksi("ab"))
        Assert.Equal("Z", MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi("Z")))
        Assert.Equal("AA", MuunnaLukuKirjaimiksi(27))
        Assert.Equal("AZ", MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi("AZ")))
        Assert.Equal(" ", MuunnaLukuKirjaimiksi(-1))

        Dim Arvot(2) As Long
        MuunnaKirjaimetArvoiksi("AZ ", Arvot)
        ' A space becomes 0.
        Assert.Equal({1L, 26L, 0L}, Arvot)
    End Sub

    <Fact>
    Public Sub MuunnaJasenLuvuiksiJakaaOsiin()
        Dim Jasen As New JasenS
        ReDim Jasen.Luvut(SarjanMaxPituus * 2)
        ' Letter and digit runs become separate parts: "A", "12", "B".
        MuunnaJasenLuvuiksi("A12B", Jasen)
        Assert.Equal(3, Jasen.Lukuja)
        Assert.Equal({1L, 12L, 2L}, {Jasen.Luvut(0).Arvo, Jasen.Luvut(1).Arvo, Jasen.Luvut(2).Arvo})
        Assert.Equal({True, False, True}, {Jasen.Luvut(0).Kirjaimia, Jasen.Luvut(1).Kirjaimia, Jasen.Luvut(2).Kirjaimia})

        ReDim Jasen.Luvut(SarjanMaxPituus * 2)
        MuunnaJasenLuvuiksi("ABCDEFGHIJKLMN", Jasen)
        Assert.Equal(1, Jasen.Lukuja)
        ' A 14-letter run stays one part whose value is Nulli.
        Assert.Equal(Nulli, Jasen.Luvut(0).Arvo)
    End Sub

End Class
