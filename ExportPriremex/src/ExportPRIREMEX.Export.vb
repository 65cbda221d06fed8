' Turns client accounting and fixed-asset data found under a folder into lists of new item
' objects, and can also append semicolon-separated lines for them to two text files.
' ExportFileOrListePriremex chooses a parser from the export kind, keeps the parsed items of the
' matching type, copies each one, and may write it out. TraitementDP walks a folder tree for dp
' files and builds one Champs_DP per file. Both functions hand their list to ExportArray, a cursor
' that callers read with GetItem and GetNext accessors bounded by its Count field. Valeur_immo3
' reads a lookup table from the shared dsPriremex dataset.
Imports System.IO
Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Lists the rows of table I00000002 whose Numero_section equals param_v1 as column2=column3
    ''' pairs joined by ':'. Rows holding A,1 and B,2 give "A=1:B=2". When no row matches, it
    ''' returns "LISTE". dsPriremex must already hold that table: Tables returns Nothing for a missing
    ''' name, and Select then throws.
    ''' </summary>
    Public Shared Function Valeur_immo3(ByVal param_v1 As String) As String
        Dim resultat As String
        Dim lignes As DataRow()
        Dim table As DataTable = dsPriremex.Tables("I00000002")
        ' Each single quote in param_v1 is doubled so the value stays one string literal inside
        ' the Select filter; a value O'B becomes 'O''B'. Select returns an empty array, not
        ' Nothing, when no row matches.
        lignes = table.Select("Numero_section = '" & Replace(param_v1, "'", "''") & "'")
        ' "LISTE" is both the empty result and the marker for "nothing appended yet". Every pair
        ' contains '=', so after the first match the result can never equal "LISTE" again, and
        ' later pairs are appended after ':'.
        resultat = "LISTE"
        ' For an empty array GetUpperBound(0) is -1, so the loop body does not run and "LISTE" is
        ' returned.
        For idx As Integer = 0 To lignes.GetUpperBound(0)
            If resultat = "LISTE" Then
                ' Columns are read by position 2 and 3, not by name, so changing the column order
                ' of I00000002 changes the pairs produced.
                resultat = lignes(idx)(2) & "=" & lignes(idx)(3)
            Else
                resultat = resultat & ":" & lignes(idx)(2) & "=" & lignes(idx)(3)
            End If
        Next
        Return resultat
    End Function

    ''' <summary>
    ''' Reads the client data under IPL and returns copies of the items of the kind named by
    ''' ListeAExporter: journal, param, compte, collectif, ecriture, immo, immoplan or attribut. The
    ''' match is exact and case-sensitive. Any other value leaves LPriremex as Nothing, and GetCount
    ''' then throws. When FilePriremex is not empty, compte and collectif rows go to PC &amp;
    ''' FilePriremex, and ecriture, immo, immoplan and attribut rows go to EC &amp; FilePriremex. journal
    ''' and param only fill the list.
    ''' </summary>
    Public Shared Function ExportFileOrListePriremex(ByVal IPL As String, ByVal Path As String, ByVal FilePriremex As String, ByVal ListeAExporter As String) As ExportArray
        Dim ligne As String
        Dim existe As Boolean
        ' The result is filled by exactly one of the kind branches below, because each branch
        ' compares the same string to a different literal.
        Dim resultat As ExportArray = New ExportArray()
        Dim liste As ArrayList = New ArrayList()
        Dim listeEcritures As ArrayList = New ArrayList()
        Dim listeComptes As ArrayList = New ArrayList()
        Dim listeJournaux As ArrayList = New ArrayList()
        Dim listeCollectifs As ArrayList = New ArrayList()
        Dim listeParams As ArrayList = New ArrayList()
        Dim listeImmos As ArrayList = New ArrayList()
        ' Index starts at 0, so GetItem returns the first item before any GetNext call; a caller
        ' that starts with GetNext skips item 0, because GetNext moves Index first.
        resultat.Index = 0
        ' Both files are removed up front because every later write appends, and without this a
        ' second export would add to the old content. This runs for every kind that has a file
        ' name, including journal and param, which write nothing afterwards.
        If FilePriremex <> "" Then
            existe = My.Computer.FileSystem.FileExists(Path & "EC" & FilePriremex)
            ' DeleteFile with UIOption.AllDialogs can show the shell's confirmation and progress
            ' dialogs, and a user cancel raises OperationCanceledException, which ends the export
            ' before anything is read.
            If existe Then My.Computer.FileSystem.DeleteFile(Path & "EC" & FilePriremex, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.SendToRecycleBin)
            existe = My.Computer.FileSystem.FileExists(Path & "PC" & FilePriremex)
            If existe Then My.Computer.FileSystem.DeleteFile(Path & "PC" & FilePriremex, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.SendToRecycleBin)
        End If
        ' The asset kinds go through Analyse_IMMOS, and every other value, unknown ones included,
        ' goes through Analyse_COMPTA. The branches below keep only the returned items of their
        ' own type through OfType.
        If ListeAExporter = "immo" Or ListeAExporter = "attribut" Or ListeAExporter = "immo" Or ListeAExporter = "immoplan" Then
            liste = Analyse_IMMOS(IPL)
        Else
            liste = Analyse_COMPTA(IPL)
        End If

        Dim journal, nouveauJournal As Champs_journal
        If ListeAExporter = "journal" Then
            ' OfType yields only items that are Champs_journal and skips the others instead of
            ' throwing, so a list with no journals gives an empty result and Count 0.
            For Each journal In liste.OfType(Of Champs_journal)()
                ligne = journal.CodeJournal & ";" & journal.Libelle & ";" & journal.Type & vbCrLf
                ' New instances are built field by field, so the returned list does not hold the
                ' objects the parser returned.
                nouveauJournal = New Champs_journal()
                nouveauJournal.CodeJournal = journal.CodeJournal
                nouveauJournal.Type = journal.Type
                nouveauJournal.Libelle = journal.Libelle
                nouveauJournal.Contrepartie = journal.Contrepartie
                listeJournaux.Add(nouveauJournal)
            Next
            resultat.LPriremex = listeJournaux
        End If

        Dim param, nouveauParam As Champs_parametrage_compta
        If ListeAExporter = "param" Then
            For Each param In liste.OfType(Of Champs_parametrage_compta)()
                ligne = param.ANouveaux & ";" & param.avecAnalytique & ";" & param.avecExerciceN_1 & ";" & param.longueurCompte & ";" & param.longueurCompteAuxi & vbCrLf
                nouveauParam = New Champs_parametrage_compta()
                nouveauParam.ANouveaux = param.ANouveaux
                nouveauParam.avecAnalytique = param.avecAnalytique
                nouveauParam.avecExerciceN_1 = param.avecExerciceN_1
                nouveauParam.longueurCompte = param.longueurCompte
                nouveauParam.longueurCompteAuxi = param.longueurCompteAuxi
                listeParams.Add(nouveauParam)
            Next
            resultat.LPriremex = listeParams
        End If

        Dim compte, nouveauCompte As Champs_plan_comptable
        If ListeAExporter = "compte" Then
            ' Only the fields written to the file plus collectif are carried into the copy; other
            ' fields of the new Champs_plan_comptable keep their defaults.
            For Each compte In liste.OfType(Of Champs_plan_comptable)()
                If FilePriremex <> "" Then
                    ' Each compte line is NumeroCompte;Libelle;SensN_1;SoldeN_1 followed by CRLF.
                    ' Each WriteAllText call with append True opens, appends to and closes the
                    ' file, so lines follow list order.
                    ligne = compte.NumeroCompte & ";" & compte.Libelle & ";" & compte.SensN_1 & ";" & compte.SoldeN_1 & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "PC" & FilePriremex, ligne, True)
                End If
                nouveauCompte = New Champs_plan_comptable()
                nouveauCompte.NumeroCompte = compte.NumeroCompte
                nouveauCompte.Libelle = compte.Libelle
                nouveauCompte.SensN_1 = compte.SensN_1
                nouveauCompte.SoldeN_1 = compte.SoldeN_1
                ' collectif travels in the returned copy but is not part of the file line.
                nouveauCompte.collectif = compte.collectif
                listeComptes.Add(nouveauCompte)
            Next
            resultat.LPriremex = listeComptes
        End If

        Dim etiq As Etiquette
        Dim nouveauCollectif As Champs_plan_comptable
        If ListeAExporter = "collectif" Then
            ' Collective accounts come from Etiquette items and are stored as
            ' Champs_plan_comptable objects, not as Etiquette. NumeroAffiche is placed in Libelle,
            ' and SensN_1, SoldeN_1 and collectif keep their defaults.
            For Each etiq In liste.OfType(Of Etiquette)()
                If FilePriremex <> "" Then
                    ' A collectif line has only two fields, NumeroCompte;NumeroAffiche, so its
                    ' layout differs from the four-field compte line in the same PC file.
                    ligne = etiq.NumeroCompte & ";" & etiq.NumeroAffiche & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "PC" & FilePriremex, ligne, True)
                End If
                nouveauCollectif = New Champs_plan_comptable()
                nouveauCollectif.NumeroCompte = etiq.NumeroCompte
                nouveauCollectif.Libelle = etiq.NumeroAffiche
                listeCollectifs.Add(nouveauCollectif)
            Next
            resultat.LPriremex = listeCollectifs
        End If

        Dim ecriture, nouvelleEcriture As Champs_ecritures
        If ListeAExporter = "ecriture" Then
            For Each ecriture In liste.OfType(Of Champs_ecritures)()
                If FilePriremex <> "" Then
                    ' The doubled semicolon after numero_compte leaves the fourth column empty.
                    ' The file receives the source Type_ecriture, while the returned copy receives
                    ' "E".
                    ligne = ecriture.code_journal & ";" & ecriture.Date_ecriture & ";" & ecriture.numero_compte & ";;" & ecriture.Libelle & ";" & ecriture.Libelle_suite & ";" & ecriture.Montant & ";" & ecriture.Sens & ";" & ecriture.Code_lettrage & ";" & ecriture.Numero_piece & ";" & ecriture.Type_ecriture & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "EC" & FilePriremex, ligne, True)
                End If
                ' Name is set on the parsed source item, not on the copy, so any other holder of
                ' that parsed list sees the change.
                ecriture.Name = "Champs_ecritures"
                nouvelleEcriture = New Champs_ecritures()
                nouvelleEcriture.code_journal = ecriture.code_journal
                nouvelleEcriture.Date_ecriture = ecriture.Date_ecriture
                nouvelleEcriture.Montant = ecriture.Montant
                nouvelleEcriture.Numero_piece = ecriture.Numero_piece
                nouvelleEcriture.Sens = ecriture.Sens
                nouvelleEcriture.Code_lettrage = ecriture.Code_lettrage
                nouvelleEcriture.Libelle = ecriture.Libelle
                nouvelleEcriture.Libelle_suite = ecriture.Libelle_suite
                nouvelleEcriture.numero_compte = ecriture.numero_compte
                ' Whatever the source holds, every returned ecriture has Type_ecriture "E", so the
                ' list and the EC file can disagree on that column.
                nouvelleEcriture.Type_ecriture = "E"
                listeEcritures.Add(nouvelleEcriture)
            Next
            resultat.LPriremex = listeEcritures
        End If

        Dim immo, nouvelleImmo As Champs_IMMO
        If ListeAExporter = "immo" Then
            ' Items are filtered by the interface iChamps_IMMO but assigned to a Champs_IMMO
            ' variable, so each match must also be a Champs_IMMO, or the loop throws
            ' InvalidCastException at that item.
            For Each immo In liste.OfType(Of iChamps_IMMO)()
                If FilePriremex <> "" Then
                    ' An immo line is
                    ' Type_champ;Numero_Immo;Ref_compte;;Nb_immo;Liste_id_immo;Valeur_Entree;Date_Entree;Compte
                    ' with an empty fourth column, appended to the same EC file as ecritures.
                    ligne = immo.Type_champ & ";" & immo.Numero_Immo & ";" & immo.Ref_compte & ";;" & immo.Nb_immo & ";" & immo.Liste_id_immo & ";" & immo.Valeur_Entree & ";" & immo.Date_Entree & ";" & immo.Compte & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "EC" & FilePriremex, ligne, True)
                End If
                nouvelleImmo = New Champs_IMMO()
                nouvelleImmo.Type_champ = immo.Type_champ
                nouvelleImmo.Numero_Immo = immo.Numero_Immo
                nouvelleImmo.Ref_compte = immo.Ref_compte
                nouvelleImmo.Nb_immo = immo.Nb_immo
                nouvelleImmo.Liste_id_immo = immo.Liste_id_immo
                nouvelleImmo.Valeur_Entree = immo.Valeur_Entree
                nouvelleImmo.Date_Entree = immo.Date_Entree
                nouvelleImmo.Compte = immo.Compte
                listeImmos.Add(nouvelleImmo)
            Next
            resultat.LPriremex = listeImmos
        End If

        Dim plan, nouveauPlan As Champs_IMMO_PLAN
        If ListeAExporter = "immoplan" Then
            ' Like the immo loop, each item passing the iChamps_IMMO_PLAN filter must also be a
            ' Champs_IMMO_PLAN for the loop variable assignment to succeed.
            For Each plan In liste.OfType(Of iChamps_IMMO_PLAN)()
                If FilePriremex <> "" Then
                    ' The plan line is built in two statements. This one holds thirteen fields,
                    ' with the seventh left empty, and has no line end.
                    ligne = plan.LinéaireT & ";" & plan.NonAmortissable & ";" & plan.DegressifT & ";" & plan.Type_champ & ";" & plan.Ref_Type_Plan & ";" & plan.Type & ";;" & plan.BaseAmorEco & ";" & plan.affDuréePrévue & ";" & plan.affLinéaireT & ";" & plan.affDegressifT & ";" & plan.TauxEco & ";" & plan.TotalAmortiEco
                    ' This appends the last two fields and the CRLF, for fifteen fields in all,
                    ' before the single write below.
                    ligne = ligne & ";" & plan.DateDebutTheorique & ";" & plan.DateFinAmortissement & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "EC" & FilePriremex, ligne, True)
                End If
                ' The copy carries far more fields than the file line, for example DuréePrévue,
                ' Coef and Doteco, so the file is not a complete record of the list.
                nouveauPlan = New Champs_IMMO_PLAN()
                nouveauPlan.Type_champ = plan.Type_champ
                nouveauPlan.Ref_Type_Plan = plan.Ref_Type_Plan
                nouveauPlan.Type = plan.Type
                nouveauPlan.BaseAmorEco = plan.BaseAmorEco
                nouveauPlan.affDuréePrévue = plan.affDuréePrévue
                nouveauPlan.affLinéaireT = plan.affLinéaireT
                nouveauPlan.affDegressifT = plan.affDegressifT
                nouveauPlan.LinéaireT = plan.LinéaireT
                nouveauPlan.DegressifT = plan.DegressifT
                nouveauPlan.NonAmortissable = plan.NonAmortissable
                nouveauPlan.DuréePrévue = plan.DuréePrévue
                nouveauPlan.TauxEco = plan.TauxEco
                nouveauPlan.DateDebutTheorique = plan.DateDebutTheorique
                nouveauPlan.DateFinAmortissement = plan.DateFinAmortissement
                nouveauPlan.DureeAmorEco = plan.DureeAmorEco
                nouveauPlan.TauxDegEco = plan.TauxDegEco
                nouveauPlan.Doteco = plan.Doteco
                nouveauPlan.AmEco = plan.AmEco
                nouveauPlan.TotalAmortiEco = plan.TotalAmortiEco
                nouveauPlan.TotalAmortiEcoDero = plan.TotalAmortiEcoDero
                nouveauPlan.ValResiduelleEco = plan.ValResiduelleEco
                nouveauPlan.ValResiduelleEcoDero = plan.ValResiduelleEcoDero
                nouveauPlan.soldeDeprec = plan.soldeDeprec
                nouveauPlan.DateDebutAmortissement = plan.DateDebutAmortissement
                nouveauPlan.EstCalcule = plan.EstCalcule
                nouveauPlan.EstVerrouille = plan.EstVerrouille
                nouveauPlan.DateFinCalcul = plan.DateFinCalcul
                nouveauPlan.Coef = plan.Coef
                ' Plans go into listeImmos, the list immo and attribut also use; only one of those
                ' branches runs per call, so the list holds a single kind.
                listeImmos.Add(nouveauPlan)
            Next
            resultat.LPriremex = listeImmos
        End If

        If ListeAExporter = "attribut" Then
            ' The loop variable is the class champs_IMMO_ATTRIBUTS while the filter is the
            ' interface, so each item must be that class or the loop throws InvalidCastException.
            For Each attribut As champs_IMMO_ATTRIBUTS In liste.OfType(Of ichamps_IMMO_ATTRIBUTS)()
                If FilePriremex <> "" Then
                    ' An attribut line is
                    ' Type_champ;Ref_Type_Plan;Id_Immo;;Nom;Compte;ValeurEntree;DateEntree;Fournisseur
                    ' with an empty fourth column.
                    ligne = attribut.Type_champ & ";" & attribut.Ref_Type_Plan & ";" & attribut.Id_Immo & ";;" & attribut.Nom & ";" & attribut.Compte & ";" & attribut.ValeurEntree & ";" & attribut.DateEntree & ";" & attribut.Fournisseur & vbCrLf
                    My.Computer.FileSystem.WriteAllText(Path & "EC" & FilePriremex, ligne, True)
                End If
                Dim nouvelAttribut As champs_IMMO_ATTRIBUTS = New champs_IMMO_ATTRIBUTS()
                nouvelAttribut.Type_champ = attribut.Type_champ
                nouvelAttribut.Ref_Type_Plan = attribut.Ref_Type_Plan
                nouvelAttribut.Type_Plan = attribut.Type_Plan
                nouvelAttribut.Id_Immo = attribut.Id_Immo
                nouvelAttribut.Nom = attribut.Nom
                nouvelAttribut.Compte = attribut.Compte
                nouvelAttribut.ValeurEntree = attribut.ValeurEntree
                nouvelAttribut.DateEntree = attribut.DateEntree
                nouvelAttribut.Fournisseur = attribut.Fournisseur
                nouvelAttribut.Origine = attribut.Origine
                nouvelAttribut.codeRgpt = attribut.codeRgpt
                nouvelAttribut.Section = attribut.Section
                nouvelAttribut.DateMiseEnService = attribut.DateMiseEnService
                nouvelAttribut.totalComposants = attribut.totalComposants
                nouvelAttribut.TVA = attribut.TVA
                nouvelAttribut.ValeurTTC = attribut.ValeurTTC
                nouvelAttribut.ValeurReevaluee = attribut.ValeurReevaluee
                nouvelAttribut.MtTaxeProf = attribut.MtTaxeProf
                nouvelAttribut.ugt = attribut.ugt
                nouvelAttribut.affValeurRevente = attribut.affValeurRevente
                nouvelAttribut.gestionValeurRevente = attribut.gestionValeurRevente
                nouvelAttribut.EstCalcule = attribut.EstCalcule
                nouvelAttribut.EstVerrouille = attribut.EstVerrouille
                nouvelAttribut.Sortie = attribut.Sortie
                nouvelAttribut.DateSortie = attribut.DateSortie
                nouvelAttribut.TypeSortie = attribut.TypeSortie
                nouvelAttribut.ValeurCession = attribut.ValeurCession
                nouvelAttribut.estCopieComposant = attribut.estCopieComposant
                nouvelAttribut.Etab = attribut.Etab
                nouvelAttribut.Immo_chapeau = attribut.Immo_chapeau
                nouvelAttribut.Immo_numero = attribut.Immo_numero
                nouvelAttribut.Immo_ref_regroupement = attribut.Immo_ref_regroupement
                listeImmos.Add(nouvelAttribut)
            Next
            resultat.LPriremex = listeImmos
        End If
        ' Count bounds the GetNext accessors.
        If resultat.LPriremex IsNot Nothing Then resultat.Count = resultat.LPriremex.Count
        Return resultat
    End Function

    ''' <summary>
    ''' Builds one Champs_DP for each dp file found under IPL, including files that could not be
    ''' parsed. Path here is System.IO.Path, not the string parameter of ExportFileOrListePriremex.
    ''' Index keeps its default of 0.
    ''' </summary>
    Public Shared Function TraitementDP(ByVal IPL As String) As ExportArray
        Dim octets As Byte()
        Dim hexa As String = String.Empty
        Dim dp As Champs_DP
        Dim resultat As ExportArray = New ExportArray()
        Dim liste As ArrayList = New ArrayList()
        ' GetFiles with SearchAllSubDirectories lists files in IPL and every folder below it; a
        ' missing IPL folder raises DirectoryNotFoundException before any item is built.
        For Each fichier As String In My.Computer.FileSystem.GetFiles(IPL, FileIO.SearchOption.SearchAllSubDirectories)
            ' Only the lowered file name is compared, so dp, DP and Dp match, while names such as
            ' dp.txt or dp.bak do not.
            If Path.GetFileName(fichier).ToLower() = "dp" Then
                dp = New Champs_DP()
                ' The whole file is read into memory at once.
                octets = My.Computer.FileSystem.ReadAllBytes(Path.GetFullPath(fichier))
                ' BitConverter gives two uppercase hex digits per byte joined by dashes; bytes 0A
                ' and 1F give "0A-1F", which the Replace turns into "0A1F" for Analyse_DP.
                hexa = BitConverter.ToString(octets)
                hexa = hexa.Replace("-", "")
                Dim morceaux As Object
                Try
                    ' On success, the object from Analyse_DP replaces the empty one built above.
                    ' On any exception the empty one is kept and marked, so an unreadable file
                    ' still yields one entry in the list.
                    dp = Analyse_DP(hexa, Path.GetFullPath(fichier).ToString())
                Catch ex As Exception
                    dp.CodeQuadra = "ERREUR"
                    dp.RaisonSociale = "DP illisible en Erreur"
                End Try
                ' morceaux is declared Object, so its length below is resolved by late binding at
                ' run time on the string array Split returns.
                morceaux = Split(Path.GetFullPath(fichier).ToString(), Path.DirectorySeparatorChar)
                ' The folder two levels above the dp file names the client record; the path is
                ' split on the machine's separator. For C:\base\ABC123\sub\dp the split gives five
                ' parts, and index 5 - 3 = 2 picks ABC123. A dp file fewer than two folders below the
                ' drive root gives a negative index and throws. After a parse error CodeDossier is
                ' Nothing, which compares equal to "" here, so it still gets the folder name.
                If dp.CodeDossier = "" Then dp.CodeDossier = morceaux(morceaux.length - 3)
                If dp.CodeDossier <> morceaux(morceaux.length - 3) Then dp.CodeDossier = morceaux(morceaux.length - 3) & ":" & dp.CodeDossier
                liste.Add(dp)
            End If
        Next
        resultat.LPriremex = liste
        ' Count is set here without a check, because liste starts as an empty ArrayList and is
        ' never Nothing, so an empty tree gives Count 0.
        resultat.Count = liste.Count
        Return resultat
    End Function

    ''' <summary>
    ''' Appends to the caller's list an Etiquette holding the account and its displayed label;
    ''' Etiquette items are the type the collectif export keeps through OfType.
    ''' </summary>
    Public Shared Function AddEtiquetteCol(ByVal compte As String, ByVal etiquette As String, ByVal Liste_Col As ArrayList) As Object
        Dim etiq As Etiquette = New Etiquette()
        etiq.NumeroCompte = compte
        etiq.NumeroAffiche = etiquette
        Liste_Col.Add(etiq)
    End Function

    ''' <summary>
    ''' Cursor over LPriremex, read through iExportArray. GetItem returns the item at Index. GetNext
    ''' first moves Index on, then returns Nothing past the end. Items are cast to the requested
    ''' interface on return, so the accessor used must match the kind the list was built for.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class ExportArray
        Implements iExportArray
        ''' <summary>
        ''' Count is the bound GetNext tests, separate from LPriremex.Count. Adding or removing
        ''' items after the builders set it leaves the two out of step.
        ''' </summary>
        Public Count As Integer
        Public Item
        ''' <summary>
        ''' The list holds only one kind of item per export, and that kind decides which accessor
        ''' pair may read it.
        ''' </summary>
        Public LPriremex As ArrayList
        ''' <summary>
        ''' Index is the position of the current item. It starts at 0, GetNext moves it forward, and
        ''' SetIndex moves it to any value.
        ''' </summary>
        Public Index As Integer


        ''' <summary>
        ''' This reads the live size of the list, while the GetNext accessors compare against the
        ''' stored Count field.
        ''' </summary>
        Public Function GetCount() As Integer Implements iExportArray.GetCount

            ' Throws when LPriremex is Nothing, which happens for an unrecognised export kind.
            Return LPriremex.Count
        End Function
        Public Function SetIndex(ByVal Ind As Integer) As Integer Implements iExportArray.SetIndex
            ' There is no bounds check; a later GetItem call throws if Ind lies outside LPriremex.
            Index = Ind
            ' Returns the index just stored, so the caller gets back exactly Ind.
            Return Me.Index
        End Function
#Region "DP"
        Public Function GetItemDP() As iChamps_DP Implements iExportArray.GetItemDP
            ' LPriremex returns Object, and the assignment to the interface return type casts at
            ' run time. A wrong item kind raises InvalidCastException, and an Index outside the
            ' list raises ArgumentOutOfRangeException.
            GetItemDP = LPriremex(Index)
        End Function

        Public Function GetNextDP() As iChamps_DP Implements iExportArray.GetNextDP
            ' The bound is the field Count, which ExportFileOrListePriremex and TraitementDP set to
            ' the size of LPriremex. Past it every GetNext call returns Nothing while Index still
            ' advances.
            Index = Index + 1
            GetNextDP = Nothing
            ' With Count 3 and Index 0, successive calls return items 1 and 2, then Nothing with
            ' Index at 3, and Nothing again on each call after that.
            If Index < Count Then
                GetNextDP = LPriremex(Index)
            End If
        End Function
#End Region
#Region "EXPORT COMPTA"
        ''' <summary>
        ''' Reads items from an ecriture export, whose items are Champs_ecritures, as that
        ''' interface.
        ''' </summary>
        Public Function GetItemecriture() As iChamps_ecritures Implements iExportArray.GetItemecriture
            GetItemecriture = LPriremex(Index)
        End Function

        Public Function GetNextecriture() As iChamps_ecritures Implements iExportArray.GetNextecriture
            ' Works the same way as GetNextDP: it moves Index first, then returns Nothing once
            ' Index reaches Count.
            Index = Index + 1
            GetNextecriture = Nothing
            If Index < Count Then
                GetNextecriture = LPriremex(Index)
            End If
        End Function

        Public Function GetItemjournal() As iChamps_journal Implements iExportArray.GetItemjournal
            ' Reads items from a journal export, whose items are Champs_journal copies.
            GetItemjournal = LPriremex(Index)
        End Function

        Public Function GetNextjoural() As iChamps_journal Implements iExportArray.GetNextjoural
            ' Moves Index before the bound test, so a walk that starts with GetItemjournal and
            ' then loops on this reaches every journal exactly once.
            Index = Index + 1
            GetNextjoural = Nothing
            If Index < Count Then
                GetNextjoural = LPriremex(Index)
            End If
        End Function
        Public Function GetItemplc() As iChamps_plan_comptable Implements iExportArray.GetItemplc
            ' Compte and collectif exports both store Champs_plan_comptable objects; this accessor
            ' reads them through iChamps_plan_comptable.
            GetItemplc = LPriremex(Index)
        End Function

        Public Function GetNextplc() As iChamps_plan_comptable Implements iExportArray.GetNextPlc
            ' Past Count this returns Nothing, which ends a loop over accounts even though Index
            ' keeps moving.
            Index = Index + 1
            GetNextplc = Nothing
            If Index < Count Then
                GetNextplc = LPriremex(Index)
            End If
        End Function
        Public Function GetItemparam() As iChamps_parametrage_compta Implements iExportArray.GetItemparam
            ' Reads items from a param export, whose items are Champs_parametrage_compta copies.
            GetItemparam = LPriremex(Index)
        End Function

        Public Function GetNextparam() As iChamps_parametrage_compta Implements iExportArray.GetNextparam
            ' Moves Index before the bound test, so a call made while Index is 0 returns item 1.
            Index = Index + 1
            GetNextparam = Nothing
            If Index < Count Then
                GetNextparam = LPriremex(Index)
            End If
        End Function
        Public Function GetItemcol() As iEtiquette Implements iExportArray.GetItemcol
            ' The collectif branch of ExportFileOrListePriremex stores Champs_plan_comptable
            ' objects, not Etiquette, so the item handed here must implement iEtiquette for the
            ' cast to succeed.
            GetItemcol = LPriremex(Index)
        End Function

        Public Function GetNextcol() As iEtiquette Implements iExportArray.GetNextCol
            ' Moves Index before the bound test, so a call made while Index is 0 returns item 1.
            Index = Index + 1
            GetNextcol = Nothing
            If Index < Count Then
                GetNextcol = LPriremex(Index)
            End If
        End Function

#End Region
#Region "EXPORT  Immo"
        Public Function GetItemPlan() As iChamps_IMMO_PLAN Implements iExportArray.GetItemPlan
            ' LPriremex.Item(Index) is the same indexer the other accessors reach through
            ' LPriremex(Index); items here come from an immoplan export.
            GetItemPlan = LPriremex.Item(Index)
        End Function
        Public Function GetNextPlan() As iChamps_IMMO_PLAN Implements iExportArray.GetNextPlan
            ' Past Count this returns Nothing, which ends a loop over plans while Index keeps
            ' moving.
            Index = Index + 1
            GetNextPlan = Nothing
            If Index < Count Then
                GetNextPlan = LPriremex(Index)
            End If

        End Function
        Public Function GetItemImmo() As iChamps_IMMO Implements iExportArray.GetItemImmo
            ' Items from an immo export are Champs_IMMO copies, read here through iChamps_IMMO.
            GetItemImmo = LPriremex(Index)
        End Function
        Public Function GetNextImmo() As iChamps_IMMO Implements iExportArray.GetNextImmo
            ' Moves Index before the bound test, so a call made while Index is 0 returns item 1.
            Index = Index + 1
            GetNextImmo = Nothing

            If Index < Count Then
                GetNextImmo = LPriremex(Index)
            End If

        End Function
        Public Function GetItemAttibut() As ichamps_IMMO_ATTRIBUTS Implements iExportArray.GetItemAttibut
            ' Items from an attribut export are champs_IMMO_ATTRIBUTS copies, read here through
            ' the matching interface.
            GetItemAttibut = LPriremex(Index)
        End Function
        Public Function GetNextAttibut() As ichamps_IMMO_ATTRIBUTS Implements iExportArray.GetNextAttibut

            ' Moves Index before the bound test, so a call made while Index is 0 returns item 1.
            Index = Index + 1
            GetNextAttibut = Nothing

            If Index < Count Then
                GetNextAttibut = LPriremex(Index)
            End If
        End Function
        Public Function GetItemRefPC() As ichamps_IMMO_REF_PC Implements iExportArray.GetItemRefPC
            ' Casts the current item to ichamps_IMMO_REF_PC, so the list must hold items
            ' implementing that interface.
            GetItemRefPC = LPriremex(Index)
        End Function
        Public Function GetNextRefPC() As ichamps_IMMO_REF_PC Implements iExportArray.GetNextRefPC
            ' Moves Index before the bound test, so a call made while Index is 0 returns item 1.
            Index = Index + 1
            GetNextRefPC = Nothing
            If Index < Count Then
                GetNextRefPC = LPriremex(Index)
            End If

        End Function
#End Region



    End Class
    <AttributeUsage(AttributeTargets.Class)> _
    Partial Public Class Champs_DP
        Implements iChamps_DP

        ''' <summary>
        ''' These public string fields are filled by Analyse_DP. After a parse error only
        ''' CodeQuadra, RaisonSociale and CodeDossier are set, and every other field stays Nothing.
        ''' </summary>
        Public Numadhesaga As String
        Public Nomaga As String
        Public Adresaga1 As String
        Public Adresaga2 As String
        Public cpaga As String
        Public villeaga As String
        Public elaga As String
        Public faxaga As String
        Public numagremaga As String
        Public siretaga As String
        Public adhesaga As String
        ''' <summary>
        ''' Holds "ERREUR" when TraitementDP could not parse the file.
        ''' </summary>
        Public CodeQuadra As String
        Public Activite As String
        Public Adr1Greffe As String
        Public Adr2Greffe As String
        Public AdrCaisCadres As String
        Public AdrCaisRetCompNonC As String
        Public AdrCdi1 As String
        Public AdrCdi2 As String
        Public Adresse1 As String
        Public Adresse2 As String
        Public Adresse3 As String
        Public AdresseAssedic As String
        Public AdresseSiegeSocial As String
        Public AdresseUrssaf As String
        Public adressPrincipalEtablisst As String
        Public AdrPrevCadres As String
        Public AdrRec1 As String
        Public AdrRec2 As String
        Public Ape As String
        Public Assedic As String
        Public AssedicCh As String
        Public BaseTVA As String
        Public bureaudistribCP As String
        Public bureaudistribVille As String
        Public capital As String
        Public capitalEuros As String
        Public CleRecette As String
        Public CodeActivite As String
        Public CodeComptable As String
        ''' <summary>
        ''' TraitementDP fills this with the client folder name when it is empty, or prefixes that
        ''' name with a colon when the parsed value differs.
        ''' </summary>
        Public CodeDossier As String
        Public CodeInseeCommune As String
        Public CodeOptionTDS As String
        Public CodePostal As String
        Public codeRecup As String
        Public CPCdi As String
        Public CPGreffe As String
        Public CPRec As String
        Public DateDeCreation As String
        Public dateEntreeClient As String
        Public dteCloture As String
        Public Email As String
        Public EmpCaisCadres As String
        Public EmpCotRetCompNonC As String
        Public EmpMedTrav As String
        Public EmpPrevCadres As String
        Public expertComptableSignataireAvecNom As String
        Public Fax As String
        Public formeJuridique As String
        Public Greffe As String
        Public Insp As String
        Public MissionsEntiteDeFacturation As String
        Public MissionsForfait As String
        Public MissionsGroupeDeFacturation As String
        Public MissionsTP As String
        Public mm As String
        Public nbTitres As String
        Public Ndoss As String
        Public nomDossier As String
        Public nomEtablissement As String
        Public NumCDI As String
        Public NumeroRCS As String
        Public Rcs As String
        Public NumRecette As String
        Public NumTVAIntra As String
        Public NuméroFrp As String
        ''' <summary>
        ''' Holds "DP illisible en Erreur" for a file that failed to parse, next to CodeQuadra
        ''' "ERREUR".
        ''' </summary>
        Public RaisonSociale As String
        Public RegimeFiscal As String
        Public RepresentantLegal As String
        Public responsableDossier As String
        Public ResponsableDossierM As String
        Public responsableDossierAvecNom As String
        Public ResponsableEntreprise As String
        Public RespPaye As String
        Public RetraiteCh As String
        Public RegimeTVA As String
        Public sGuid As String
        Public Siren As String
        Public Siret As String
        Public Specifique_au_SA As String
        Public Specifique_aux_SARL_SNC As String
        Public Specifique_SARL_SNC As String
        Public StatutFiscal As String
        Public TelCdi As String
        Public Telephone As String
        Public TelMedTrav As String
        Public TelPrevCadres As String
        Public TelUrssaf As String
        Public TypeEmployeur As String
        Public TelCaisCadres As String
        Public TelEmpCotRetCompNonC As String
        Public Urssaf As String
        Public UrssafCh As String
        Public ValNomTitresEuro As String
        Public Ville As String
        Public VilleCdi As String
        Public VilleGreffe As String
        Public VilleRec As String
        Public VilleUrssaf As String
        Public AdresseBanqueDossier As String
        Public CGA As String
        Public CodMedTrav As String
        Public CPCGA As String
        Public EmpCaisPrevNonC As String
        Public FaxCGA As String
        Public NomBanqueDossier As String
        Public siretCGA As String
        Public TelAssedic As String
        Public telCGA As String
        Public Telephone2 As String
        Public TelRec As String
        Public VilleCGA As String
        Public OrgAlloc As String
        Public Adralloc As String
        Public telalloc As String
        Public adrmedtrav As String
        Public adrcaisprevnonc As String
        Public DateAdhesion As String
        Public DateRadiationAGA As String
        Public DateRadiationCGA As String
        Public NCentre As String
        Public NomDuCentre As String
        Public AdrC1 As String
        Public TelAGA As String

        ''' <summary>
        ''' Each getter returns its field as stored, with no conversion, so a field that was never
        ''' set comes back as Nothing.
        ''' </summary>
        Public Function GetTelAGA() As String Implements iChamps_DP.GetTelAGA

            Return Me.TelAGA
        End Function

        Public Function GetDateAdhesion() As String Implements iChamps_DP.GetDateAdhesion

            Return Me.DateAdhesion
        End Function

        Public Function GetDateRadiationAGA() As String Implements iChamps_DP.GetDateRadiationAGA

            Return Me.DateRadiationAGA
        End Function

        Public Function GetDateRadiationCGA() As String Implements iChamps_DP.GetDateRadiationCGA

            Return Me.DateRadiationCGA
        End Function

        Public Function GetNCentre() As String Implements iChamps_DP.GetNCentre

            Return Me.NCentre
        End Function

        Public Function GetNomDuCentre() As String Implements iChamps_DP.GetNomDuCentre

            Return Me.NomDuCentre
        End Function

        Public Function GetAdrC1() As String Implements iChamps_DP.GetAdrC1

            Return Me.AdrC1
        End Function
        Public Function GetNumadhesaga() As String Implements iChamps_DP.GetNumadhesaga

            Return Me.Numadhesaga
        End Function

        Public Function GetNomaga() As String Implements iChamps_DP.GetNomaga

            Return Me.Nomaga
        End Function

        Public Function Getadresaga1() As String Implements iChamps_DP.Getadresaga1

            Return Me.Adresaga1
        End Function

        Public Function Getadresaga2() As String Implements iChamps_DP.Getadresaga2

            Return Me.Adresaga2
        End Function
    End Class

  
End Class
