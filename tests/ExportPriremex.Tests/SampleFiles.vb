''' <summary>
''' Test helper: well-formed files of each kind, made to the layouts the library reads. The
''' repository's samples/ folder holds the same files.
''' </summary>
Public Module SampleFiles
    ''' <summary>
    ''' A short alias of the helper's marker, written into the layouts wherever a word is to carry
    ''' it.
    ''' </summary>
    Private Const Absent As Long = PriremexFile.Absent

    ''' <summary>
    ''' An accounting file holding every record type Analyse_COMPTA dispatches: settings, a
    ''' collective account, two accounts, two journals and three entries, and one of each other type.
    ''' </summary>
    Public Function Compta() As PriremexFile
        ' Sections follow the header in the order written. Their first word is an id that other
        ' sections refer to, such as Account's collectif, Entry's compte and EntryList's entries.
        Dim f = PriremexFile.WithHeader()
        ' The word after Absent becomes longueurCompte "10" in the tests.
        f.Section(&H1, &H17).Words(Absent, 10)
        f.Section(&H2, &H2E).Words(Absent, &H3)
        ' A one-field list whose tailleCodeAux text "8" becomes longueurCompteAuxi.
        f.Section(&H3, &HE).Word(1).TextField("tailleCodeAux", "8")
        ' Collective account 411000 and two accounts, 411DUP (under 411000) and 707000.
        f.Section(&H10, &H1B).Words(Absent, &H11, 0, 0).Text("411000").XorText("Clients").Word(0) _
            .Word(0).Raw(New Byte(15) {}).Words(0, 0, 0, 0, 0, Absent, Absent).XorText("").XorText("").XorText("")
        ' The collective's second header word, &H11, points here; the test expects a balance of 0
        ' and sense D.
        f.Section(&H11, &HE).Word(2).AmountField("soldeCompteN_1", 0).TextField("sensSoldeN_1", "D")
        ' Account 411DUP gets id &H20, takes its balances from &H21 and its collective from &H10,
        ' so its collectif reads 411000. 707000 passes 0 and gets an empty collectif.
        Account(f, &H20, "411DUP", "Client Dupont", &H21, &H10)
        f.Section(&H21, &HE).Word(2).AmountField("soldeCompteN_1", 1500.25).TextField("sensSoldeN_1", "D")
        Account(f, &H22, "707000", "Ventes de marchandises", &H23, 0)
        f.Section(&H23, &HE).Word(2).AmountField("soldeCompteN_1", 3200.5).TextField("sensSoldeN_1", "C")
        ' Journals, their entry lists, and the entries (account 411DUP or 707000).
        Journal(f, &H30, "VT", "Journal des ventes", &H56, "707000")
        Journal(f, &H31, "BQ", "Banque", &H54, "512000")
        ' Entries get their journal code from the list that names them: VT lists &H40 and &H41, BQ
        ' lists &H42.
        EntryList(f, &H32, "VT", "Journal des ventes", &H40, &H41)
        EntryList(f, &H33, "BQ", "Banque", &H42)
        ' Day(2024, 3, 15) is the OA date 45366 minus 367, giving 44999. Sens 0 yields D, and
        ' lettrage AA becomes Code_lettrage.
        Entry(f, &H40, PriremexFile.Day(2024, 3, 15), &H20, "F001", "Facture Dupont", 1200, 0, "AA", "Mars")
        ' Sens 1 yields C; the empty lettrage is written as four zero bytes and comes back empty.
        Entry(f, &H41, PriremexFile.Day(2024, 3, 15), &H22, "F001", "Facture Dupont", 1200, 1, "", "Mars")
        Entry(f, &H42, PriremexFile.Day(2024, 4, 2), &H20, "R001", "Reglement Dupont", 1200, 1, "AA", "Avril")
        ' One of each remaining type.
        f.Section(&H50, &HD).Words(Absent, 3, 2, 1).XorText("PRO").Words(2, Absent)
        f.Section(&H51, &H16).ValueList("Liste 16", &HA, &HB)
        f.Section(&H52, &H18).ValueList("Liste 18", &HC)
        f.Section(&H53, &H1E).ValueList("Liste 1E", &HD)
        f.Section(&H54, &H25).ValueList("Liste 25", &HE)
        ' A name, a one-character text, two words, then a closing text.
        f.Section(&H55, &H1F).Word(0).XorText("Nom 1F").XorText("x").Words(1, 5).XorText("Fin 1F")
        f.Section(&H56, &H23).TaggedValue(&H56, 12.5)
        f.Section(&H57, &H38).TaggedValue(&H57, 13.5)
        f.Section(&H58, &H39).TaggedValue(&H58, 14.5)
        f.Section(&H59, &H26).Words(0, 0, 0, 0).XorText("Champ").Words(Absent, 0).Raw(New Byte(7) {}).Raw(&H45).Word(0)
        f.Section(&H5A, &H28).Words(3, 1, PriremexFile.Day(2024, 1, 1)).XorText("Note")
        f.Section(&H5B, &H32).Words(1, 2).Raw(1, 2).Raw(New Byte(7) {})
        ' The same &H34 layout the label-length test repeats with Absent where this one writes the
        ' text Ext.
        f.Section(&H5C, &H34).Words(PriremexFile.Day(2024, 1, 1), &H20).Text("X1").XorText("Ext").Amount(10).Words(0, 0, 0, Absent) _
            .Raw(&H6E).Words(0, 0).Raw(&H45).Words(0, 0).Raw(New Byte(7) {}).Word(0)
        ' Two counted byte runs: a count of 2 followed by two bytes, then a count of 1 followed by
        ' one byte.
        f.Section(&H5D, &H3C).Words(0, 0, 0, 0, 2).Raw(1, 2).Words(0, 0, 0, 0, 1).Raw(1).Word(0)
        Return f
    End Function

    ''' <summary>
    ''' The second word is the id of the balances field list. The number is plain text and the label
    ''' is XOR text. The collective id is the second of the trailing words, and 0 means none.
    ''' </summary>
    Private Sub Account(f As PriremexFile, numero As Long, compte As String, libelle As String, soldes As Long, collectif As Long)
        f.Section(numero, &H1A).Words(Absent, soldes, 0, 0).Text(compte).XorText(libelle).Word(0) _
            .Word(0).Raw(New Byte(15) {}).Words(0, collectif, 0, 0, Absent, Absent, Absent)
    End Sub

    Private Sub Journal(f As PriremexFile, numero As Long, code As String, libelle As String, type As Long, contrepartie As String)
        ' The code is plain text and the label is XOR text. The type word sits after eight zero
        ' bytes, and the counterpart account is the record's last text.
        f.Section(numero, &H1C).Words(Absent, 0, 0, 0).Text(code).XorText(libelle).Raw(New Byte(7) {}).Word(type) _
            .Word(0).Raw(New Byte(15) {}).Word(0).Raw(&H45).Words(0, 0, 0).XorText(contrepartie)
    End Sub

    Private Sub EntryList(f As PriremexFile, numero As Long, code As String, libelle As String, ParamArray ecritures As Long())
        ' The count word is followed by the entry ids themselves, then fixed padding.
        f.Section(numero, &H1D).Words(Absent, 0, 0, 0).Text(code).XorText(libelle).Word(ecritures.Length).Words(ecritures) _
            .Raw(New Byte(31) {}).Raw(&H45).Words(0, 0, 0)
    End Sub

    Private Sub Entry(f As PriremexFile, numero As Long, jour As Long, compte As Long, piece As String, libelle As String,
                      montant As Double, sens As Long, lettrage As String, suite As String)
        ' The piece number is plain text, while the label and suite are XOR text. The lettrage is
        ' exactly four raw bytes, padded with zero chars, so codes longer than four characters
        ' would shift the rest of the record.
        f.Section(numero, &H20).Words(jour, compte).Text(piece).XorText(libelle).Amount(montant).Word(sens) _
            .Raw(Global.System.Text.Encoding.ASCII.GetBytes(lettrage.PadRight(4, ChrW(0)))).Word(0).XorText(suite) _
            .Raw(&H6E).Words(0, 0).Raw(&H45).Words(0, 0)
    End Sub

    ''' <summary>
    ''' An assets file: two assets, two account references, two attribute sets and two
    ''' depreciation plans, each pointing at an I00000003 field list.
    ''' </summary>
    Public Function Immos() As PriremexFile
        ' Each asset record names its field list, its account reference and a counted list of
        ' attribute-set ids.
        Dim f = PriremexFile.WithHeader()
        ' Assets IM001 (ids 30 and 31) and IM002 (id 32).
        f.Section(&H10, &H3).Word(3).AmountField("ValeurEntree", 2500).WordField("DateEntree", PriremexFile.Day(2024, 2, 1)).TextField("Compte", "218200")
        ' The fourth word, &H10, points at the field list above. Then come the name, the account
        ' reference &H20, a count of 2 and attribute sets &H30 and &H31.
        f.Section(&H11, &H11).Words(Absent, &H900, Absent, &H10, 0, 0).XorText("IM001").Words(&H20, 2, &H30, &H31)
        f.Section(&H12, &H3).Word(3).AmountField("ValeurEntree", 800).WordField("DateEntree", PriremexFile.Day(2024, 6, 10)).TextField("Compte", "218300")
        f.Section(&H13, &H11).Words(Absent, &H900, Absent, &H12, 0, 0).XorText("IM002").Words(&H21, 1, &H32)
        ' Account references.
        f.Section(&H20, &HD).Words(0, &H22, 0, 0, 0).XorText("218200").XorText("IMMO").Word(0)
        f.Section(&H22, &H3).Word(3).TextField("compteAmortissement", "281820").TextField("compteDotation", "681120").TextField("libelle", "Vehicules")
        f.Section(&H21, &HD).Words(0, &H23, 0, 0, 0).XorText("218300").XorText("IMMO").Word(0)
        f.Section(&H23, &H3).Word(3).TextField("compteAmortissement", "281830").TextField("compteDotation", "681120").TextField("libelle", "Mobilier")
        ' Attributes.
        Attributes(f, &H30, &H33, "IM001")
        f.Section(&H33, &H3).Word(5).TextField("Nom", "Camion").TextField("Compte", "218200").AmountField("ValeurEntree", 2500) _
            .WordField("DateEntree", PriremexFile.Day(2024, 2, 1)).TextField("Fournisseur", "Garage Martin")
        Attributes(f, &H31, &H34, "IM002")
        f.Section(&H34, &H3).Word(5).TextField("Nom", "Bureau").TextField("Compte", "218300").AmountField("ValeurEntree", 800) _
            .WordField("DateEntree", PriremexFile.Day(2024, 6, 10)).TextField("Fournisseur", "Meubles Durand")
        ' Depreciation plans; the yearly amounts come from an I00000002 dated list.
        Plan(f, &H40, &H41, "LINEAIRE")
        f.Section(&H41, &H3).Word(4).AmountField("BaseAmorEco", 2500).TextField("TauxEco", "20") _
            .WordField("DateDebutTheorique", PriremexFile.Day(2024, 2, 1)).RefField("TotalAmortiEco", &H42)
        f.Section(&H42, &H2).Words(5, 2, PriremexFile.Day(2024, 12, 31)).Amount(458.33).Word(PriremexFile.Day(2025, 12, 31)).Amount(500)
        ' The second plan has three fields and no TotalAmortiEco reference.
        Plan(f, &H43, &H44, "LINEAIRE")
        f.Section(&H44, &H3).Word(3).AmountField("BaseAmorEco", 800).TextField("TauxEco", "10") _
            .WordField("DateDebutTheorique", PriremexFile.Day(2024, 6, 10))
        Return f
    End Function

    Private Sub Attributes(f As PriremexFile, numero As Long, champs As Long, immo As String)
        ' Only ECO names a plan (&H40); FISC and IFRS carry 0.
        f.Section(numero, &HA).Words(Absent, &H900, Absent, champs, 0, 0).XorText(immo).Words(0, 0, 0, 0, 0) _
            .XorText("ECO").Word(&H40).XorText("FISC").Word(0).XorText("IFRS").Word(0)
    End Sub

    Private Sub Plan(f As PriremexFile, numero As Long, champs As Long, type As String)
        ' The fourth word is the field-list id, and the type text comes last.
        f.Section(numero, &HC).Words(0, 0, 0, champs, 0, 0, 5).XorText(type)
    End Sub

    ''' <summary>
    ''' A partners file holding every type Export_Associe dispatches: a contact, two partners (the
    ''' first one's address refers to the contact), and one of each other type.
    ''' </summary>
    Public Function Associes() As PriremexFile
        Dim f = PriremexFile.WithHeader()
        ' This contact's text is what Martin's Adresse1 reference resolves to.
        f.Section(&H100, &H19).Words(3, 1, PriremexFile.Day(2024, 1, 1)).XorText("12 rue des Lilas")
        ' Word(8) is the field count and must match the eight fields that follow.
        f.Section(&H101, &H1A).Word(8).TextField("nom", "Martin").TextField("prenomP", "Claire").RefField("Adresse1", &H100) _
            .TextField("Ville", "Lyon").WordField("nbTitres", 100).WordField("nbDroitsVote", 100).WordField("PProp", 60) _
            .WordField("dateNaiss", PriremexFile.Day(1980, 5, 2))
        ' Six fields and no dateNaiss, which the test expects back as an empty string.
        f.Section(&H102, &H1A).Word(6).TextField("nom", "Durand").TextField("prenomP", "Paul").TextField("Ville", "Paris") _
            .WordField("nbTitres", 50).WordField("PProp", 40).TextField("associeId", "A2")
        f.Section(&H103, &H2A).Words(3, 1, PriremexFile.Day(2024, 6, 30)).XorText("Assemblee")
        f.Section(&H104, &H2).TaggedValue(&H104, 7.5)
        f.Section(&H105, &H1).ValueList("Liste", 1, 2)
        f.Section(&H106, &H28).Words(Absent, &H900, Absent, &H900, Absent, 0)
        Return f
    End Function

    ''' <summary>A client's permanent record (dp file) with its code and name.</summary>
    Public Function Dp(code As String, raisonSociale As String) As PriremexFile
        ' A dp header holding the text DP, four words, then the Methode and Valeur names. A count
        ' of 3 fields follows, and CodeDossier is what GetCodeDossier returns.
        Return New PriremexFile().Raw(&H23, &H33, &H20).XorText("DP").Words(&HC1, 1, 2, 4).XorText("Methode").XorText("Valeur") _
            .Words(3, 8, 3).TextField("CodeDossier", code).TextField("RaisonSociale", raisonSociale).TextField("Ville", "Lyon")
    End Function

    ''' <summary>A dp file that starts like one but whose method name has an impossible length.</summary>
    Public Function UnreadableDp() As PriremexFile
        ' The word after the four header words is read as the method name's length and holds
        ' &HFFFFFFFF.
        Return New PriremexFile().Raw(&H23, &H33, &H20).XorText("DP").Words(&HC1, 1, 2, 4, &HFFFFFFFFL)
    End Function
End Module
