Imports System.IO

Public Class ComptaTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder under the temp
    ''' path and never reads another test's files.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "priremex-" & Guid.NewGuid().ToString("N"))

    ' Each input gets its own name.
    Private Function Ecrire(f As PriremexFile, Optional nom As String = "compta") As String
        ' Returns the full path so the caller can hand it straight to the reader; Save creates the
        ' folder on first write.
        Dim chemin = Path.Combine(dossier, nom)
        f.Save(chemin)
        Return chemin
    End Function

    <Fact>
    Public Sub Analyse_COMPTA_returns_settings_journals_accounts_and_linked_entries()
        ' The settings record must be liste(0); the other kinds are picked out of the same list by
        ' their type.
        Dim liste = ExportPRIREMEX.Analyse_COMPTA(Ecrire(SampleFiles.Compta()))

        Dim param = Assert.IsType(Of ExportPRIREMEX.Champs_parametrage_compta)(liste(0))
        ' longueurCompte comes from the word after Absent in section 1 (10), and
        ' longueurCompteAuxi from the tailleCodeAux text field of section 3 (8).
        Assert.Equal("10", param.longueurCompte)
        Assert.Equal("8", param.longueurCompteAuxi)

        Dim journaux = liste.OfType(Of ExportPRIREMEX.Champs_journal)().ToList()
        Assert.Equal({"VT|Journal des ventes|VT|707000", "BQ|Banque|BQ|512000"},
                     journaux.Select(Function(j) j.CodeJournal & "|" & j.Libelle & "|" & j.Type & "|" & j.Contrepartie))

        Dim comptes = liste.OfType(Of ExportPRIREMEX.Champs_plan_comptable)().ToList()
        ' CStr puts the expected balances in the current culture's decimal format. The collective
        ' account 411000 comes last with collectif "1", 411DUP carries its collective's number and
        ' 707000 none.
        Assert.Equal({"411DUP|Client Dupont|" & CStr(1500.25) & "|D|411000", "707000|Ventes de marchandises|" & CStr(3200.5) & "|C|", "411000|Clients|0|D|1"},
                     comptes.Select(Function(c) c.NumeroCompte & "|" & c.Libelle & "|" & c.SoldeN_1 & "|" & c.SensN_1 & "|" & c.collectif))

        Dim ecritures = liste.OfType(Of ExportPRIREMEX.Champs_ecritures)().ToList()
        ' Dates come back as strings in the current culture's short-date form, so the expectation
        ' is built the same way.
        Dim mars = New Date(2024, 3, 15).ToString("d"), avril = New Date(2024, 4, 2).ToString("d")
        ' Journal codes come from the entry lists (VT holds &H40 and &H41, BQ holds &H42). A sens
        ' word of 0 gives D and 1 gives C. Account ids &H20 and &H22 resolve to 411DUP and 707000.
        Assert.Equal({"VT|" & mars & "|411DUP|F001|Facture Dupont|Mars|1200|D|AA",
                      "VT|" & mars & "|707000|F001|Facture Dupont|Mars|1200|C|",
                      "BQ|" & avril & "|411DUP|R001|Reglement Dupont|Avril|1200|C|AA"},
                     ecritures.Select(Function(e) e.code_journal & "|" & e.Date_ecriture & "|" & e.numero_compte & "|" & e.Numero_piece & "|" &
                                          e.Libelle & "|" & e.Libelle_suite & "|" & e.Montant & "|" & e.Sens & "|" & e.Code_lettrage))
    End Sub

    <Fact>
    Public Sub Analyse_COMPTA_returns_Nothing_on_a_wrong_signature_a_bad_length_or_an_unknown_record_type()
        ' The last signature byte is &H21 where the reader expects &H20.
        Dim mauvaiseSignature = New PriremexFile().Raw(&H23, &H33, &H21).XorText("EXPORT")
        ' The signature is valid, but the first text length word is &H7FFFFFF0, far past the end
        ' of the file.
        Dim mauvaiseLongueur = New PriremexFile().Raw(&H23, &H33, &H20).Word(&H7FFFFFF0)
        ' The header and settings are well formed, then a section of type &H99 follows, which the
        ' reader does not dispatch.
        Dim typeInconnu = PriremexFile.WithHeader().Section(1, &H17).Words(PriremexFile.Absent, 10).Section(2, &H99).Word(0)

        Assert.Null(ExportPRIREMEX.Analyse_COMPTA(Ecrire(mauvaiseSignature, "signature")))
        Assert.Null(ExportPRIREMEX.Analyse_COMPTA(Ecrire(mauvaiseLongueur, "longueur")))
        Assert.Null(ExportPRIREMEX.Analyse_COMPTA(Ecrire(typeInconnu, "type")))
        ' The file is released on these early returns too, so it can be read again.
        Assert.Null(ExportPRIREMEX.Analyse_COMPTA(Path.Combine(dossier, "signature")))
    End Sub

    <Fact>
    Public Sub Analyse_COMPTA_reads_entries_whose_label_length_is_the_absent_marker()
        Dim f = SampleFiles.Compta()
        ' An entry-type (&H20) section and a &H34 section are appended after the sample's last
        ' section, each with Absent where a label length is read.
        f.Section(&H60, &H20).Words(PriremexFile.Day(2024, 1, 1), &H20).Text("F9").Word(PriremexFile.Absent).Amount(5).Words(0, 0, 0, PriremexFile.Absent) _
            .Raw(&H6E).Words(0, 0).Raw(&H45).Words(0, 0)
        f.Section(&H61, &H34).Words(PriremexFile.Day(2024, 1, 1), &H20).Text("X2").Word(PriremexFile.Absent).Amount(10).Words(0, 0, 0, PriremexFile.Absent) _
            .Raw(&H6E).Words(0, 0).Raw(&H45).Words(0, 0).Raw(New Byte(7) {}).Word(0)

        ' The count stays at the sample's 10, so both sections are stepped over without the call
        ' returning Nothing and without adding items.
        Assert.Equal(10, ExportPRIREMEX.Analyse_COMPTA(Ecrire(f)).Count)
    End Sub

    <Fact>
    Public Sub Export_Associe_returns_each_partner_with_its_fields_and_the_dossier_folder()
        ' The file sits at <dossier>/Dossier1/gestion/associes; each partner's NumeroDossier is
        ' expected to be the folder above gestion.
        Dim chemin = Path.Combine(dossier, "Dossier1", "gestion", "associes")
        SampleFiles.Associes().Save(chemin)

        Dim associes = ExportPRIREMEX.Export_Associe(chemin).Cast(Of ExportPRIREMEX.Champs_associes)().ToList()

        Assert.Equal(2, associes.Count)
        ' The file is released, so a second call reads it again.
        Assert.Equal(2, ExportPRIREMEX.Export_Associe(chemin).Count)
        Dim martin = associes(0), durand = associes(1)
        Assert.All(associes, Sub(a) Assert.Equal("Dossier1", a.NumeroDossier))
        ' Martin's Adresse1 is a reference to contact section &H100 and comes back as that
        ' section's text. Counts come back as strings, and dateNaiss as a short date.
        Assert.Equal({"Martin", "Claire", "12 rue des Lilas", "Lyon", "100", "100", "60", New Date(1980, 5, 2).ToString("d")},
                     {martin.nom, martin.prenomP, martin.Adresse1, martin.Ville, martin.nbTitres, martin.nbDroitsVote, martin.PProp, martin.dateNaiss})
        ' Durand has no dateNaiss field, so it comes back as an empty string.
        Assert.Equal({"Durand", "Paul", "Paris", "50", "40", "A2", ""},
                     {durand.nom, durand.prenomP, durand.Ville, durand.nbTitres, durand.PProp, durand.associeId, durand.dateNaiss})
    End Sub
End Class
