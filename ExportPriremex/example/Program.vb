''' <summary>
''' The library's example, doing a COM client's part: it creates ExportPRIREMEXInterop2 and uses
''' it through iExportPRIREMEXInterop on the paths it is given, printing what comes back.
''' Usage: Example accounting-file [assets-file client-folder output-folder]
''' </summary>
Module Program
    ''' <summary>
    ''' Main returns 2 when the argument count is neither one nor four, 1 when the accounting file
    ''' gives back Nothing, and 0 otherwise. Each stage below runs only after the one before it
    ''' succeeds.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 1 AndAlso args.Length <> 4 Then
            Console.Error.WriteLine("Usage: Example accounting-file [assets-file client-folder output-folder]")
            Return 2
        End If
        Dim client As ExportPRIREMEXInterop.iExportPRIREMEXInterop = New ExportPRIREMEXInterop.ExportPRIREMEXInterop2()

        Console.WriteLine("AnalyseCompta " & args(0))
        Dim liste = client.AnalyseCompta(args(0))
        ' A Nothing list is taken to mean the file could not be read as an accounting export, so
        ' no later stage runs.
        If liste Is Nothing Then
            Console.WriteLine("  nothing came back: not an accounting export file")
            Return 1
        End If
        For Each item In liste
            Console.WriteLine("  " & Decrire(item))
        Next
        ' With a single argument the run ends here, so the assets file, client folder and output
        ' folder are only touched when all four are given.
        If args.Length = 1 Then Return 0

        ' The output path is made absolute and always ends with a directory separator before it is
        ' created and passed to each export.
        Dim sortie = IO.Path.GetFullPath(args(3)) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(sortie)
        ' The kinds are exported in this order. Kinds starting with "immo" (both "immo" and
        ' "immoplan") and "attribut" read the assets file, and every other kind reads the
        ' accounting file.
        For Each genre In {"journal", "param", "compte", "collectif", "ecriture", "immo", "immoplan", "attribut"}
            Dim fichier = If(genre.StartsWith("immo") OrElse genre = "attribut", args(1), args(0))
            Dim resultat = client.ExportFileOrListePriremex(fichier, sortie, "_" & genre & ".txt", genre)
            Console.WriteLine("ExportFileOrListePriremex " & genre & ": " & resultat.GetCount() & " item(s)")
            ' Premier gives Nothing for an empty result, so the loop prints nothing. Otherwise
            ' Suivant is called until it returns Nothing.
            Dim item = Premier(resultat, genre)
            While item IsNot Nothing
                Console.WriteLine("  " & Decrire(item))
                item = Suivant(resultat, genre)
            End While
        Next
        ' Every file in the output folder is counted, including any that were there before this
        ' run.
        For Each fichier In IO.Directory.GetFiles(sortie)
            Console.WriteLine("Written " & fichier & ": " & IO.File.ReadAllLines(fichier).Length & " line(s)")
        Next

        Console.WriteLine("TraitementDospermanent " & args(2))
        Dim dossiers = client.TraitementDospermanent(args(2))
        ' GetItemDP is only called when the count is above zero. Otherwise dp starts as Nothing
        ' and the loop is skipped.
        Dim dp = If(dossiers.GetCount() > 0, dossiers.GetItemDP(), Nothing)
        While dp IsNot Nothing
            Console.WriteLine("  " & dp.GetCodeDossier() & " | " & dp.GetRaisonSociale() & " | " & dp.GetVille())
            dp = dossiers.GetNextDP()
        End While

        ' Partners have no COM entry; the library reads them directly.
        For Each associes In IO.Directory.GetFiles(args(2), "associes", IO.SearchOption.AllDirectories)
            Console.WriteLine("Export_Associe " & associes)
            ' Export_Associe is called directly on each file named "associes" found anywhere under
            ' the client folder.
            For Each a As ExportPRIREMEX.Champs_associes In ExportPRIREMEX.Export_Associe(associes)
                Console.WriteLine("  " & a.NumeroDossier & " | " & a.nom & " " & a.prenomP & " | " & a.Adresse1 & " " & a.Ville & " | " & a.nbTitres & " titres")
            Next
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The count is checked before any first-item getter is called. "compte" and "collectif" fall
    ''' to Case Else and both read through GetItemplc.
    ''' </summary>
    Private Function Premier(r As ExportPRIREMEX.iExportArray, genre As String) As Object
        If r.GetCount() = 0 Then Return Nothing
        Select Case genre
            Case "journal" : Return r.GetItemjournal()
            Case "param" : Return r.GetItemparam()
            Case "ecriture" : Return r.GetItemecriture()
            Case "immo" : Return r.GetItemImmo()
            Case "immoplan" : Return r.GetItemPlan()
            Case "attribut" : Return r.GetItemAttibut()
            Case Else : Return r.GetItemplc()
        End Select
    End Function

    ''' <summary>
    ''' The kind-to-getter mapping must match Premier's, since the two walk the same list. Any kind
    ''' not listed, including "compte" and "collectif", uses GetNextplc.
    ''' </summary>
    Private Function Suivant(r As ExportPRIREMEX.iExportArray, genre As String) As Object
        Select Case genre
            Case "journal" : Return r.GetNextjoural()
            Case "param" : Return r.GetNextparam()
            Case "ecriture" : Return r.GetNextecriture()
            Case "immo" : Return r.GetNextImmo()
            Case "immoplan" : Return r.GetNextPlan()
            Case "attribut" : Return r.GetNextAttibut()
            Case Else : Return r.GetNextplc()
        End Select
    End Function

    ''' <summary>
    ''' The TypeOf tests run in order and the first match wins, so an object implementing several of
    ''' these interfaces is described by the earliest one. Any other type falls back to ToString.
    ''' </summary>
    Private Function Decrire(item As Object) As String
        Select Case True
            Case TypeOf item Is ExportPRIREMEX.iChamps_parametrage_compta
                Dim p As ExportPRIREMEX.iChamps_parametrage_compta = item
                Return "settings: account length " & p.GetlongueurCompte() & ", auxiliary length " & p.GetlongueurCompteAuxi()
            Case TypeOf item Is ExportPRIREMEX.iChamps_journal
                Dim j As ExportPRIREMEX.iChamps_journal = item
                Return "journal " & j.GetCode_journal() & " | " & j.GetLibelle() & " | " & j.GetTypejournal() & " | " & j.GetContrepartie()
            Case TypeOf item Is ExportPRIREMEX.iChamps_plan_comptable
                Dim c As ExportPRIREMEX.iChamps_plan_comptable = item
                Return "account " & c.GetNumeroCompte() & " | " & c.GetLibelle() & " | " & c.GetSoldeN_1() & " " & c.GetSensN_1() & " | collectif " & c.Getcollectif()
            Case TypeOf item Is ExportPRIREMEX.Etiquette
                Dim e As ExportPRIREMEX.Etiquette = item
                Return "collective label " & e.NumeroCompte & " -> " & e.NumeroAffiche
            Case TypeOf item Is ExportPRIREMEX.iChamps_ecritures
                Dim e As ExportPRIREMEX.iChamps_ecritures = item
                Return "entry " & e.Getcode_journal() & " | " & e.GetDate_ecriture() & " | " & e.Getnumero_compte() & " | " & e.GetNumero_piece() & " | " &
                    e.GetLibelle() & " | " & e.GetMontant() & " " & e.GetSens() & " | " & e.GetCode_lettrage()
            Case TypeOf item Is ExportPRIREMEX.iChamps_IMMO
                Dim i As ExportPRIREMEX.iChamps_IMMO = item
                Return "asset " & i.GetNumero_Immo() & " | ids " & i.GetListe_id_immo() & " | " & i.GetValeur_Entree() & " | " & i.GetDate_Entree() & " | " & i.GetCompte()
            Case TypeOf item Is ExportPRIREMEX.iChamps_IMMO_PLAN
                Dim p As ExportPRIREMEX.iChamps_IMMO_PLAN = item
                ' Type is read through the concrete Champs_IMMO_PLAN class. An object that
                ' implements the interface but is not of that class makes this CType throw
                ' InvalidCastException.
                Return "plan " & p.GetRef_Type_Plan() & " | " & CType(item, ExportPRIREMEX.Champs_IMMO_PLAN).Type & " | base " & p.GetBaseAmorEco() & " | rate " & p.GetTauxEco() & " | " & p.GetTotalAmortiEco()
            Case TypeOf item Is ExportPRIREMEX.ichamps_IMMO_ATTRIBUTS
                Dim a As ExportPRIREMEX.ichamps_IMMO_ATTRIBUTS = item
                Return "attributes " & a.GetId_Immo() & " | " & a.GetNom() & " | " & a.GetCompte() & " | " & a.GetValeurEntree() & " | " & a.GetFournisseur()
            Case Else
                Return item.ToString()
        End Select
    End Function
End Module
