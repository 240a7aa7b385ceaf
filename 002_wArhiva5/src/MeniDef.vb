' Holds the program's menu layout in shared string arrays: a toolbar with a parallel array of
' image names, the MDI menu bar, extra submenu lists, nine tile menus, and restricted variants for
' X and sales users. Each menu is a string array whose element 0 is a header code and whose later
' elements are action codes, with "-" as a separator and a trailing "+" marking a submenu that is
' looked up by code in the extra lists. InicPrazniMenija or InicDefMenija must run first, because
' they build the arrays the other methods read and create the image table. InicSlikiMap then fills
' the image table, and the add, remove, swap and reduce methods edit the built lists. All state is
' shared, so every caller sees the same menus.
Option Strict On
Option Explicit On 
Public Class MeniDef

    'Tools meni
    ''' <summary>
    ''' Definicija na Tools-meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ToolMeni() As String
    ''' <summary>
    ''' Sliki koi odgovaraat na itemite od ToolMeni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ToolSliki() As String

    'Glavno meni
    ''' <summary>
    ''' Definicija za prvo meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared MeniMdi1() As String
    ''' <summary>
    ''' Definicija za vtoro meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared MeniMdi2() As String
    ''' <summary>
    ''' Definicija za treto meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared MeniMdi3() As String
    ''' <summary>
    ''' Definicija za cetvrto meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared MeniMdi4() As String
    Private Shared MeniMdi5() As String
    Private Shared MeniMdi6() As String
    Private Shared MeniMdi7() As String
    Private Shared MeniMdi8() As String
    Private Shared MeniMdi9() As String
    Private Shared MeniMdi10() As String
    Private Shared MeniMdi11() As String

    Private Shared MeniMdiX() As String
    Private Shared MeniMdiX2() As String
    Private Shared MeniMdiProd() As String

    Private Shared MeniDod1() As String
    Private Shared MeniDod2() As String
    Private Shared MeniDod3() As String
    Private Shared MeniDod4() As String
    Private Shared MeniDod5() As String
    Private Shared MeniDod6() As String
    Private Shared MeniDod7() As String
    Private Shared MeniDod8() As String
    Private Shared MeniDod9() As String
    Private Shared MeniDod10() As String

    ''' <summary>
    ''' Menu bar with one inner array per top-level menu. DajSiteMoznosti, MoznostMdiPostoi and the
    ''' add/remove methods read element 0 as the menu's header and the remaining elements as its
    ''' entries.
    ''' </summary>
    Private Shared MeniMdi()() As String
    ''' <summary>
    ''' Submenu lists: an MDI entry "x+" is expanded from the list here whose element 0 is "x".
    ''' </summary>
    Private Shared MeniMdiDodatni()() As String
    Private Shared MeniMdiSamoX()() As String
    Private Shared MeniMdiSamoProd()() As String

    'Kvadr meni
    Private Shared KMeni1() As String
    Private Shared KMeni2() As String
    Private Shared KMeni3() As String
    Private Shared KMeni4() As String
    Private Shared KMeni5() As String
    Private Shared KMeni6() As String
    Private Shared KMeni7() As String
    Private Shared KMeni8() As String
    Private Shared KMeni9() As String

    ''' <summary>
    ''' Nine tile menus, indexed 0 to 8 by ZameniKvadr, BrisiPodMeniKvadr and DodajEdnoMeniKvadr.
    ''' </summary>
    Private Shared MeniKvadr()() As String
    ''' <summary>
    ''' Placeholder reused in every empty slot. This class's edits replace arrays instead of
    ''' changing them in place, so one shared instance does not carry an edit from one slot into
    ''' another.
    ''' </summary>
    Private Shared MeniPrazen() As String
    Private Shared MeniKvadrSamoX()() As String
    Private Shared MeniKvadrSamoProd()() As String

    'Slikii 
    Private Shared SlikiMap As Hashtable

    ''' <summary>
    ''' First-menu variants set by DefMeniMdi1; PostaviPrvoMeniMdi picks one of them based on
    ''' Meni_Ima.
    ''' </summary>
    Private Shared MeniMdiPocetnoPrivKor() As String
    Private Shared MeniMdiPocetno() As String


    Public Shared ReadOnly Property ToolMeniDefinicija() As String()
        Get
            Return ToolMeni
        End Get
    End Property

    ''' <summary>
    ''' Returns a new one-element array on every call, so callers cannot alter a shared copy.
    ''' </summary>
    Public Shared ReadOnly Property ToolMeniSamoXDefinicija() As String()
        Get
            Return New String() {"prazen"}
        End Get
    End Property

    ''' <summary>
    ''' Imaat ista golemina so ToolMeni i ja davaat soodvetnata slika
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ToolMeniSliki() As String()
        Get
            Return ToolSliki
        End Get
    End Property

    ''' <summary>
    ''' Like the other properties, this returns the shared array itself, so a change the caller
    ''' makes is visible to this class.
    ''' </summary>
    Public Shared ReadOnly Property MdiMeniDefinicija() As String()()
        Get
            Return MeniMdi
        End Get
    End Property

    Public Shared ReadOnly Property MdiMeniSamoXDefinicija() As String()()
        Get
            Return MeniMdiSamoX
        End Get
    End Property

    Public Shared ReadOnly Property MdiMeniSamoProdDefinicija() As String()()
        Get
            Return MeniMdiSamoProd
        End Get
    End Property

    Public Shared ReadOnly Property MdiMeniDodatniDefinicija() As String()()
        Get
            Return MeniMdiDodatni
        End Get
    End Property

    Public Shared ReadOnly Property KvadrMeniDefinicija() As String()()
        Get
            Return MeniKvadr
        End Get
    End Property

    Public Shared ReadOnly Property KvadrMeniSamoXDefinicija() As String()()
        Get
            Return MeniKvadrSamoX
        End Get
    End Property

    Public Shared ReadOnly Property KvadrMeniSamoProdDefinicija() As String()()
        Get
            Return MeniKvadrSamoProd
        End Get
    End Property

    ''' <summary>
    ''' Makes InicSlikiMap fill the table only once per initialization. Both Inic methods reset it
    ''' together with a new Hashtable.
    ''' </summary>
    Private Shared SlikiteSeInicirani As Boolean = False

    ''' <summary>
    ''' Public field that can be written directly; it is read through Meni_Ima.
    ''' </summary>
    Public Shared bMeniIma As Boolean = False

    '#####################################################################################
    '#####################################################################################
    '#####################################################################################
    '#####################################################################################

    Private Shared Sub DefToolBar()
        ' The two arrays pair by index: the image at position i belongs to the action at position
        ' i. ReduciranToolBar depends on this pairing when it compacts them.
        ToolMeni = New String() {"prazen", "separ", "a-arhviddokum", "separ", _
                                 "a-arhpodviddok", "separ", "a-arhdokumenti"}
        ToolSliki = New String() {"prazen", "separ", "Rabotnik", "separ", _
                                  "Presmetka", "separ", "RabVreme"}
    End Sub

    ''' <summary>
    ''' Keeps a one-slot placeholder so that the toolbar arrays are never empty.
    ''' </summary>
    Private Shared Sub PrazenToolBar()
        ToolMeni = New String() {"prazen"}
        ToolSliki = New String() {"prazen"}
    End Sub

    ''' <summary>
    ''' Prazni toolbar
    ''' Prazni site meni-ja vo MDI i vo kvadratcinja
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub InicPrazniMenija()

        'Prvin prazen toolbar
        PrazenToolBar()

        'Prazen meni
        MeniPrazen = New String() {"a-meni-prazen"}

        'Prvo meni
        DefMeniMdi1()

        'Glavo meni
        MeniMdi = New String()() {MeniMdi1}
        'Dodatni meni
        MeniMdiDodatni = New String()() {MeniPrazen}
        'Meni-ja samo za X lugje (programerskata pozicija)
        MeniMdiSamoX = New String()() {MeniPrazen}
        'Meni-ja samo za prodazba
        MeniMdiSamoProd = New String()() {MeniPrazen}

        ' Keeps the same nine tile slots that InicDefMenija builds, so index-based callers stay in
        ' range.
        MeniKvadr = New String()() {MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen}

        MeniKvadrSamoX = New String()() {MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen}

        MeniKvadrSamoProd = New String()() {MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen}

        ' The new table starts empty; InicSlikiMap must follow before DajSlika returns anything.
        SlikiMap = New Hashtable

        SlikiteSeInicirani = False
    End Sub

    ''' <summary>
    ''' Prvo meni
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub DefMeniMdi1()
        ' MeniMdi1 is the first menu of both the placeholder bar and the full bar, and
        ' InicDefMenija also puts it first in the X-only bar.
        MeniMdi1 = New String() {"a-meni1", "a-kraj", "a-logoff-on", "-", "a-password", "a-konfigizm", _
                "a-backupbaza", "a-site1sif", "a-tekopc", "a-truncatelog", "-", "a-privil", "a-privorgtip", "a-priv-koncept", _
                "-", "a-akt-levo", "a-kor_po_grupi"}

        MeniMdiPocetno = New String() {"a-meni1", "a-kraj", "-", "a-password", _
                "-", "a-tekopc", "a-site1sif", "-", "a-truncatelog", "-", "a-logoff-on"}

        MeniMdiPocetnoPrivKor = New String() {"a-meni1", "a-kraj", "-", "a-password", _
                "-", "a-about"}
    End Sub

    ''' <summary>
    ''' Builds the full layout. It rebuilds the toolbar and the first menu, then the remaining
    ''' menus. The extra-list collection is left empty, so any "+" entry expands to nothing.
    ''' </summary>
    Public Shared Sub InicDefMenija()
        DefToolBar()
        DefMeniMdi1()

        MeniMdi2 = New String() {"a-meni2", "a-komint", "a-orged", "a-arhviddokum", _
                                 "a-arhpodviddok", "a-sostdok", "a-rabotnici", _
                                 "a-arhdefpotpis"}
        MeniMdi3 = New String() {"a-meni3", "a-pregkomint", "a-pregorged", "a-pregrabotnik", "a-pregarhviddokum", _
                                "a-pregarhpodviddok", "a-pregarhsostdok", "a-pregarhdefpotpis"}
        MeniMdi4 = New String() {"a-meni4", "a-arhdokumenti"}
        MeniMdi5 = New String() {"a-meni5", "a-promdelovgod", "a-konfarhdok", "a-konfarhdozvbr", "a-polniarhsodok"}
        MeniMdi6 = New String() {"a-meni6", "a-delovodnik", "a-knigapodvid", "a-knigaviddok"}
        ' Lists holding a single empty element are defined here but are not placed in MeniMdi.
        MeniMdi7 = New String() {""}
        MeniMdi8 = New String() {""}
        MeniMdi9 = New String() {""}
        MeniMdi10 = New String() {"a-meni10", "a-pomos", "a-about", "-", "a-novaverzija"}
        MeniMdi11 = New String() {"a-meni11"}

        MeniMdiX = New String() {}
        MeniMdiX2 = New String() {}

        MeniMdiProd = New String() {}
        ' "a-matdok" goes to UnvPole.DodajElementBaza for the sales menu only when
        ' Zemi.MeniProdMatDok is "D"; in every other case the list stays empty.
        If Zemi.MeniProdMatDok = "D" Then
            UnvPole.DodajElementBaza(MeniMdiProd, "a-matdok")
        End If

        ' MeniDod1 refers to the same array object as MeniMdi3, not to a copy.
        MeniDod1 = MeniMdi3
        MeniDod2 = New String() {""}
        MeniDod3 = New String() {""}
        MeniDod4 = New String() {""}
        MeniDod5 = New String() {""}
        MeniDod6 = New String() {""}
        MeniDod7 = New String() {""}
        MeniDod8 = New String() {""}
        MeniDod9 = New String() {""}
        MeniDod10 = New String() {""}

        'Glavo meni
        MeniMdi = New String()() {MeniMdi1, MeniMdi2, _
                                  MeniMdi3, MeniMdi4, _
                                  MeniMdi5, MeniMdi6, _
                                  MeniMdi10}
        'Dodatni meni
        MeniMdiDodatni = New String()() {}
        'Meni-ja samo za X lugje (programerskata pozicija)
        MeniMdiSamoX = New String()() {MeniMdi1, MeniMdiX, MeniMdiX2, MeniMdi10}
        'Meni-ja samo za prodazba
        MeniMdiSamoProd = New String()() {MeniMdiProd, MeniMdi10}

        ' Tile lists begin with a title code in element 0; the add and remove methods match
        ' wPodMeni against that title.
        KMeni1 = New String() {"Meni1Nasl", "a-komint", "a-orged", "a-arhviddokum", _
                                 "a-arhpodviddok", "a-sostdok", "a-rabotnici", _
                                 "a-arhdefpotpis"}
        KMeni2 = New String() {"Meni3Nasl", "a-arhdokumenti", "a-promdelovgod", "a-delovodnik", "a-knigapodvid", "a-knigaviddok"}
        KMeni3 = New String() {"a-meni5", "a-promdelovgod"}
        KMeni4 = New String() {"Meni4Nasl", "a-delovodnik", "a-knigapodvid", "a-knigaviddok"}
        KMeni5 = New String() {"Meni5Nasl"}
        KMeni6 = New String() {"Meni6Nasl"}
        KMeni7 = New String() {"Meni7Nasl"}
        KMeni8 = New String() {"Meni8Nasl"}
        KMeni9 = New String() {"Meni9Nasl"}
        MeniKvadr = New String()() {KMeni1, KMeni2, _
                                KMeni3, KMeni4, _
                                KMeni5, KMeni6, _
                                KMeni7, KMeni8, _
                                KMeni9}
        MeniPrazen = New String() {"a-meni-prazen"}

        ' MeniMdiX and MeniMdiX2 are empty arrays. Code that checks UBound > -1 passes over them.
        MeniKvadrSamoX = New String()() {MeniMdiX, MeniMdiX2, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen}

        MeniKvadrSamoProd = New String()() {MeniMdiProd, MeniPrazen, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen, MeniPrazen, _
                                         MeniPrazen}

        SlikiMap = New Hashtable

        SlikiteSeInicirani = False
    End Sub

    ''' <summary>
    ''' SlikiMap is created only by the two Inic methods, so one of them must run before this
    ''' method.
    ''' </summary>
    Public Shared Sub InicSlikiMap()
        If SlikiteSeInicirani Then Exit Sub
        SlikiteSeInicirani = True

        ' Keys are action codes and values are icon file names. Hashtable.Add throws on a repeated
        ' key, and the flag prevents a second fill of the same table.
        SlikiMap.Add("a-kraj", "exit.ico")
        SlikiMap.Add("a-analfindok", "a-analfindok16.ico")
        SlikiMap.Add("a-analmatdok", "a-analmatdok16.ico")
        SlikiMap.Add("a-kalk", "a-kalk16.ico")
        SlikiMap.Add("a-kartart", "a-kartart16.ico")
        SlikiMap.Add("a-specifdob", "a-specifdob16.ico")
        SlikiMap.Add("a-specifkup", "a-specifkup16.ico")
        SlikiMap.Add("a-tekzal", "a-tekzal16.ico")
        SlikiMap.Add("a-pecdok", "print.ico")

    End Sub

    ''' <summary>
    ''' Returns "N" only for a code listed in acOpcija and "D" for every other code.
    ''' </summary>
    Public Shared Function PoDefaultDozvolenaOpcija(ByVal KodAkcija As String) As String
        Dim acOpcija() As String = {"qwe"}
        If Array.IndexOf(acOpcija, KodAkcija) >= 0 Then
            Return ("N")
        Else
            Return ("D")
        End If
    End Function

    ''' <summary>
    ''' Flattens the menu bar into one list of action codes. Headers and separators are skipped, "+"
    ''' entries are expanded recursively, and repeated codes are kept. For example,
    ''' {"a-meni4","a-arhdokumenti"} contributes only "a-arhdokumenti".
    ''' </summary>
    Public Shared Function DajSiteMoznosti() As String()
        Dim acMoznosti() As String = New String() {}

        ' Before any initialization, this returns an empty array instead of failing.
        If MeniMdi Is Nothing Then Return acMoznosti

        For i As Integer = 0 To UBound(MeniMdi)
            ' The loop starts at 1 because element 0 is the menu's header, not an action.
            For j As Integer = 1 To UBound(MeniMdi(i))
                Dim sAkcija As String = MeniMdi(i)(j)
                If sAkcija.EndsWith("+") Then
                    'Podmeni
                    RekurzDajSiteMoznosti(sAkcija, acMoznosti)
                ElseIf sAkcija = "-" Then
                    'Oddeluvac, ne go zgolemuvam nizata
                Else
                    'Obicna akcija
                    ReDim Preserve acMoznosti(UBound(acMoznosti) + 1)
                    acMoznosti(UBound(acMoznosti)) = sAkcija
                End If
            Next
        Next
        Return acMoznosti
    End Function

    ''' <summary>
    ''' Strips the trailing "+" to get the submenu's header; for example, "a-x+" looks for a list in
    ''' MeniMdiDodatni headed "a-x". If no list matches, nothing is added. Nested "+" entries
    ''' recurse the same way.
    ''' </summary>
    Private Shared Sub RekurzDajSiteMoznosti(ByVal KodAkcija As String, ByRef acMoznosti As String())
        Dim MeniDodatok() As String = Nothing
        Dim sKodPodMeni As String = KodAkcija.Substring(0, KodAkcija.Length - 1)
        If Not LocirajMeni(sKodPodMeni, MeniDodatok, MeniMdiDodatni) Then Exit Sub

        For j As Integer = 1 To UBound(MeniDodatok)
            KodAkcija = MeniDodatok(j)
            If KodAkcija.EndsWith("+") Then
                'Podmeni
                RekurzDajSiteMoznosti(KodAkcija, acMoznosti)
            ElseIf KodAkcija = "-" Then
                'Oddeluvac, ne go zgolemuvam nizata
            Else
                'Obicna akcija
                ReDim Preserve acMoznosti(UBound(acMoznosti) + 1)
                acMoznosti(UBound(acMoznosti)) = KodAkcija
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first list whose element 0 equals KodAkcija. MeniDod is assigned only on a
    ''' match, so on False it keeps the value it had.
    ''' </summary>
    Public Shared Function LocirajMeni(ByVal KodAkcija As String, ByRef MeniDod() As String, ByRef MeniDodMdiPole()() As String) As Boolean
        If MeniDodMdiPole Is Nothing Then Return False
        For i As Integer = 0 To UBound(MeniDodMdiPole)
            If MeniDodMdiPole(i)(0) = KodAkcija Then
                MeniDod = MeniDodMdiPole(i)
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function DajSlika(ByVal KodSlika As String) As String
        If Not SlikiteSeInicirani Then Return Nothing
        Dim vSlika As Object = SlikiMap.Item(KodSlika)
        If vSlika Is Nothing Then Return Nothing
        Return Convert.ToString(vSlika)
    End Function

    ''' <summary>
    ''' wAktDaNe "D" adds wMoznost to the list headed wPodMeni and "N" removes it; any other value
    ''' does nothing. The collections are tried in order (tiles, then menu bar, then extra lists),
    ''' and the search stops at the first collection that reports the header as found.
    ''' </summary>
    Public Shared Sub DodajOdzemiMoznost( _
        ByVal wPodMeni As String, ByVal wMoznost As String, _
        ByVal wAktDaNe As String, _
        ByVal wLinijaPred As String, ByVal wPredMoznost As String)
        Dim bNajden As Boolean
        ' Tiles never get a separator line, which is why "N" is passed for them in place of
        ' wLinijaPred.
        If wAktDaNe = "D" Then
            '************************ Dodavanje akcija
            bNajden = Dodaj_1_Moznost(MeniKvadr, wPodMeni, wMoznost, "N", wPredMoznost)
            If bNajden Then Exit Sub

            bNajden = Dodaj_1_Moznost(MeniMdi, wPodMeni, wMoznost, wLinijaPred, wPredMoznost)
            If bNajden Then Exit Sub

            bNajden = Dodaj_1_Moznost(MeniMdiDodatni, wPodMeni, wMoznost, wLinijaPred, wPredMoznost)
            If bNajden Then Exit Sub

        ElseIf wAktDaNe = "N" Then
            '************************ Odzemanje akcija

            bNajden = Odzemi_1_Moznost(MeniKvadr, wPodMeni, wMoznost)
            If bNajden Then Exit Sub

            bNajden = Odzemi_1_Moznost(MeniMdi, wPodMeni, wMoznost)
            If bNajden Then Exit Sub

            bNajden = Odzemi_1_Moznost(MeniMdiDodatni, wPodMeni, wMoznost)
            If bNajden Then Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Example: list {"m","a","b"} with wPredMoznost "b" and wLinijaPred "D" gives wRedBrVnes 2.
    ''' The array grows by two, "-" is written at index 2 and the option at index 3. Without a found
    ''' wPredMoznost, the new entries go at the end. Returns False only when no list in MeniSite has
    ''' the header.
    ''' </summary>
    Private Shared Function Dodaj_1_Moznost( _
                ByRef MeniSite()() As String, _
                ByVal wPodMeni As String, _
                ByVal wMoznost As String, _
                ByVal wLinijaPred As String, _
                ByVal wPredMoznost As String) As Boolean
        Dim acMeni() As String

        'Ja zema imenuvanata lista (wPodMeni) i ja dodava akcijata
        'Pritoa zema u predvid linijata pred elementot,
        'ako toa treba da se napravi
        For i As Integer = 0 To UBound(MeniSite)
            acMeni = MeniSite(i)
            ' The UBound check skips empty lists such as MeniMdiX before element 0 is read.
            If UBound(acMeni) > -1 AndAlso acMeni(0) = wPodMeni Then
                ' An option that is already present counts as done, so the caller stops searching.
                If Array.IndexOf(acMeni, wMoznost) >= 0 Then
                    'Vekje ima 
                    Return True
                End If
                'Najdi pozicija za vnes
                Dim bImaPredIstacka As Boolean = False
                Dim wRedBrVnes As Integer = UBound(acMeni) + 1
                If wPredMoznost <> "" Then
                    'Ima zadadeno predistacka
                    Dim iRedSpored0Baza As Integer = Array.IndexOf(acMeni, wPredMoznost)
                    If iRedSpored0Baza >= 0 Then
                        wRedBrVnes = iRedSpored0Baza
                        bImaPredIstacka = True
                    End If
                End If

                'Prosiri ja nizata i vnesi go elementot
                If wLinijaPred = "D" Then
                    ' ReDim Preserve allocates a new array. Other fields holding the old list,
                    ' such as MeniDod1 or MeniMdiSamoX, keep the unchanged version.
                    ReDim Preserve acMeni(UBound(acMeni) + 2)
                    If bImaPredIstacka Then UnvPole.ShiftNadolu(acMeni, wRedBrVnes, 2)
                    acMeni(wRedBrVnes) = "-"
                    wRedBrVnes += 1
                Else
                    ReDim Preserve acMeni(UBound(acMeni) + 1)
                    If bImaPredIstacka Then UnvPole.ShiftNadolu(acMeni, wRedBrVnes, 1)
                End If
                acMeni(wRedBrVnes) = wMoznost.Trim
                ' Stores the grown array back; because MeniSite is ByRef, this updates the
                ' caller's shared field.
                MeniSite(i) = acMeni
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True once the header is found, whether or not anything was removed, so
    ''' DodajOdzemiMoznost does not search further collections.
    ''' </summary>
    Private Shared Function Odzemi_1_Moznost( _
                 ByRef MeniSite()() As String, _
                 ByVal wPodMeni As String, _
                 ByVal wMoznost As String) As Boolean
        Dim acMeni() As String

        'Ja zema imenuvanata lista (wPodMeni) i ja odzema akcijata
        For i As Integer = 0 To UBound(MeniSite)
            acMeni = MeniSite(i)
            If UBound(acMeni) > -1 AndAlso acMeni(0) = wPodMeni Then
                ' "celomeni" removes the whole list. For example, with seven menus and i = 2, the
                ' later menus move up one place and six remain.
                If wMoznost = "celomeni" Then
                    'Go brise celoto podmeni:
                    'ostatokot se pomestuva nagore i nizata se skratuva za eden
                    ShiftOstatok(MeniSite, i)
                    ' MeniSite is ByRef, so the shortened collection replaces the caller's field.
                    ReDim Preserve MeniSite(UBound(MeniSite) - 1)

                    Return True
                Else
                    Dim PosStr As Integer = System.Array.IndexOf(acMeni, wMoznost)
                    ' An option that is absent still returns True, which ends the search at this
                    ' collection.
                    If PosStr < 0 Then
                        Return True
                    Else
                        ' The shift works on a copy, so other lists holding the same array keep
                        ' it whole. Example: {"t","a","b","c"} with PosStr 1 becomes
                        ' {"t","b","c","c"}, and the ReDim below drops the repeated last slot.
                        acMeni = CType(acMeni.Clone(), String())
                        ShiftOstatok(acMeni, PosStr)
                        ReDim Preserve acMeni(UBound(acMeni) - 1)
                        MeniSite(i) = acMeni
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    Public Shared ReadOnly Property Meni_Ima As Boolean
        Get
            Return bMeniIma
        End Get
    End Property

    ''' <summary>
    ''' wIndexNula True replaces the first menu; False appends the list as a new last menu. MeniMdi
    ''' must already exist for either case.
    ''' </summary>
    Public Shared Sub DodajEdnoMeniMdi(ByVal acMeni() As String, ByVal wIndexNula As Boolean)
        If wIndexNula Then
            MeniMdi(0) = acMeni
        Else
            ReDim Preserve MeniMdi(UBound(MeniMdi) + 1)
            MeniMdi(UBound(MeniMdi)) = acMeni
        End If
    End Sub

    Public Shared Sub DodajEdnoMeniKvadr(ByVal acMeni() As String, ByVal wIndex As Integer)
        ' An index above the last tile slot is ignored, so the tile count stays at nine.
        If wIndex <= UBound(MeniKvadr) Then
            MeniKvadr(wIndex) = acMeni
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the default toolbar and keeps only entries whose code appears somewhere in MeniMdi.
    ''' After InicDefMenija, "prazen" and "separ" are not in any menu, so the result is
    ''' {"a-arhviddokum","a-arhpodviddok","a-arhdokumenti"} with images
    ''' {"Rabotnik","Presmetka","RabVreme"}.
    ''' </summary>
    Public Shared Sub ReduciranToolBar()
        DefToolBar()
        ' Membership is computed for every entry before any entry is moved, so compaction cannot
        ' change the answer.
        Dim Postoi() As Boolean = New Boolean(UBound(ToolMeni)) {}
        For i As Integer = 0 To UBound(ToolMeni)
            Postoi(i) = MoznostMdiPostoi(ToolMeni(i))
        Next
        Dim PosleIMax As Integer = -1
        ' Compacting in place works because the write index PosleIMax never passes the read index
        ' i.
        For i As Integer = 0 To UBound(ToolMeni)
            If Postoi(i) Then
                PosleIMax += 1
                ToolMeni(PosleIMax) = ToolMeni(i)
                ToolSliki(PosleIMax) = ToolSliki(i)
            End If
        Next
        ' When no entry survives, the placeholder toolbar is used, so the arrays are never left
        ' empty.
        If PosleIMax < 0 Then
            PrazenToolBar()
        Else
            ReDim Preserve ToolMeni(PosleIMax)
            ReDim Preserve ToolSliki(PosleIMax)
        End If
    End Sub

    ''' <summary>
    ''' Dali moznosta postoi vo nekoe od MDI menijata
    ''' </summary>
    ''' <param name="wMoznost">Kod na akcijata od ToolBar-ot</param>
    ''' <remarks></remarks>
    Private Shared Function MoznostMdiPostoi(ByVal wMoznost As String) As Boolean
        ' Element 0 is included in the search, so a header code also counts as present. Empty
        ' lists are skipped.
        Dim acMeni() As String
        For i As Integer = 0 To UBound(MeniMdi)
            acMeni = MeniMdi(i)
            If UBound(acMeni) > -1 Then
                If System.Array.IndexOf(acMeni, wMoznost) >= 0 Then
                    'Najdeno
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves each element after wPoc one place to the left and duplicates the last element. For
    ''' example, {"t","a","b"} with wPoc 1 becomes {"t","b","b"}. The caller then removes the last
    ''' slot.
    ''' </summary>
    Private Shared Sub ShiftOstatok(ByVal acMeni() As String, ByVal wPoc As Integer)
        For i As Integer = wPoc To UBound(acMeni) - 1
            acMeni(i) = acMeni(i + 1)
        Next
    End Sub

    ''' <summary>
    ''' Works on the collection array it is given. Arrays are references, so the caller's collection
    ''' changes even though the parameter is ByVal.
    ''' </summary>
    Private Shared Sub ShiftOstatok(ByVal MeniSite()() As String, ByVal wPoc As Integer)
        For i As Integer = wPoc To UBound(MeniSite) - 1
            MeniSite(i) = MeniSite(i + 1)
        Next
    End Sub

    ''' <summary>
    ''' Swaps two tile menus by reference. An index outside 0 to 8 throws.
    ''' </summary>
    Public Shared Sub ZameniKvadr(ByVal wPrvo As Integer, ByVal wVtoro As Integer)
        Dim acZamen() As String = MeniKvadr(wPrvo)
        MeniKvadr(wPrvo) = MeniKvadr(wVtoro)
        MeniKvadr(wVtoro) = acZamen
    End Sub

    ''' <summary>
    ''' Replaces the tile's list with one holding only the new header, so the tile keeps its slot
    ''' but has no actions.
    ''' </summary>
    Public Shared Sub BrisiPodMeniKvadr(ByVal wKoePodMeni0Bazirano As Integer, ByVal wNovoIme As String)
        MeniKvadr(wKoePodMeni0Bazirano) = New String() {wNovoIme}
    End Sub

    ''' <summary>
    ''' Like BrisiPodMeniKvadr, but for the menu bar; the menu keeps its position with only wNovoIme
    ''' in it.
    ''' </summary>
    Public Shared Sub BrisiPodMeniMdi(ByVal wKoePodMeni0Bazirano As Integer, ByVal wNovoIme As String)
        MeniMdi(wKoePodMeni0Bazirano) = New String() {wNovoIme}
    End Sub

    ''' <summary>
    ''' Cuts the menu bar down to a single menu. DefMeniMdi1 must have run first, otherwise the slot
    ''' is set to Nothing.
    ''' </summary>
    Public Shared Sub PostaviPrvoMeniMdi()
        ReDim MeniMdi(0)
        If Meni_Ima Then
            MeniMdi(0) = MeniMdiPocetnoPrivKor
        Else
            MeniMdi(0) = MeniMdiPocetno
        End If
    End Sub

    ''' <summary>
    ''' Resets all nine tiles to the shared placeholder. MeniPrazen must already be set by one of
    ''' the Inic methods.
    ''' </summary>
    Public Shared Sub PostaviPraznoMeniKvadr()
        MeniKvadr = New String()() {MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen, _
                                        MeniPrazen, MeniPrazen, MeniPrazen}
    End Sub

End Class
