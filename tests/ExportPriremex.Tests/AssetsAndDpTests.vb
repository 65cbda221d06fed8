Imports System.IO

''' <summary>
''' Tests for the assets reader, the list exporter and the DP scan. Each test writes sample files
''' into its own temporary folder, runs Analyse_IMMOS, ExportFileOrListePriremex or TraitementDP on
''' them, and checks the records returned and the export files written. Expected dates and decimals
''' are formatted with the current culture, as the records are, so the assertions hold on any
''' machine setting.
''' </summary>
Public Class AssetsAndDpTests
    ''' <summary>
    ''' Each test instance gets a new folder. The trailing separator is needed because paths are
    ''' built by plain concatenation, both here and in the export's output names.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "priremex-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    ''' <summary>
    ''' Writes the sample assets file to the same path on every call, overwriting any earlier copy.
    ''' </summary>
    Private Function Immos() As String
        SampleFiles.Immos().Save(dossier & "immos")
        Return dossier & "immos"
    End Function

    ''' <summary>
    ''' The "d" format follows the current culture; under en-US, for example, 1 February 2024 gives
    ''' "2/1/2024".
    ''' </summary>
    Private Shared Function Jour(annee As Integer, mois As Integer, jourDuMois As Integer) As String
        Return New Date(annee, mois, jourDuMois).ToString("d")
    End Function

    <Fact>
    Public Sub Analyse_IMMOS_returns_assets_references_attributes_and_plans()
        ' A single ArrayList holds records of several classes, and OfType splits them by class.
        Dim liste = ExportPRIREMEX.Analyse_IMMOS(Me.Immos())

        Dim actifs = liste.OfType(Of ExportPRIREMEX.Champs_IMMO)().ToList()
        ' Liste_id_immo joins the attribute ids with ";", so IM001, with Nb_immo 2, lists 00000030
        ' and 00000031.
        Assert.Equal({"IM001|00000020|2|00000030;00000031|2500|" & Jour(2024, 2, 1) & "|218200", "IM002|00000021|1|00000032|800|" & Jour(2024, 6, 10) & "|218300"},
                     actifs.Select(Function(i) i.Numero_Immo & "|" & i.Ref_compte & "|" & i.Nb_immo & "|" & i.Liste_id_immo & "|" & i.Valeur_Entree & "|" & i.Date_Entree & "|" & i.Compte))

        Dim refs = liste.OfType(Of ExportPRIREMEX.champs_IMMO_REF_PC)().ToList()
        Assert.Equal({"00000020|IMMO|218200|281820|681120|Vehicules", "00000021|IMMO|218300|281830|681120|Mobilier"},
                     refs.Select(Function(r) r.Ref_compte & "|" & r.Type & "|" & r.Compte & "|" & r.compteAmortissement & "|" & r.compteDotation & "|" & r.libelle))

        Dim attributs = liste.OfType(Of ExportPRIREMEX.champs_IMMO_ATTRIBUTS)().ToList()
        ' Ref_Type_Plan holds one id per plan type, in the order ECO, FISC, IFRS.
        Assert.Equal({"00000030|IM001|ECO;FISC;IFRS|00000040;00000000;00000000|Camion|218200|2500|" & Jour(2024, 2, 1) & "|Garage Martin",
                      "00000031|IM002|ECO;FISC;IFRS|00000040;00000000;00000000|Bureau|218300|800|" & Jour(2024, 6, 10) & "|Meubles Durand"},
                     attributs.Select(Function(a) a.Id_Immo & "|" & a.Immo_numero & "|" & a.Type_Plan & "|" & a.Ref_Type_Plan & "|" & a.Nom & "|" &
                                          a.Compte & "|" & a.ValeurEntree & "|" & a.DateEntree & "|" & a.Fournisseur))

        ' A plan field that refers to a dated list gets that list as date=value pairs.
        Dim plans = liste.OfType(Of ExportPRIREMEX.Champs_IMMO_PLAN)().ToList()
        ' The pairs are joined by ":", and CStr gives the decimal separator of the current
        ' culture. The second plan has no dated list, so its last field is empty.
        Assert.Equal({"00000040|LINEAIRE|2500|20|" & Jour(2024, 2, 1) & "|" & Jour(2024, 12, 31) & "=" & CStr(458.33) & ":" & Jour(2025, 12, 31) & "=500",
                      "00000043|LINEAIRE|800|10|" & Jour(2024, 6, 10) & "|"},
                     plans.Select(Function(p) p.Ref_Type_Plan & "|" & p.Type & "|" & p.BaseAmorEco & "|" & p.TauxEco & "|" & p.DateDebutTheorique & "|" & p.TotalAmortiEco))
    End Sub

    <Fact>
    Public Sub Analyse_IMMOS_leaves_empty_a_field_whose_reference_finds_no_value()
        Dim f = PriremexFile.WithHeader()
        ' No section 0x99 exists, so Compte has nothing to resolve to.
        f.Section(&H10, &H3).Word(2).AmountField("ValeurEntree", 2500).RefField("Compte", &H99)
        f.Section(&H11, &H11).Words(PriremexFile.Absent, &H900, PriremexFile.Absent, &H10, 0, 0).XorText("IM001").Words(&H20, 1, &H30)
        f.Section(&H20, &HD).Words(0, &H22, 0, 0, 0).XorText("218200").XorText("IMMO").Word(0)
        f.Section(&H22, &H3).Word(2).TextField("libelle", "Vehicules").RefField("compteDotation", &H99)
        f.Section(&H30, &HA).Words(PriremexFile.Absent, &H900, PriremexFile.Absent, &H33, 0, 0).XorText("IM001").Words(0, 0, 0, 0, 0) _
            .XorText("ECO").Word(0).XorText("FISC").Word(0).XorText("IFRS").Word(0)
        f.Section(&H33, &H3).Word(2).TextField("Nom", "Camion").RefField("Fournisseur", &H99)
        ' A bank section whose value length is the absent marker.
        f.Section(&H50, &H9).Words(PriremexFile.Absent, &H900, PriremexFile.Absent, &H900, 0, 0, PriremexFile.Absent, 0)
        f.Save(dossier & "immos")

        Dim liste = ExportPRIREMEX.Analyse_IMMOS(dossier & "immos")

        ' Single also checks that the absent markers and the unresolved references produced
        ' exactly one record of each kind.
        Dim actif = liste.OfType(Of ExportPRIREMEX.Champs_IMMO)().Single()
        Dim reference = liste.OfType(Of ExportPRIREMEX.champs_IMMO_REF_PC)().Single()
        Dim attribut = liste.OfType(Of ExportPRIREMEX.champs_IMMO_ATTRIBUTS)().Single()
        Assert.Equal({"2500|", "Vehicules|", "Camion|"},
                     {actif.Valeur_Entree & "|" & actif.Compte, reference.libelle & "|" & reference.compteDotation, attribut.Nom & "|" & attribut.Fournisseur})
    End Sub

    <Fact>
    Public Sub Each_assets_kind_is_exported_to_the_entries_file_and_walked_to_its_end()
        Dim fichier = Immos()

        ' The last argument chooses the record kind. The entries file is written to the folder as
        ' "EC" followed by the given name.
        Dim r = ExportPRIREMEX.ExportFileOrListePriremex(fichier, dossier, "I.txt", "immo")
        Dim numeros As New List(Of String)
        Dim i = r.GetItemImmo()
        While i IsNot Nothing
            numeros.Add(i.GetNumero_Immo())
            i = r.GetNextImmo()
        End While
        Assert.Equal({"IM001", "IM002"}, numeros)
        ' Index 1 is the second line, which here is IM002's row, with its fields joined by ";".
        Assert.Equal("IMMO;IM002;00000021;;1;00000032;800;" & Jour(2024, 6, 10) & ";218300", File.ReadAllLines(dossier & "ECI.txt")(1))

        r = ExportPRIREMEX.ExportFileOrListePriremex(fichier, dossier, "A.txt", "attribut")
        Assert.Equal("Camion", r.GetItemAttibut().GetNom())
        Assert.Equal("Bureau", r.GetNextAttibut().GetNom())
        Assert.Null(r.GetNextAttibut())
        ' Two lines for the two attributes, so this file has no header line.
        Assert.Equal(2, File.ReadAllLines(dossier & "ECA.txt").Length)

        r = ExportPRIREMEX.ExportFileOrListePriremex(fichier, dossier, "L.txt", "immoplan")
        ' SetIndex moves the cursor to the second plan, so the next GetNextPlan passes the end and
        ' gives Nothing.
        r.SetIndex(1)
        Assert.Equal("00000043", r.GetItemPlan().GetRef_Type_Plan())
        Assert.Null(r.GetNextPlan())
        Assert.Equal(2, File.ReadAllLines(dossier & "ECL.txt").Length)
    End Sub

    <Fact>
    Public Sub TraitementDP_gives_one_record_per_dp_file_named_after_its_client_folder()
        SampleFiles.Dp("CLIENT1", "Boulangerie Martin").Save(Path.Combine(dossier, "CLIENT1", "dossier", "dp"))
        SampleFiles.Dp("CLI002", "Garage Durand").Save(Path.Combine(dossier, "CLIENT2", "dossier", "dp"))
        SampleFiles.UnreadableDp().Save(Path.Combine(dossier, "CLIENT3", "dossier", "dp"))
        ' A file with any other name in a client folder is not read.
        File.WriteAllText(Path.Combine(dossier, "CLIENT1", "dossier", "autre"), "ignored")

        Dim r = ExportPRIREMEX.TraitementDP(dossier)

        Dim lus As New List(Of String)
        Dim dp = r.GetItemDP()
        While dp IsNot Nothing
            lus.Add(dp.GetCodeDossier() & "|" & dp.GetRaisonSociale())
            dp = r.GetNextDP()
        End While
        lus.Sort()
        ' When the file's own code equals the folder name, only the folder name remains; otherwise
        ' both are joined by ":". A file that cannot be read still gives a record. The results are
        ' sorted because the test does not fix the folder order.
        Assert.Equal({"CLIENT1|Boulangerie Martin", "CLIENT2:CLI002|Garage Durand", "CLIENT3|DP illisible en Erreur"}, lus)
    End Sub

    <Fact>
    Public Sub A_dp_record_gets_its_quadra_code_and_each_field_only_its_own_value()
        Dim f = New PriremexFile().Raw(&H23, &H33, &H20).XorText("DP").Words(&HC1, 1, 2, 4).XorText("Methode").XorText("Valeur").Words(3, 8, 4) _
            .TextField("CodeDossier", "42").TextField("Ville", "O'Brien").TextField("EmpMedTrav", "O'Brien").RefField("Telephone", 0)
        f.Save(Path.Combine(dossier, "CLIENT4", "dossier", "dp"))

        ' This folder holds only CLIENT4, so the one record is at index 0.
        Dim dp As ExportPRIREMEX.Champs_DP = ExportPRIREMEX.TraitementDP(dossier).LPriremex(0)

        Assert.Equal("CLIENT4:42", dp.CodeDossier)
        ' The code "42" is padded with zeros to six digits.
        Assert.Equal("000042", dp.CodeQuadra)
        Assert.Equal(dp.Ville, dp.EmpMedTrav)
        ' A reference to 0 leaves the field as Nothing, whereas unresolved references in the
        ' assets test gave empty text.
        Assert.Null(dp.Telephone)
    End Sub
End Class
