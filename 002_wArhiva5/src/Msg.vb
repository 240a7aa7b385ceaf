''' <summary>
''' Klasa za Prasanje (vo form) i Poraka 
''' </summary>
Public Class Msg

    ''' <summary>
    ''' Shortcut for a question that Esc may close: passes PrifatiEsc as True to the three-argument
    ''' overload below.
    ''' </summary>
    Public Shared Function Pras(ByVal KodPoraka As String, ByVal DefDaNe As DaNe) As Boolean
        Return Pras(KodPoraka, DefDaNe, True)
    End Function

    ''' <summary>
    ''' Shows a two-button MsgKraj dialog and returns True only when it closes with
    ''' DialogResult.Yes; any other result, including closing with Esc, returns False.
    ''' </summary>
    Public Shared Function Pras(ByVal KodPoraka As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean) As Boolean
        'prasuvanje sodrzhi vo nas samo DA ili NE kopce

        Dim NeVrednost As String
        Dim VoRednost As String
        Dim f As New MsgKraj(DefDaNe)
        Dim Naslov As String
        Dim Poraka As String
        Dim Poraka1 As String = Nothing
        Dim Poraka2 As String = Nothing
        Dim r As ResN

        r = ResNasi.ResPrasDaj
        Naslov = "ARHIVA"

        ' A code that starts with PrefixNeKod is shown as literal text with the prefix removed;
        ' any other code is looked up as a key in the ResPrasDaj resources.
        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) = True Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = r.GetStrRob(KodPoraka)
        End If

        VoRednost = r.GetStrRob("KopceVORED")
        NeVrednost = r.GetStrRob("KopceNE")

        Dim Tocka As String
        Tocka = r.GetStrRob("Tocka")

        ' Splits the text at the first separator so that the first sentence becomes Poraka and the
        ' rest becomes Poraka2.
        PodeliPor(Poraka, Poraka1, Poraka2, Tocka)

        With f
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = VoRednost
            .NE = NeVrednost
            ' MozeEsc is only ever turned off here; when PrifatiEsc is True the form keeps its own
            ' default.
            If PrifatiEsc = False Then
                .MozeEsc = False
            End If
        End With
        Dim Rez As DialogResult = f.ShowDialog
        f.Dispose()
        r = Nothing

        If Rez = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Three-argument form with extra text: passes PrifatiEsc as True, and the overload it reaches
    ''' supplies the default button keys.
    ''' </summary>
    Public Shared Function Pras(ByVal KodPoraka As String, ByVal PlusInformacija As String, ByVal DefDaNe As DaNe) As Boolean
        Return Pras(KodPoraka, PlusInformacija, DefDaNe, True)
    End Function
    'vo poraka da ima izvestuvanje
    Public Shared Function Pras(ByVal KodPoraka As String, ByVal PlusInfo1 As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean, ByVal KodKopceVoRed As String, ByVal KodKopceNe As String) As Boolean
        ' Question with extra text after the main message, and with button keys the caller can
        ' choose; an empty key falls back to KopceVORED or KopceNE.
        Dim NeVrednost As String
        Dim VoRednost As String
        Dim f As New MsgKraj(DefDaNe)
        Dim Naslov As String
        Dim Poraka As String
        Dim PorakaE As String
        Dim Poraka1 As String = Nothing
        Dim Poraka2 As String = Nothing

        Dim r As ResN = ResNasi.ResPrasDaj

        Naslov = "ARHIVA"
        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) = True Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = r.GetStrRob(KodPoraka)
        End If

        ' PlusInfo1 must not be Nothing because StartsWith is called on it; with PrefixDaKod the
        ' rest of the string is a resource key, otherwise the string is shown as given.
        If PlusInfo1.StartsWith(EkranOpst.PrefixDaKod) = True Then
            'vo PlusInfo1 ima pac kod
            PorakaE = r.GetStrRob(EkranOpst.OcistiOdPrefix(PlusInfo1, EkranOpst.PrefixDaKod))
        Else
            PorakaE = PlusInfo1
        End If

        If KodKopceVoRed = "" Then
            VoRednost = r.GetStrRob("KopceVORED")
        Else
            VoRednost = r.GetStrRob(KodKopceVoRed)
        End If
        If KodKopceNe = "" Then
            NeVrednost = r.GetStrRob("KopceNE")
        Else
            NeVrednost = r.GetStrRob(KodKopceNe)
        End If
        Dim Tocka As String
        Tocka = r.GetStrRob("Tocka")
        PodeliPor(Poraka, Poraka1, Poraka2, Tocka)
        With f
            .Poraka = Poraka1
            ' The extra text is appended after a space. If the message had no separator, Poraka2
            ' is "" and the line starts with that space.
            .Poraka2 = Poraka2 & " " & PorakaE
            .Naslov = Naslov
            .DA = VoRednost
            .NE = NeVrednost
            If PrifatiEsc = False Then
                .MozeEsc = False
            End If
        End With
        Dim Rez As DialogResult = f.ShowDialog
        f.Dispose()
        r = Nothing

        If Rez = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Passes the default button keys explicitly, which gives the same labels as passing "" to the
    ''' six-argument overload.
    ''' </summary>
    Public Shared Function Pras(ByVal KodPoraka As String, ByVal PlusInformacija As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean) As Boolean

        Return Pras(KodPoraka, PlusInformacija, DefDaNe, PrifatiEsc, "KopceVORED", "KopceNE")

    End Function

    'smeni glasno ili privatno
    Public Shared Function Pras(ByVal KodNaslov As String, ByVal KodGorePoraka1 As String, ByVal GorePoraka2 As String, ByVal KodPoraka1 As String, ByVal Vrednost1 As String, ByVal KodPoraka2 As String, ByVal Vrednost2 As String, ByVal KodIzbor As String, ByVal DefIzbor As String, ByVal KodTekstKopce As String) As Integer

        ' Two-option chooser. The title, the upper message, both option captions, the choice
        ' caption and the button text are resource keys, while GorePoraka2, Vrednost1, Vrednost2
        ' and DefIzbor are passed to MsgDveOpc unchanged. The result is the form's Izbrano, read
        ' after the dialog has closed.
        Dim f As MsgDveOpc
        Dim Naslov As String
        Dim GorePoraka As String
        Dim Izbor As String
        Dim Poraka1 As String
        Dim Poraka2 As String
        Dim Opc2, Opc1 As String
        Dim TxtKopce As String

        Dim r As ResN
        r = ResNasi.ResPrasDaj

        Naslov = r.GetStrRob(KodNaslov)
        GorePoraka = r.GetStrRob(KodGorePoraka1)
        Poraka1 = r.GetStrRob(KodPoraka1)
        Poraka2 = r.GetStrRob(KodPoraka2)

        Opc1 = Vrednost1
        Opc2 = Vrednost2

        Izbor = r.GetStrRob(KodIzbor)
        TxtKopce = r.GetStrRob(KodTekstKopce)

        f = New MsgDveOpc(Naslov, GorePoraka, GorePoraka2, Poraka1, Opc1, Poraka2, Opc2, Izbor, DefIzbor, TxtKopce)
        f.ShowDialog()
        f.Dispose()

        Return f.Izbrano

    End Function

   

    ''' <summary>
    ''' Chooses which resource set, ResPrasDaj or ResPorDaj, an InternoKazi call reads its texts
    ''' from.
    ''' </summary>
    Private Enum OdKojResurs
        Pras
        Por
    End Enum

    ''' <summary>
    ''' Notice with a single button: the text comes from the question resources and is split like a
    ''' question.
    ''' </summary>
    Public Shared Function Kazi(ByVal KodPoraka As String) As Boolean
        Return InternoKazi(KodPoraka, OdKojResurs.Pras)
    End Function
    ''' <summary>
    ''' Same notice with extra text; DodPoraka follows the PrefixDaKod rule applied in InternoKazi.
    ''' </summary>
    Public Shared Function Kazi(ByVal KodPoraka As String, ByVal DodPoraka As String) As Boolean
        Return InternoKazi(KodPoraka, DodPoraka, OdKojResurs.Pras)
    End Function


    ''' <summary>
    ''' Message looked up in ResPorDaj and shown whole through InternoPor, without splitting at a
    ''' separator.
    ''' </summary>
    Public Shared Function Por(ByVal KodOdResPor As String) As Boolean
        Dim Poraka As String

        Dim r As ResN = ResNasi.ResPorDaj

        Poraka = r.GetStrRob(KodOdResPor)

        Return InternoPor(Poraka)
    End Function
    Public Shared Function Por(ByVal KodOdResPor As String, ByVal DodPorakaNeOdRes As String) As Boolean
        Dim Poraka As String

        Dim r As ResN = ResNasi.ResPorDaj

        Poraka = r.GetStrRob(KodOdResPor)

        ' The literal extra text is joined after a space, so key "A" plus "x" shows the looked-up
        ' text, a space, then x.
        Return InternoPor(Poraka & " " & DodPorakaNeOdRes)
    End Function


    ''' <summary>
    ''' Shows already resolved text in MsgOpst with one button labelled from ResPorDaj and returns
    ''' True only on DialogResult.Yes.
    ''' </summary>
    Public Shared Function InternoPor(ByVal Poraka As String) As Boolean
        Dim Vorednost As String
        Dim f As New MsgOpst
        Dim Naslov As String

        Dim r As ResN = ResNasi.ResPorDaj

        Naslov = "ARHIVA"
        Vorednost = r.GetStrRob("KopceVORED")


        With f
            .Poraka = Poraka
            .Naslov = Naslov
            .DA = Vorednost
        End With
        Dim Rez As DialogResult = f.ShowDialog
        f.Dispose()

        r = Nothing


        If Rez = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Single-button MsgKopce dialog. The message, the button label and the separator all come from
    ''' the resource set that KojResource selects.
    ''' </summary>
    Private Shared Function InternoKazi(ByVal KodPoraka As String, ByVal KojResource As OdKojResurs) As Boolean
        Dim Vorednost As String
        Dim f As New MsgKopce
        Dim Naslov As String
        Dim Poraka As String
        Dim Poraka1 As String = Nothing
        Dim Poraka2 As String = Nothing
        Dim r As ResN
        If KojResource = OdKojResurs.Pras Then
            r = ResNasi.ResPrasDaj
        Else
            r = ResNasi.ResPorDaj
        End If
        Naslov = "ARHIVA"
        Poraka = r.GetStrRob(KodPoraka)
        Vorednost = r.GetStrRob("KopceVORED")

        Dim Tocka As String
        Tocka = r.GetStrRob("Tocka")
        PodeliPor(Poraka, Poraka1, Poraka2, Tocka)
        With f
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = Vorednost
        End With
        Dim Rez As DialogResult = f.ShowDialog
        f.Dispose()
        r = Nothing

        If Rez = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Shared Function InternoKazi(ByVal KodPoraka As String, ByVal DodPoraka As String, ByVal KojResource As OdKojResurs) As Boolean
        Dim Vorednost As String
        Dim f As New MsgKopce
        Dim Naslov As String
        Dim PorakaA As String
        Dim PorakaB As String
        Dim Poraka1 As String = Nothing
        Dim Poraka2 As String = Nothing
        Dim r As ResN
        If KojResource = OdKojResurs.Pras Then
            r = ResNasi.ResPrasDaj
        Else
            r = ResNasi.ResPorDaj
        End If
        Naslov = "ARHIVA"
        ' A prefixed DodPoraka is looked up and a "." is put in front of it; an unprefixed
        ' DodPoraka is used literally. In both cases it is joined to the main text with no space.
        If DodPoraka.StartsWith(EkranOpst.PrefixDaKod) = True Then
            PorakaB = "." & r.GetStrRob(EkranOpst.OcistiOdPrefix(DodPoraka, EkranOpst.PrefixDaKod))
        Else
            PorakaB = DodPoraka
        End If

        ' The join happens before PodeliPor runs, so a separator inside the added text can become
        ' the split point when the main text has none.
        PorakaA = r.GetStrRob(KodPoraka) & PorakaB
        Vorednost = r.GetStrRob("KopceVORED")

        Dim Tocka As String
        Tocka = r.GetStrRob("Tocka")
        PodeliPor(PorakaA, Poraka1, Poraka2, Tocka)
        With f
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = Vorednost
        End With
        Dim Rez As DialogResult = f.ShowDialog
        f.Dispose()
        r = Nothing

        If Rez = Windows.Forms.DialogResult.Yes Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Splits at the first occurrence of Tocka and otherwise at the first occurrence of
    ''' AltSeparator. With "." as the separator, "Delete file. Continue?" gives "Delete file." and
    ''' "Continue?". Text with neither separator goes whole into Poraka1, and Poraka2 becomes "".
    ''' </summary>
    Private Shared Sub PodeliPor(ByVal Poraka As String, ByRef Poraka1 As String, ByRef Poraka2 As String, ByVal Tocka As String)
        Dim Alt As String
        Dim Pozicija As Integer

        Pozicija = Poraka.IndexOf(Tocka)
        If Pozicija >= 0 Then
            ' Pozicija + 1 keeps only the separator's first character in Poraka1. For a longer
            ' separator, the rest of it starts Poraka2 before Trim is applied.
            Poraka1 = Poraka.Substring(0, Pozicija + 1)
            Poraka2 = Poraka.Substring(Pozicija + 1).Trim
            Exit Sub
        End If

        ' AltSeparator is always read from ResPrasDaj, even when the message and Tocka came from
        ' ResPorDaj.
        Dim r As ResN = ResNasi.ResPrasDaj

        Alt = r.GetStrRob("AltSeparator")


        Pozicija = Poraka.IndexOf(Alt)
        If Pozicija >= 0 Then
            Poraka1 = Poraka.Substring(0, Pozicija + 1)
            Poraka2 = Poraka.Substring(Pozicija + 1).Trim
            Exit Sub
        End If

        Poraka1 = Poraka
        Poraka2 = ""

    End Sub

End Class
