' Predicts the next members of short series read from a text file, then writes the answers, or a
' per-line OK/mismatch check, to an output file. Main reads the file one line at a time through
' LueTiedosto. For each member still to compute, it hands RatkaiseSeuraavaJasen a working SarjaS
' that holds either every known member or every Toisto-th one. RatkaiseSeuraavaJasen splits
' members into digit and letter fields, with letters read as base-26 numbers, and looks for a
' constant difference or ratio per field. Failing that, it checks for a series of identical
' members, and last for a text rule built from TapaHaeJono, TapaMuutaJono and TapaLisaaJono, whose
' module-level counters and toggles make their results depend on call order and on the Eka resets.
Imports System.IO

Public Module Moduuli

    Public Const Ohjelmanimi As String = "RIVO"


    ''' <summary>
    ''' Bounds every array here: Main's string arrays and Sarja.Jasen have indices 0 to 10, and each
    ''' member's Luvut has indices 0 to 20 (twice this value).
    ''' </summary>
    Public Const SarjanMaxPituus As Long = 10
    ''' <summary>
    ''' Only checked in Main, where a longer member prints an error message and processing
    ''' continues.
    ''' </summary>
    Public Const JasenenMaxPituus As Long = 20
    ''' <summary>
    ''' Index 0 is a space, so a letter's position in this string is its value (A=1 … Z=26), and
    ''' index 0 decodes back to a space.
    ''' </summary>
    Public Const AakkosetString As String = " ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    Public Const Aakkosia As Long = 26
    ''' <summary>
    ''' Sentinel meaning "no value" in Arvo, Yhteenlasku and Kertolasku, and also used as a
    ''' loop-abort flag in Main and RatkaiseSeuraavaJasen; a genuine value equal to it is treated as
    ''' missing.
    ''' </summary>
    Public Const Nulli As Long = -99499


    ''' <summary>
    ''' Working set for one call of RatkaiseSeuraavaJasen: entries 0 to JaseniaLaskettu-1 of Jasen
    ''' are the known members, entry JaseniaLaskettu receives the prediction, and RatkaisuOK reports
    ''' whether one was found.
    ''' </summary>
    Public Structure SarjaS
        Dim Jasen() As JasenS
        Dim JaseniaLaskettu As Integer
        Dim RatkaisuOK As Boolean
    End Structure

    ''' <summary>
    ''' One member; Luvut holds its digit and letter runs as numbers in order, and Lukuja tells how
    ''' many of those slots are in use.
    ''' </summary>
    Public Structure JasenS
        Dim Merkkijono As String              'Jasen annetussa merkkijono muodossa
        Dim Luvut() As LukujaS                'Jasen luku muodossa
        Dim Lukuja As Integer                     'Luku lukujen määräksi
    End Structure
    ''' <summary>
    ''' For members before the last, Yhteenlasku and Kertolasku hold the difference and ratio to the
    ''' same field of the next member; on the last known member they hold the step shared by the
    ''' whole series, or Nulli.
    ''' </summary>
    Public Structure LukujaS
        Dim Arvo As Long                'Luku
        Dim Kirjaimia As Boolean        'Kirjaimia luukalusa, false = pelkkä luku
        Dim Yhteenlasku As Long         'Yhteenlaskun osuus
        Dim Kertolasku As Double        'Kertolaskun osuus
    End Structure

    ''' <summary>
    ''' Loops until LueTiedosto sets Rivi to 0, handling one series per pass, and returns 0 on every
    ''' path that completes; the output name is fixed, only the input name can come from the first
    ''' argument.
    ''' </summary>
    Public Function Main(ByVal args() As String) As Integer
        'Aliohjelman alku
        Dim Jasenia, ir, JaseniaAnnettu, Yrite, Toisto As Integer
        Dim KaikkiSarja(SarjanMaxPituus) As String
        Dim JasenetS(SarjanMaxPituus) As String
        Dim Sarja As SarjaS
        Dim LongestTime As Long
        Dim ConsoliinAlkuAika As Long
        Dim Rivi As Integer

        Dim TiedostoLuk, TiedostoKir As String
        TiedostoLuk = Ohjelmanimi & ".LUK"
        TiedostoKir = Ohjelmanimi & ".KIR"
        Rivi = 1
        KirjoitaConsoliin("Ohjelma " & Ohjelmanimi & " käynnistetty.")
        KirjoitaConsoliin("Komentojono " & Environment.CommandLine)
        KirjoitaConsoliin("Argumentteja = " & CStr(args.Length))
        If args.Length > 0 Then
            KirjoitaConsoliin("Argumentti1 = " & args(0))
            TiedostoLuk = Trim(args(0))
        End If
        KirjoitaConsoliin("Suoritushakemisto " & Environment.CurrentDirectory)
        KirjoitaConsoliin("Lukutiedosto " & TiedostoLuk)
        KirjoitaConsoliin("Kirjotustiedosto " & TiedostoKir)
        KirjoitaConsoliin("")

        ' Rivi is the 1-based file line LueTiedosto should read next; it returns it advanced to
        ' the following line, or 0 when no further series follows.
        While Rivi > 0
            ConsoliinAlkuAika = Environment.TickCount
            LueTiedosto(TiedostoLuk, JasenetS, Jasenia, JaseniaAnnettu, Rivi)
            ' These checks only print a message; the series is still processed with whatever was
            ' read.
            If Jasenia + JaseniaAnnettu > SarjanMaxPituus Then KirjoitaConsoliin("VIRHE: Sääntörike, sarjan maxpituus")
            If Jasenia < 3 Then KirjoitaConsoliin("VIRHE: Sääntörike, jäsenten lukumäärä")
            If JaseniaAnnettu < 1 Then KirjoitaConsoliin("VIRHE: Jäsenten ilmoitusnro < 1")
            For ir = 0 To Jasenia - 1
                If JasenetS(ir).Length > JasenenMaxPituus Then KirjoitaConsoliin("VIRHE: Sääntörike, jäsenen maxpituus")
            Next
            ' KaikkiSarja starts as the given members and grows by one computed member per pass
            ' below, so each later prediction also uses the earlier predictions.
            For Yrite = 0 To Jasenia - 1
                KaikkiSarja(Yrite) = JasenetS(Yrite)
            Next

            Dim SarjanPituus As Integer = Jasenia
            ' One pass per member to compute; SarjanPituus is the current length of KaikkiSarja
            ' and also the index the new member is written to.
            For Yrite = 0 To JaseniaAnnettu - 1 'Montako lasketaan
                ' Toisto is the stride of the subsequence tried; strides run from 1 upward and the
                ' loop stops at the first that solves, up to half the length so the subsequence
                ' keeps at least two members.
                For Toisto = 1 To Int(SarjanPituus / 2) ' Jaseniaarvataanmontako toisto
                    ' Re-dimensioning clears every member, including Merkkijono and Kirjaimia, so
                    ' nothing leaks from the previous attempt into RatkaiseSeuraavaJasen or
                    ' MuunnaJasenLuvuiksi.
                    ReDim Sarja.Jasen(SarjanMaxPituus)
                    For Varmista = 0 To SarjanMaxPituus - 1
                        ReDim Sarja.Jasen(Varmista).Luvut(SarjanMaxPituus * 2) 'Sallitaan yhteen jäseneen kaksin kertaa luvut verattuna sarjan jäseniin
                    Next
                    Sarja.RatkaisuOK = False

                    ' The subsequence has Int(SarjanPituus / Toisto) members, which is also how
                    ' many values the loop below visits.
                    ir = CInt(Int(SarjanPituus / Toisto))
                    Sarja.JaseniaLaskettu = ir
                    Dim x As Integer
                    ' Walks back from position SarjanPituus in steps of Toisto. For series 1 5 2 6
                    ' 3 7 (length 6) and Toisto 2: ir is 3, x runs 4, 2, 0, and Jasen(2),
                    ' Jasen(1), Jasen(0) get 3, 2, 1 in their original order. The call then
                    ' returns 4 (difference 1).
                    For x = SarjanPituus - Toisto To 0 Step -Toisto 'lasketaan kaikki toistot ja onko ristiriita
                        Sarja.Jasen(ir - 1).Merkkijono = KaikkiSarja(x)
                        ir = ir - 1
                    Next
                    ' Stored even when the attempt fails; a later stride or the fallback below
                    ' overwrites it.
                    KaikkiSarja(SarjanPituus) = RatkaiseSeuraavaJasen(Sarja)
                    If Sarja.RatkaisuOK Then
                        If Toisto > 1 Then KirjoitaConsoliin(" + Toisto  = " & CStr(Toisto) & " välein")
                        Exit For
                    End If
                Next
                ' RatkaisuOK comes from the last stride tried, so it is True only if the loop left
                ' through Exit For.
                If Sarja.RatkaisuOK Then
                    KirjoitaConsoliin("Vastaus = " & KaikkiSarja(SarjanPituus))
                Else
                    ' Fallback with stride 1: drops the first member and solves from the rest.
                    ReDim Sarja.Jasen(SarjanMaxPituus)
                    For Varmista = 0 To SarjanMaxPituus - 1
                        ReDim Sarja.Jasen(Varmista).Luvut(SarjanMaxPituus * 2) 'Sallitaan yhteen jäseneen luvut verattuna sarjan jaseniin
                    Next
                    Sarja.RatkaisuOK = False
                    For ir = 0 To SarjanPituus - 2
                        Sarja.Jasen(ir).Merkkijono = KaikkiSarja(ir + 1)
                    Next
                    ' After the For loop, ir equals SarjanPituus - 1, which is the number of
                    ' members just copied.
                    Sarja.JaseniaLaskettu = ir
                    KaikkiSarja(SarjanPituus) = RatkaiseSeuraavaJasen(Sarja)
                    If Sarja.RatkaisuOK Then
                        KirjoitaConsoliin("  - Eka jäsen")
                        KirjoitaConsoliin("Vastaus = " & KaikkiSarja(SarjanPituus))
                    Else
                        KirjoitaConsoliin("Ei ratkaisua. PANIC!")
                        For ir = 0 To Jasenia + JaseniaAnnettu - SarjanPituus - 1
                            KaikkiSarja(SarjanPituus) = KaikkiSarja(SarjanPituus - 2)
                            SarjanPituus = SarjanPituus + 1
                            Yrite = Yrite + 1
                        Next

                        SarjanPituus = SarjanPituus - 1
                    End If
                End If
                SarjanPituus = SarjanPituus + 1
            Next


            ' A nonzero Rivi means LueTiedosto saw another line, so this series is a test.
            ' Computed members are compared with the extra tokens on the line beyond Jasenia, and
            ' the outcome is logged under Rivi - 1, the line just read. With Rivi 0, the answers
            ' themselves are appended.
            If Rivi Then
                For Yrite = Jasenia To SarjanPituus - 1
                    If KaikkiSarja(Yrite) <> JasenetS(Yrite) Then
                        KirjoitaTiedostoDebug(TiedostoKir, CStr(Rivi - 1) & "Rivi : " & KaikkiSarja(Yrite) & " <> " & JasenetS(Yrite))
                        ' Nulli marks a mismatch so the OK line below is skipped; Exit For keeps
                        ' Next from changing it.
                        Yrite = Nulli
                        Exit For
                    End If
                Next
                If Yrite <> Nulli Then KirjoitaTiedostoDebug(TiedostoKir, CStr(Rivi - 1) & "Rivi : OK")
            Else
                ' Passes the given count and the full length, so only the computed positions are
                ' written.
                KirjoitaTiedosto(TiedostoKir, KaikkiSarja, Jasenia, SarjanPituus)
            End If

            ' Timing is reported only for a successful last member; LongestTime keeps the largest
            ' time over all series processed.
            If Sarja.RatkaisuOK Then
                If (Environment.TickCount - ConsoliinAlkuAika) > LongestTime Then LongestTime = Environment.TickCount - ConsoliinAlkuAika
                KirjoitaConsoliin("laskentaika about " & CStr(Environment.TickCount - ConsoliinAlkuAika) & "ms")

            End If
        End While

        KirjoitaConsoliin("Näkemiin...")
        Return 0
    End Function

    'Palauttaa seuraavan jäsenen, rakenteeseen myös rakenteen tiedot
    Public Function RatkaiseSeuraavaJasen(ByRef Sarja As SarjaS) As String
        ' Expects Jasen(0 … JaseniaLaskettu-1).Merkkijono filled and Luvut arrays allocated, as
        ' Main does. It tries numeric steps, then repetition, then text rules, in that order, and
        ' sets RatkaisuOK. It returns Jasen(JaseniaLaskettu).Merkkijono, which stays unset when no
        ' method succeeds.
        RatkaiseSeuraavaJasen = "Null"

        'Aliohjelman alkuarvojen määrittelyjä
        Dim index, iy, ir As Integer
        Dim Ratkaisu As String = ""

        'Muutetaan jäsenet luvuiksi
        For index = 0 To Sarja.JaseniaLaskettu - 1
            ' Fills Arvo, Kirjaimia and Lukuja of each known member from its text.
            MuunnaJasenLuvuiksi(Sarja.Jasen(index).Merkkijono, Sarja.Jasen(index))
        Next

        'Alustetaan jäsenten luvut oletuksina

        For index = 0 To SarjanMaxPituus - 1
            ' Steps of all members start as Nulli so a field whose difference or ratio cannot be
            ' computed stays marked missing.
            For iy = 0 To SarjanMaxPituus * 2 - 1
                Sarja.Jasen(index).Luvut(iy).Kertolasku = Nulli
                Sarja.Jasen(index).Luvut(iy).Yhteenlasku = Nulli
            Next
        Next

        'Erotetaan lukujen erotukset ja suhteet
        For index = 0 To Sarja.JaseniaLaskettu - 2
            For iy = 0 To Sarja.Jasen(index).Lukuja - 1
                ' Fields the next member lacks get no step and keep Nulli.
                If iy > Sarja.Jasen(index + 1).Lukuja - 1 Then Exit For 'jottäjatkaa loopin päähän
                Sarja.Jasen(index).Luvut(iy).Yhteenlasku = Sarja.Jasen(index + 1).Luvut(iy).Arvo - Sarja.Jasen(index).Luvut(iy).Arvo
                ' A ratio needs both values nonzero; 12 then 8 gives 0.666…, while a 0 on either
                ' side leaves Nulli.
                If (Not (Sarja.Jasen(index + 1).Luvut(iy).Arvo = 0)) And (Not (Sarja.Jasen(index).Luvut(iy).Arvo = 0)) Then Sarja.Jasen(index).Luvut(iy).Kertolasku = Sarja.Jasen(index + 1).Luvut(iy).Arvo / Sarja.Jasen(index).Luvut(iy).Arvo
            Next
        Next

        'Erotetaan mistä laskut ovat peräisin viimeisellä
        For iy = 0 To SarjanMaxPituus * 2 - 1
            ' The last known member becomes the accumulator for the common step. Each pair's step
            ' is compared with the next one, and at index JaseniaLaskettu-2 the "next" is the
            ' accumulator itself. So with three or more members, a difference survives only if all
            ' differences are equal. With two members, only a difference of 0 can survive, and no
            ' ratio, since ratio 1 is excluded.
            Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Kertolasku = 1
            Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Yhteenlasku = 0
        Next
        For index = 0 To Sarja.JaseniaLaskettu - 2
            For iy = 0 To Sarja.Jasen(index).Lukuja - 1
                ' Once the accumulator is Nulli it stays Nulli. Example 2 4 6: differences 2 and 2
                ' keep 2. Ratios 2 and 1.5 differ, so the ratio becomes Nulli.
                If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Yhteenlasku = Nulli And Sarja.Jasen(index).Luvut(iy).Yhteenlasku = Sarja.Jasen(index + 1).Luvut(iy).Yhteenlasku Then
                    Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Yhteenlasku = Sarja.Jasen(index).Luvut(iy).Yhteenlasku
                Else
                    Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Yhteenlasku = Nulli
                End If
                ' Ratio 1 is refused so an unchanging field is not read as multiplication by one.
                If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Kertolasku = Nulli And Sarja.Jasen(index).Luvut(iy).Kertolasku = Sarja.Jasen(index + 1).Luvut(iy).Kertolasku And Not Sarja.Jasen(index).Luvut(iy).Kertolasku = 1 Then
                    Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Kertolasku = Sarja.Jasen(index).Luvut(iy).Kertolasku
                Else
                    Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(iy).Kertolasku = Nulli
                End If
            Next
        Next


        'Lasketaseuraavajäsenalkuarvot, kertolaskujen ja yhteenlaskujen ratkaisut
        For iy = 0 To SarjanMaxPituus * 2 - 1
            ' The prediction goes into slot JaseniaLaskettu; fields start as Nulli so any field
            ' with no surviving step stays missing.
            Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(iy).Arvo = Nulli
        Next
        ' Field count and the digit/letter kind of each field are copied from the last known
        ' member.
        Sarja.Jasen(Sarja.JaseniaLaskettu).Lukuja = Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Lukuja
        For index = 0 To Sarja.Jasen(Sarja.JaseniaLaskettu).Lukuja - 1
            Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Kirjaimia = Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kirjaimia
            ' Continuing 2 4 6: the last value 6 plus the shared difference 2 gives 8.
            If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Yhteenlasku = Nulli Then Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo = Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Arvo + Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Yhteenlasku
            ' When both an additive and a multiplicative step survive, this overwrites the sum, so
            ' multiplication wins. CLng rounds the product with ties to even, so 12 * (2/3)
            ' becomes 8.
            If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kertolasku = Nulli Then Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo = CLng(Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Arvo * Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kertolasku)
        Next

        'Kokeillaan onko luvuissa muutosta
        Sarja.RatkaisuOK = False
        For index = 0 To Sarja.Jasen(Sarja.JaseniaLaskettu).Lukuja - 1
            ' Accepts if some field has a difference other than 0 and a ratio other than 1, and
            ' Nulli counts as both. A series whose every field keeps difference 0 is rejected here
            ' and left to the repetition check.
            If (Not (Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Yhteenlasku = 0)) And Not (Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kertolasku = 1) Then
                Sarja.RatkaisuOK = True
                Exit For
            End If
        Next
        ' Writing Nulli into field 0 makes the final scan below fail.
        If Not Sarja.RatkaisuOK Then Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(0).Arvo = Nulli

        'Tarkistetaanmuuttaako lukujen määrä?
        For index = 0 To Sarja.JaseniaLaskettu - 2
            ' Any pair of known members with different field counts also forces failure.
            If Sarja.Jasen(index).Lukuja <> Sarja.Jasen(index + 1).Lukuja Then Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(0).Arvo = Nulli
        Next

        'Tarkistetaan ettäkaikki luvutissaan
        Sarja.RatkaisuOK = True
        ' The verdict rests only on this scan: a field still Nulli is reset to 0 and fails the
        ' whole prediction.
        For index = 0 To Sarja.Jasen(Sarja.JaseniaLaskettu).Lukuja - 1
            If Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo = Nulli Then
                Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo = 0
                Sarja.RatkaisuOK = False
                Exit For
            End If
        Next

        'Muodostetaan merkkijonoksi vastaus
        If Sarja.RatkaisuOK Then
            ' Text is rebuilt field by field: letter fields through MuunnaLukuKirjaimiksi, digit
            ' fields through Str with its leading sign space trimmed, so a negative digit field
            ' keeps its minus sign.
            For index = 0 To Sarja.Jasen(Sarja.JaseniaLaskettu).Lukuja - 1
                If Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Kirjaimia = True Then
                    Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono = Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono _
& MuunnaLukuKirjaimiksi(Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo)
                Else
                    Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono = Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono _
 & Trim(Str(Sarja.Jasen(Sarja.JaseniaLaskettu).Luvut(index).Arvo))
                End If


            Next
            ' Console summary lists, per field, the surviving ratio (*) and difference (+).
            Ratkaisu = "  Ratkaisu = luku   "
            For index = 0 To Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Lukuja - 1
                If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kertolasku = Nulli Then Ratkaisu = Ratkaisu & ",*" & CStr(Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Kertolasku)
                If Not Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Yhteenlasku = Nulli Then Ratkaisu = Ratkaisu & ",+" & CStr(Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Luvut(index).Yhteenlasku)
            Next

            KirjoitaConsoliin(Ratkaisu)
        End If

        'Tehdäänvielä toistinarviointi
        If Not Sarja.RatkaisuOK Then
            ' If every known member has identical text, the next member is that same text.
            Sarja.RatkaisuOK = True
            For index = 0 To Sarja.JaseniaLaskettu - 2
                If Not (Sarja.Jasen(index).Merkkijono = Sarja.Jasen(index + 1).Merkkijono) Then Sarja.RatkaisuOK = False
            Next
            If Sarja.RatkaisuOK Then
                Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono = Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Merkkijono
                Ratkaisu = "  Ratkaisu = toisto"
                KirjoitaConsoliin(Ratkaisu)
            End If
        End If
        'Aivot välissä
        '1. Taso
        If Not Sarja.RatkaisuOK Then
            ' Brute-force search over four method numbers. Each loop probes its function with "A"
            ' and Eka True, which also resets that function's counter. On "A" every defined Case
            ' yields non-empty text, so each loop runs through the Case numbers and stops at the
            ' first undefined one; the 1000 bound is never reached.
            For HaeTapa = 0 To 1000
                Dim Ehdokas As String = TapaHaeJono("A", HaeTapa, True)
                If Ehdokas = "Null" Then Exit For
                For MuutaTapa = 0 To 1000
                    Ehdokas = TapaMuutaJono("A", MuutaTapa, True)
                    If Ehdokas = "Null" Then Exit For
                    For LisaaTapa = 0 To 1000
                        Ehdokas = TapaLisaaJono("A", "A", LisaaTapa, True)
                        If Ehdokas = "Null" Then Exit For
                        For KohdeTapa = 0 To 1000
                            ' KohdeTapa chooses how the member itself is reshaped before being
                            ' used as the Kohde argument of TapaLisaaJono.
                            Ehdokas = TapaMuutaJono("A", KohdeTapa, True)
                            If Ehdokas = "Null" Then Exit For
                            ' These probe results are discarded. Their purpose is the Eka reset of
                            ' the TapaLisaaJono and TapaHaeJono counters, so that inside the pair
                            ' loop those counters number the calls from the first pair on.
                            Ehdokas = TapaLisaaJono("A", "A", 0, True)
                            Ehdokas = TapaHaeJono("A", 0, True)
                            ' With fewer than three known members there are fewer than two pairs,
                            ' so no text rule is checked for any combination.
                            If 1 > Sarja.JaseniaLaskettu - 2 Then Exit For
                            For ir = 0 To Sarja.JaseniaLaskettu - 2
                                ' Candidate rule: next =
                                ' TapaLisaaJono(TapaMuutaJono(TapaHaeJono(member))), with the
                                ' member reshaped by KohdeTapa as Kohde. For example, the
                                ' combination 1, 1, 0, 0 (last character, shift +1, Kohde in
                                ' front, member unchanged) maps "A" to "AB" and "AB" to "ABC".
                                Ehdokas = TapaHaeJono(Sarja.Jasen(ir).Merkkijono, HaeTapa, False)
                                Ehdokas = TapaMuutaJono(Ehdokas, MuutaTapa, False)
                                Ehdokas = TapaLisaaJono(Ehdokas, TapaMuutaJono(Sarja.Jasen(ir).Merkkijono, KohdeTapa, False), LisaaTapa, False)

                                If Not (Ehdokas = Sarja.Jasen(ir + 1).Merkkijono) Then
                                    ' Nulli flags the combination as failed; the check below
                                    ' relies on it because a completed loop leaves ir at
                                    ' JaseniaLaskettu - 1.
                                    ir = Nulli
                                    Exit For
                                End If
                            Next
                            If ir <> Nulli Then
                                ' The combination that fits every pair is applied to the last
                                ' known member to produce the prediction.
                                Ehdokas = TapaHaeJono(Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Merkkijono, HaeTapa, False)
                                Ehdokas = TapaMuutaJono(Ehdokas, MuutaTapa, False)
                                Ehdokas = TapaLisaaJono(Ehdokas, TapaMuutaJono(Sarja.Jasen(Sarja.JaseniaLaskettu - 1).Merkkijono, KohdeTapa, False), LisaaTapa, False)
                                Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono = Ehdokas
                                Sarja.RatkaisuOK = True
                                Ratkaisu = "  Ratkaisu = tekstipohjainen   ZXYQ=" & HaeTapa & " " & MuutaTapa & " " & LisaaTapa & " " & KohdeTapa
                                KirjoitaConsoliin(Ratkaisu)
                                ' Setting the outer loop variables to their bound ends those loops
                                ' too, since each Next then steps past 1000.
                                HaeTapa = 1000
                                MuutaTapa = 1000
                                LisaaTapa = 1000
                                Exit For
                            End If
                        Next
                    Next
                Next
            Next
        End If
        RatkaiseSeuraavaJasen = Sarja.Jasen(Sarja.JaseniaLaskettu).Merkkijono
    End Function

    'Uusia funktioita sarjojen ratkaisuun [START]
    Private TapaHaeAloitusOK As Boolean
    ''' <summary>
    ''' Module state for TapaHaeJono: TapaHaeAloitusOK flips on every call, and TapaHaeTavatDone
    ''' counts calls since the last call with Eka True.
    ''' </summary>
    Private TapaHaeTavatDone As Integer

    ''' <summary>
    ''' Picks a piece of Jono chosen by Tapa. An undefined Tapa, or an empty piece (for example Mid
    ''' past the end), returns "Null".
    ''' </summary>
    Function TapaHaeJono(ByVal Jono As String, _
ByVal Tapa As Integer, Optional ByVal Eka As Boolean = False _
) As String

        ' The flip happens before the Select, so cases 8 and 9 alternate between first and last
        ' character from one call to the next.
        If TapaHaeAloitusOK = True Then
            TapaHaeAloitusOK = False
        Else
            TapaHaeAloitusOK = True
        End If

        TapaHaeTavatDone = TapaHaeTavatDone + 1
        ' The reset comes after the increment, so a call with Eka True itself sees a count of 0.
        If Eka Then TapaHaeTavatDone = 0

        'Tapojen määritelmät
        Dim Lajittelussa As String
        Dim TapaHaeLopputulos As String = "Null"


        Select Case Tapa
            Case 0
                Lajittelussa = Left(Jono, 1)
            Case 1
                Lajittelussa = Right(Jono, 1)
            Case 2
                If Len(Jono) > 1 Then
                    ' The Double start position is rounded when converted to Integer; adding 0.1
                    ' avoids a .5 tie on odd lengths. Length 5 gives 2.55, so position 3, where
                    ' 2.5 would round to even 2. Length 4 gives 2.05, so position 2.
                    Lajittelussa = Mid(Jono, (Len(Jono) + 0.1) / 2, 1)
                Else
                    Lajittelussa = Left(Jono, 1)
                End If
            Case 3
                If Len(Jono) > 1 Then
                    Lajittelussa = Mid(Jono, Len(Jono) - 1, 1)
                Else
                    Lajittelussa = Right(Jono, 1)
                End If
            Case 4
                If Len(Jono) > 1 Then
                    Lajittelussa = Mid(Jono, 2, 1)
                Else
                    Lajittelussa = Left(Jono, 1)
                End If
            Case 5
                Lajittelussa = Left(Jono, 1)
            Case 6
                If Len(Jono) > 1 Then
                    Lajittelussa = Left(Jono, 2)
                Else
                    ' A one-character Jono yields a fixed literal instead of a two-character
                    ' piece.
                    Lajittelussa = "F466ZX"
                End If
            Case 7
                If Len(Jono) > 1 Then
                    Lajittelussa = Right(Jono, 2)
                Else
                    Lajittelussa = "F466ZX"
                End If

            Case 8, 9
                If TapaHaeAloitusOK Then
                    Lajittelussa = Left(Jono, 1)
                Else
                    Lajittelussa = Right(Jono, 1)
                End If

            Case 10, 11
                ' A count of 0 (the Eka call) returns "A"; otherwise the k-th call after a reset
                ' picks character k, and a position past the end gives "Null".
                If TapaHaeTavatDone = 0 Then
                    Lajittelussa = "A"
                Else
                    Lajittelussa = Mid(Jono, TapaHaeTavatDone, 1)
                End If
            Case 12, 13
                If TapaHaeTavatDone = 0 Then
                    Lajittelussa = "A"
                ElseIf Len(Jono) - TapaHaeTavatDone + 1 < 1 Then
                    Lajittelussa = "F466ZX"
                Else
                    Lajittelussa = Mid(Jono, Len(Jono) - TapaHaeTavatDone + 1, 1)
                End If
        End Select
        If Len(Lajittelussa) > 0 Then TapaHaeLopputulos = Lajittelussa
        Return TapaHaeLopputulos
    End Function


    ''' <summary>
    ''' TapaMuutaAloitusOK flips on every call. On calls where it was True, TapaMuutaAloitusOK2 also
    ''' flips and TapaMuutaTavatDone grows by one, so both change only every second call. Two calls
    ''' per pair in RatiseSeuraavaJasen therefore advance the count by one.
    ''' </summary>
    Private TapaMuutaAloitusOK As Boolean
    Private TapaMuutaAloitusOK2 As Boolean
    Private TapaMuutaTavatDone As Integer

    ''' <summary>
    ''' Transforms Jono by Tapa. The shift used by many cases moves each digit by one as a number (9
    ''' becomes 10, 0 becomes -1). Every other character is moved through its base-26 value: Z+1
    ''' becomes AA, A-1 and anything below become a space, a space+1 becomes A, and characters
    ''' outside the alphabet count as -1.
    ''' </summary>
    Function TapaMuutaJono(ByVal Jono As String, _
         ByVal Tapa As Integer, Optional ByVal Eka As Boolean = False) As String
        If TapaMuutaAloitusOK Then
            TapaMuutaAloitusOK = False

            If TapaMuutaAloitusOK2 = True Then
                TapaMuutaAloitusOK2 = False
            Else
                TapaMuutaAloitusOK2 = True
            End If

            TapaMuutaTavatDone = TapaMuutaTavatDone + 1
        Else
            TapaMuutaAloitusOK = True
        End If


        ' The Eka reset comes after the state update, so a call with Eka True sees a count of 0.
        If Eka Then TapaMuutaTavatDone = 0

        Dim TekstiPohja As String
        Dim Laskin As Integer
        Dim Lajittelussa As String
        Dim TapaMuutaLopputulos As String = "Null"

        Select Case Tapa
            Case 0
                Lajittelussa = Jono

            Case 1
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        ' Lajittelussa starts as Nothing, which & treats as an empty string.
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                    End If
                Next

            Case 2
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                    End If
                Next
            Case 3
                Lajittelussa = Jono + Jono
            Case 4
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)

                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                    End If
                Next
                Lajittelussa = Lajittelussa & Lajittelussa

            Case 5
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                    End If
                Next
                Lajittelussa = Lajittelussa & Lajittelussa

            Case 6
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                    End If
                Next
                ' Repeats the last character of the shifted text.
                Lajittelussa = Lajittelussa & Right(Lajittelussa, 1)

            Case 7
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                    End If
                Next
                Lajittelussa = Lajittelussa & Right(Lajittelussa, 1)

            Case 8
                If Len(Jono) > 1 Then
                    ' Drops the last character; a single character is returned unchanged (case 9
                    ' drops the first the same way).
                    Lajittelussa = Left(Jono, Len(Jono) - 1)
                Else
                    Lajittelussa = Jono
                End If
            Case 9
                If Len(Jono) > 1 Then
                    Lajittelussa = Right(Jono, Len(Jono) - 1)
                Else
                    Lajittelussa = Jono
                End If
            Case 10
                If Len(Jono) > 1 Then
                    For Laskin = 1 To Len(Jono)
                        If Char.IsNumber(Jono, Laskin - 1) Then
                            Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                        Else
                            Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                        End If
                    Next
                    ' Drops the last character of the shifted result, so a digit that grew to two
                    ' characters (9 to 10) loses only its final 0.
                    Lajittelussa = Left(Lajittelussa, Len(Lajittelussa) - 1)
                Else
                    Lajittelussa = Jono

                End If
            Case 11
                If Len(Jono) > 1 Then
                    For Laskin = 1 To Len(Jono)
                        If Char.IsNumber(Jono, Laskin - 1) Then
                            Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                        Else
                            Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                        End If
                    Next
                    Lajittelussa = Left(Lajittelussa, Len(Lajittelussa) - 1)
                Else
                    Lajittelussa = Jono
                End If
            Case 12
                If Len(Jono) > 1 Then
                    ' Rotates right: "ABC" becomes "CAB"; case 13 rotates left to "BCA".
                    Lajittelussa = Right(Jono, 1) & Left(Jono, Len(Jono) - 1)
                Else
                    Lajittelussa = Jono
                End If
            Case 13
                If Len(Jono) > 1 Then
                    Lajittelussa = Right(Jono, Len(Jono) - 1) & Left(Jono, 1)
                Else
                    Lajittelussa = Jono
                End If
            Case 14
                If Len(Jono) > 1 Then
                    For Laskin = 1 To Len(Jono)
                        ' Prepending each character in turn reverses the text.
                        Lajittelussa = Mid(Jono, Laskin, 1) & Lajittelussa
                    Next
                Else
                    Lajittelussa = Jono
                End If

            Case 15
                ' Repeats Jono as many times as the count; a count of 0 leaves nothing, so Jono
                ' itself is used.
                For Laskin = 1 To TapaMuutaTavatDone
                    Lajittelussa = Lajittelussa & Jono
                Next
                If Len(Lajittelussa) < 1 Then Lajittelussa = Jono
            Case 16
                ' Count + 1 copies, so at least one.
                For Laskin = 0 To TapaMuutaTavatDone
                    Lajittelussa = Lajittelussa & Jono
                Next
            Case 17
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                    End If
                Next
                ' Doubling count + 1 times multiplies the length by 2^(count+1); a count of 2
                ' gives 8 copies.
                For Laskin = 0 To TapaMuutaTavatDone
                    Lajittelussa = Lajittelussa & Lajittelussa
                Next


            Case 18
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                    End If
                Next
                For Laskin = 0 To TapaMuutaTavatDone
                    Lajittelussa = Lajittelussa & Lajittelussa
                Next


            Case 19
                Lajittelussa = Jono & Right(Jono, 1)
            Case 20
                Lajittelussa = Left(Jono, 1) & Jono
            Case 21
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                    Else
                        ' Letters move by two while digits still move by one; case 23 below is the
                        ' downward version.
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 2)
                    End If
                Next


            Case 23
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 2)
                    End If
                Next


            Case 22, 24
                ' Shift direction follows TapaMuutaAloitusOK2, which flips every second call.
                If TapaMuutaAloitusOK2 Then
                    For Laskin = 1 To Len(Jono)
                        If Char.IsNumber(Jono, Laskin - 1) Then
                            Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                        Else
                            Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                        End If
                    Next
                Else
                    For Laskin = 1 To Len(Jono)
                        If Char.IsNumber(Jono, Laskin - 1) Then
                            Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) - 1)
                        Else
                            Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) - 1)
                        End If
                    Next
                End If
            Case 25
                For Laskin = 1 To Len(Jono)
                    If Char.IsNumber(Jono, Laskin - 1) Then
                        Lajittelussa = Lajittelussa & CStr(Val(Jono(Laskin - 1)) + 1)
                    Else
                        Lajittelussa = Lajittelussa & MuunnaLukuKirjaimiksi(MuunnaKirjaimetLuvuksi(Mid(Jono, Laskin, 1)) + 1)
                    End If
                Next

                ' TekstiPohja starts as Nothing; the shifted text is repeated count + 1 times.
                For Laskin = 0 To TapaMuutaTavatDone
                    TekstiPohja = TekstiPohja & Lajittelussa
                Next
                Lajittelussa = TekstiPohja
        End Select
        ' An undefined Tapa leaves Lajittelussa unset, which gives "Null".
        If Len(Lajittelussa) > 0 Then TapaMuutaLopputulos = Lajittelussa
        Return TapaMuutaLopputulos
    End Function


    ''' <summary>
    ''' TapaLisaaTavatDone grows on every call before the Eka reset, and TapaLisaaAloitusOK flips
    ''' after it, so cases 9 and 10 alternate from call to call.
    ''' </summary>
    Private TapaLisaaAloitusOK As Boolean
    Private TapaLisaaTavatDone As Integer

    ''' <summary>
    ''' Combines Jono with Kohde by Tapa; an undefined Tapa gives "Null".
    ''' </summary>
    Function TapaLisaaJono(ByVal Jono As String, _
        ByVal Kohde As String, _
        ByVal Tapa As Integer, Optional ByVal Eka As Boolean = False) As String

        TapaLisaaTavatDone = TapaLisaaTavatDone + 1
        If Eka Then TapaLisaaTavatDone = 0

        Dim Lajittelussa As String
        Dim TapaLisaaVirhe As Integer
        Dim TapaLisaalopputulos As String = "Null"

        If TapaLisaaAloitusOK = True Then
            TapaLisaaAloitusOK = False
        Else
            TapaLisaaAloitusOK = True
        End If

        Select Case Tapa
            Case 0
                Lajittelussa = Kohde & Jono
            Case 1
                Lajittelussa = Jono & Kohde
            Case 2
                Lajittelussa = Jono & Kohde & Jono

            Case 3
                If Len(Kohde) > 1 Then
                    ' The two halves overlap: Kohde "ABCD" with Jono "x" takes 3 characters from
                    ' each side, giving "ABCxBCD".
                    Lajittelussa = Left(Kohde, Int(Len(Kohde) / 2) + 1) + Jono + Right(Kohde, Int(Len(Kohde) / 2) + 1)
                Else
                    Lajittelussa = Jono & Kohde
                End If

            Case 4
                Lajittelussa = Jono
            Case 5
                If Len(Kohde) > 1 Then
                    ' Int((Len + 0.1) / 2) is the floor of half, so for Kohde "ABCDE" each side
                    ' keeps 2 characters and the middle C is dropped, giving Jono AB Jono DE Jono.
                    Lajittelussa = Jono & Left(Kohde, Int((Len(Kohde) + 0.1) / 2)) & Jono & Right(Kohde, Int((Len(Kohde) + 0.1) / 2)) & Jono
                Else
                    Lajittelussa = Jono & Kohde & Jono
                End If
            Case 6
                If (Len(Kohde) - Len(Jono)) > 0 Then
                    ' Jono overwrites the start of Kohde, keeping its length: "ABCDE" with "XY"
                    ' gives "XYCDE". Case 7 overwrites the end instead, giving "ABCXY".
                    Lajittelussa = Jono & Right(Kohde, Len(Kohde) - Len(Jono))
                Else
                    Lajittelussa = Jono
                End If

            Case 7
                If (Len(Kohde) - Len(Jono)) > 0 Then
                    Lajittelussa = Left(Kohde, Len(Kohde) - Len(Jono)) & Jono
                Else
                    Lajittelussa = Jono
                End If

            Case 8
                Lajittelussa = Kohde

            Case 9, 10
                If TapaLisaaAloitusOK = True Then
                    Lajittelussa = Kohde & Jono
                Else
                    Lajittelussa = Jono & Kohde
                End If

            Case 11
                If Len(Kohde) > 1 Then
                    ' Kohde "ABCD" with Jono "x" gives "ABxCDx".
                    Lajittelussa = Left(Kohde, Int((Len(Kohde) + 0.1) / 2)) & Jono & Right(Kohde, Int((Len(Kohde) + 0.1) / 2)) & Jono
                Else
                    Lajittelussa = Jono & Kohde
                End If

            Case 12, 13
                If TapaLisaaTavatDone = 0 Then
                    Lajittelussa = "A"
                Else
                    ' With count c, the result takes the first c-1 characters of Kohde, the
                    ' Len(Jono) characters from position c+1, then Jono, then the last
                    ' Len(Kohde)-Len(Jono)-c characters. For "ABCDE" with "X": c=1 gives "BXCDE",
                    ' c=2 gives "ACXDE". A negative remainder gives the fixed literal.
                    TapaLisaaVirhe = Len(Kohde) - Len(Jono) - TapaLisaaTavatDone
                    If TapaLisaaVirhe < 0 Then
                        TapaLisaaVirhe = 0
                        Lajittelussa = "F466ZX"
                    Else
                        Lajittelussa = Left(Kohde, TapaLisaaTavatDone - 1) & Mid(Kohde + "     ", TapaLisaaTavatDone + 1, Len(Jono)) & Jono & Right(Kohde, TapaLisaaVirhe)
                    End If
                End If

            Case 14, 15
                If TapaLisaaTavatDone = 0 Then
                    Lajittelussa = "A"
                ElseIf Len(Kohde) - TapaLisaaTavatDone - 1 < 0 Then
                    Lajittelussa = "F466ZX"
                Else
                    ' Inserts Jono counting from the right: "ABCDE" with "X" gives "ABCXD" at
                    ' count 1 and "ABXCE" at count 2; when Len(Kohde) - c - 1 is below 0, the
                    ' fixed literal is returned.
                    Lajittelussa = Left(Kohde, Len(Kohde) - TapaLisaaTavatDone - 1) & Jono & Mid(Kohde + "     ", Len(Kohde) - TapaLisaaTavatDone, Len(Jono)) & Right(Kohde, TapaLisaaTavatDone - 1)

                End If

        End Select

        If Len(Lajittelussa) > 0 Then TapaLisaalopputulos = Lajittelussa
        Return TapaLisaalopputulos
    End Function

    'Uusia funktioita sarjojen ratkaisuun [END]
    'Muunna

    Public Sub MuunnaJasenLuvuiksi(ByVal Merkkijono As String, ByRef ErotetutLuvut As JasenS)
        ' Splits the text into alternating runs of digits and non-digits. Digit runs go through
        ' Val, other runs through MuunnaKirjaimetLuvuksi with Kirjaimia set True. "AB12C" gives 28
        ' (letters), 12, 3 (letters) and Lukuja 3. Digit runs never set Kirjaimia to False, so a
        ' fresh array from Main's ReDim is needed; empty text leaves the member untouched.
        If Merkkijono.Length < 1 Then Exit Sub

        'Aliohjelman alkuarvojen määrittelyjä
        Dim ir, Laskuri As Integer

        Dim tyyppi As Boolean
        If Char.IsNumber(Merkkijono, 0) Then tyyppi = True

        ' Text longer than 13 characters is not split; it becomes one field holding Nulli.
        If Merkkijono.Length > 13 Then
            ErotetutLuvut.Lukuja = 1                    'Tässä tapauksessa sarakkeita on 1
            ErotetutLuvut.Luvut(0).Arvo = Nulli
            Exit Sub
        End If

        'Erotetaanlukujen määrä ja luvut
        Dim OsanAlku As Integer

        ' A change between digit and non-digit at position ir closes the run that began at
        ' OsanAlku.
        For ir = 1 To Merkkijono.Length - 1
            If Not (tyyppi = Char.IsNumber(Merkkijono, ir)) Then
                If tyyppi Then
                    ErotetutLuvut.Luvut(Laskuri).Arvo = CLng(Val(Merkkijono.Substring(OsanAlku, ir - OsanAlku)))
                    tyyppi = False
                Else
                    ErotetutLuvut.Luvut(Laskuri).Arvo = MuunnaKirjaimetLuvuksi(Merkkijono.Substring(OsanAlku, ir - OsanAlku))
                    ErotetutLuvut.Luvut(Laskuri).Kirjaimia = True
                    tyyppi = True
                End If
                Laskuri = Laskuri + 1
                OsanAlku = ir
            End If
        Next
        ' After the loop ir equals the text length, so this closes the final run.
        If tyyppi Then
            ErotetutLuvut.Luvut(Laskuri).Arvo = CLng(Val(Merkkijono.Substring(OsanAlku, ir - OsanAlku)))
        Else
            ErotetutLuvut.Luvut(Laskuri).Arvo = MuunnaKirjaimetLuvuksi(Merkkijono.Substring(OsanAlku, ir - OsanAlku))
            ErotetutLuvut.Luvut(Laskuri).Kirjaimia = True
        End If
        ErotetutLuvut.Lukuja = Laskuri + 1
    End Sub


    ''' <summary>
    ''' Appends Vastaukset from index JaseniaAnnettu to JaseniaLaskettu - 1, one per line. Main
    ''' passes the given count and the full length, so only computed members are written.
    ''' File.AppendText creates the file if absent and keeps existing content.
    ''' </summary>
    Public Sub KirjoitaTiedosto(ByVal TiedostoNimi As String, ByVal Vastaukset() As String, ByVal JaseniaAnnettu As Integer, ByVal JaseniaLaskettu As Integer)
        Dim SR As StreamWriter

        KirjoitaConsoliin("Kirjoitetaan tiedosto " & TiedostoNimi)
        If File.Exists(TiedostoNimi) Then
            KirjoitaConsoliin("Tiedosto " & TiedostoNimi & " oli jo olemassa. Jatketaan perään...")
        End If
        SR = File.AppendText(TiedostoNimi)

        For index = JaseniaAnnettu To JaseniaLaskettu - 1
            SR.WriteLine(Vastaukset(index))
        Next
        SR.Close()
    End Sub

    ''' <summary>
    ''' Appends a single line, opening and closing the file on every call.
    ''' </summary>
    Public Sub KirjoitaTiedostoDebug(ByVal TiedostoNimi As String, ByVal Teksti As String)
        Dim SW As StreamWriter

        SW = File.AppendText(TiedostoNimi)
        SW.WriteLine(Teksti)
        SW.Close()

    End Sub

    'Luetaan tiedosto
    Public Sub LueTiedosto(ByVal TiedostoNimi As String, ByRef Kohde() As String, ByRef Jasenia As Integer, ByRef Ilmoita As Integer, ByRef Rivi As Integer)
        ' Reopens the file on every call and reads line Rivi. Its layout is a member count, a
        ' count of members to compute, then space-separated members, read upper-cased. A missing
        ' file sets Rivi to 0, which ends Main's loop.
        KirjoitaConsoliin("Luetaan tiedostoa " & TiedostoNimi)

        If Not File.Exists(TiedostoNimi) Then
            KirjoitaConsoliin("Tiedostoa " & TiedostoNimi & " ei löydy.")
            Rivi = 0
            Exit Sub
        End If

        Dim laskuri As Integer
        Dim Rivi1 As String
        Dim DataRivi As StreamReader

        DataRivi = File.OpenText(TiedostoNimi)

        Rivi1 = UCase(Trim(DataRivi.ReadLine))

        'Luetaanlisääriviäesiintuleeko tiedoston vaihto, muuten hypätään
        For ir = 2 To Rivi
            Rivi1 = UCase(Trim(DataRivi.ReadLine))
        Next


        KirjoitaConsoliin(Rivi1)
        'Tarkistetaanettäriviei tosiaankaan tyhjä vaan tulee esim. välilyönti whitespace
        If Rivi1 Is Nothing Or Len(Rivi1) < 1 Then KirjoitaConsoliin("VIRHE: Rivi tyhjä")
        ' The trailing space guarantees IndexOf finds a separator after the last token.
        Rivi1 = Rivi1 + " "                                                             'Lisätään viimeinen välilyönti talteen, jotta jäsen erottaa

        'Haetaanjäsenten lukumäärä riviltä
        Jasenia = Val(Rivi1.Substring(0, Rivi1.IndexOf(" ")))
        If Jasenia < 1 Then KirjoitaConsoliin("VIRHE: Jäsenia = " & CStr(Jasenia))

        'Muutetaanloput riviltä jäseniksi, luodaantyhjä rivi
        Rivi1 = Trim(Right(Rivi1, Len(Rivi1) - Rivi1.IndexOf(" "))) + " "

        'Haetaanilmoituksestalaskuttavien jäsenten lukumäärä riviltä
        Ilmoita = Val(Rivi1.Substring(0, Rivi1.IndexOf(" ")))
        If Ilmoita < 1 Then KirjoitaConsoliin("VIRHE: Ilmoita = " & CStr(Ilmoita))
        Rivi1 = Trim(Right(Rivi1, Len(Rivi1) - Rivi1.IndexOf(" "))) + " "

        'Luetaanriviltä jäseniä Kohde-arrayn, kunniviisyvät loppu
        If Len(Trim(Rivi1)) > 0 Then
            While Len(Trim(Rivi1)) >= 1
                Kohde(laskuri) = Trim(Rivi1.Substring(0, Rivi1.IndexOf(" ")))
                Rivi1 = Trim(Right(Rivi1, Len(Rivi1) - Rivi1.IndexOf(" "))) + " "
                laskuri = laskuri + 1
            End While
            'Luetaantiedostoarviotaesiintuleeko tiedoston vaihto, muuten hypätään
            Rivi1 = UCase(Trim(DataRivi.ReadLine))
            ' A non-blank next line advances Rivi so Main reads it on its next pass; a blank line
            ' or end of file (ReadLine gives Nothing, length 0) stops.
            If Len(Rivi1) > 0 Then
                KirjoitaConsoliin("Tiedosto jatkuu...")
                Rivi = Rivi + 1
            Else
                Rivi = 0
            End If
        Else
            Rivi = 0
            Rivi1 = UCase(Trim(DataRivi.ReadLine))
            While Len(Rivi1) >= 1
                KirjoitaConsoliin(Rivi1)
                Kohde(laskuri) = Rivi1
                Rivi1 = UCase(Trim(DataRivi.ReadLine))
                laskuri = laskuri + 1
            End While
        End If

        KirjoitaConsoliin("Tiedoston lukun valmis.")
        DataRivi.Close()
        'TarkistetaanettäjäsenetjaAnnettujenjäsentenmäärätytävät
        If laskuri <> Jasenia Then KirjoitaConsoliin("Jäseniä annettu erimäärä, mahd debug vastauksia")
    End Sub

    ''' <summary>
    ''' Stores each character's value (A=1 … Z=26, case-insensitive, space 0, anything else -1
    ''' because InStr returns 0); MArvot must have at least as many entries as the text has
    ''' characters.
    ''' </summary>
    Public Sub MuunnaKirjaimetArvoiksi(ByVal MMerkkijono As String, ByRef MArvot() As Long)
        'Muutetaankirjaimetluvuiksi
        For ir = 0 To MMerkkijono.Length - 1
            MArvot(ir) = InStr(AakkosetString, MMerkkijono(ir), CompareMethod.Text) - 1
        Next
    End Sub

    'Muuttaa kirjaimiset merkit arvoiksi, muuttaa ne lukukannaksi
    Public Function MuunnaKirjaimetLuvuksi(ByVal MMerkkijono As String) As Long
        ' Builds a base-26 number digit by digit: "AB" gives 0*26+1 = 1, then 1*26+2 = 28. Empty
        ' text gives 0; a space adds 0 and a character outside the alphabet adds -1 in its place.
        Dim ir As Integer
        MuunnaKirjaimetLuvuksi = 0
        For ir = 0 To MMerkkijono.Length - 1
            MuunnaKirjaimetLuvuksi = MuunnaKirjaimetLuvuksi * Aakkosia + InStr(AakkosetString, MMerkkijono(ir), CompareMethod.Text) - 1
        Next
    End Function

    'Muuttaa luvun kirjainmerkeiksi eli käänteinen MuunnaKirjaimetLuvuksi
    Public Function MuunnaLukuKirjaimiksi(ByVal Luku As Long) As String
        ' Digits run from A=1 to Z=26, taken from AakkosetString by index. 28 gives
        ' (28 - 1) Mod 26 + 1 = 2 ("B"), then Int(27/26) = 1 ("A"), so "AB"; 27 gives "AA" and 52
        ' gives "AZ". Negative input gives a single space.
        MuunnaLukuKirjaimiksi = ""
        If Luku < 0 Then
            MuunnaLukuKirjaimiksi = " "                                 'Tarkistetaanettäei ole negatiivinen !
            Exit Function
        End If
        While Luku > Aakkosia
            MuunnaLukuKirjaimiksi = AakkosetString((Luku - 1) Mod Aakkosia + 1) & MuunnaLukuKirjaimiksi
            Luku = Int((Luku - 1) / Aakkosia)
        End While
        ' The remaining value indexes AakkosetString directly, so 0 gives a space and 26 gives "Z"
        ' without entering the loop.
        MuunnaLukuKirjaimiksi = AakkosetString(Luku) & MuunnaLukuKirjaimiksi

    End Function

    'Tietojen kirjoitus
    Public Sub KirjoitaConsoliin(ByVal Teksti As String, Optional ByVal Odota As Boolean = False)
        ' The Static start time is set on the first call only, so every stamp is milliseconds
        ' since the first console message; Odota True waits for Enter after printing.
        Static KirjoitaConsoliinAlkuAika As Long = System.Environment.TickCount


        Console.WriteLine(CStr(System.Environment.TickCount - KirjoitaConsoliinAlkuAika) & "ms : " & Teksti)
        If Odota Then Console.ReadLine()
    End Sub

End Module
