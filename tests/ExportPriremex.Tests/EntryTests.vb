Imports System.IO

Public Class EntryTests
    ''' <summary>
    ''' The trailing separator lets the tests build paths by plain concatenation.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "priremex-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    <Fact>
    Public Sub The_COM_class_reads_exports_and_walks_the_client_records()
        SampleFiles.Compta().Save(dossier & "compta")
        SampleFiles.Dp("CLIENT1", "Boulangerie Martin").Save(Path.Combine(dossier, "clients", "CLIENT1", "dossier", "dp"))
        ' These calls go through the COM-visible interface rather than the ExportPRIREMEX module
        ' directly.
        Dim client As ExportPRIREMEXInterop.iExportPRIREMEXInterop = New ExportPRIREMEXInterop.ExportPRIREMEXInterop2()

        Assert.Equal(10, client.AnalyseCompta(dossier & "compta").Count)
        ' With kind compte and name X.txt, the chart lines go to PCX.txt. The returned array
        ' starts on the first account, so GetNextplc yields the second one, 707000.
        Dim comptes = client.ExportFileOrListePriremex(dossier & "compta", dossier, "X.txt", "compte")
        Assert.Equal("707000", comptes.GetNextplc().GetNumeroCompte())
        Assert.Equal(3, File.ReadAllLines(dossier & "PCX.txt").Length)
        ' Folder CLIENT1 holds a dp whose code is also CLIENT1, and the bare code comes back.
        Assert.Equal("CLIENT1", client.TraitementDospermanent(dossier & "clients").GetItemDP().GetCodeDossier())
    End Sub

    <Fact>
    Public Async Function The_bridge_returns_results_or_its_error_strings() As Task
        SampleFiles.Compta().Save(dossier & "compta")
        SampleFiles.Dp("CLI002", "Garage Durand").Save(Path.Combine(dossier, "clients", "CLIENT2", "dossier", "dp"))
        Dim pont As New PontPRIREMEX.ExtractFonction()
        ' These are the keys the bridge reads for an export. Removing listeToExport later makes
        ' the same call fail.
        Dim entree As New Dictionary(Of String, Object) From {{"ipl", dossier & "compta"}, {"path", dossier}, {"filePriremex", "Y.txt"}, {"listeToExport", "journal"}}

        Dim liste As ArrayList = Await pont.AnalyseCompta(dossier & "compta")
        Dim journaux As ExportPRIREMEX.ExportArray = Await pont.ExportFileOrListePriremex(entree)
        Dim dossiers As ExportPRIREMEX.ExportArray = Await pont.TraitementDP(dossier & "clients")

        Assert.Equal(10, liste.Count)
        Assert.Equal("BQ", journaux.GetNextjoural().GetCode_journal())
        ' Folder CLIENT2 and code CLI002 differ, so the item carries both, folder first, joined by
        ' a colon.
        Assert.Equal("CLIENT2:CLI002", dossiers.GetItemDP().GetCodeDossier())
        ' Failures come back as strings through the same Task rather than as exceptions.
        ' TraitementDP's message capitalises Input, unlike the other two.
        Assert.Equal("Erreur dans AnalyseCompta : Invalid input!", Await pont.AnalyseCompta(Nothing))
        entree.Remove("listeToExport")
        Assert.Equal("Erreur dans Export File : Invalid input!", Await pont.ExportFileOrListePriremex(entree))
        Assert.Equal("Erreur dans TraitementDP : Invalid Input!", Await pont.TraitementDP(Nothing))
        ' A missing file also yields an error string; only its prefix is fixed.
        Assert.StartsWith("Erreur dans AnalyseCompta : ", Await pont.AnalyseCompta(dossier & "absent"))
    End Function
End Class
