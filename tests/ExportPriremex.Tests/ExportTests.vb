Imports System.IO

Public Class ExportTests
    ''' <summary>
    ''' A fresh folder per test instance keeps each test's exported files apart.
    ''' </summary>
    Private ReadOnly dossier As String = Path.Combine(Path.GetTempPath(), "priremex-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    Private Function Fichier(nom As String, f As PriremexFile) As String
        f.Save(dossier & nom)
        Return dossier & nom
    End Function

    Private Function Lignes(nom As String) As String()
        Return File.ReadAllLines(dossier & nom)
    End Function

    <Fact>
    Public Sub Each_accounting_kind_is_exported_to_its_file_and_walked_to_its_end()
        Dim compta = Fichier("compta", SampleFiles.Compta())

        ' The returned array starts on its first item. GetNextjoural advances and returns Nothing
        ' once past the last item, which ends the loop.
        Dim r = ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "J.txt", "journal")
        Dim codes As New List(Of String)
        Dim j = r.GetItemjournal()
        While j IsNot Nothing
            codes.Add(j.GetCode_journal() & ";" & j.GetTypejournal())
            j = r.GetNextjoural()
        End While
        Assert.Equal({"VT;VT", "BQ;BQ"}, codes)

        r = ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "P.txt", "param")
        ' The settings export holds exactly one record, so a further step returns Nothing.
        Assert.Equal(1, r.GetCount())
        Assert.Equal("10", r.GetItemparam().GetlongueurCompte())
        Assert.Null(r.GetNextparam())

        r = ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "C.txt", "compte")
        Dim comptes As New List(Of String)
        Dim c = r.GetItemplc()
        While c IsNot Nothing
            comptes.Add(c.GetNumeroCompte() & ";" & c.Getcollectif())
            c = r.GetNextplc()
        End While
        ' Same order and collectif values as the list Analyse_COMPTA returns.
        Assert.Equal({"411DUP;411000", "707000;", "411000;1"}, comptes)
        ' File columns are number, label, sense, then balance, which is not the order of the
        ' list's fields. The balance uses the current culture's format.
        Assert.Equal({"411DUP;Client Dupont;D;" & CStr(1500.25), "707000;Ventes de marchandises;C;" & CStr(3200.5), "411000;Clients;D;0"}, Lignes("PCC.txt"))

        ' The collective labels come back as chart lines: the account, then its collective account.
        r = ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "K.txt", "collectif")
        Assert.Equal(1, r.GetCount())
        ' For this kind, GetLibelle holds the collective account number.
        Assert.Equal("411DUP;411000", r.GetItemplc().GetNumeroCompte() & ";" & r.GetItemplc().GetLibelle())
        Assert.Null(r.GetNextplc())
        Assert.Equal({"411DUP;411000"}, Lignes("PCK.txt"))

        r = ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "E.txt", "ecriture")
        Assert.Equal(3, r.GetCount())
        ' SetIndex moves the cursor. At 2, the last of three, GetItem gives R001 and GetNext
        ' returns Nothing. From 0, GetNext gives the second entry.
        r.SetIndex(2)
        Assert.Equal("R001", r.GetItemecriture().GetNumero_piece())
        Assert.Null(r.GetNextecriture())
        r.SetIndex(0)
        Assert.Equal("707000", r.GetNextecriture().Getnumero_compte())
        Dim mars = New Date(2024, 3, 15).ToString("d")
        ' The piece number sits in the tenth column, the fourth column is empty, and the line ends
        ' with E.
        Assert.Equal("VT;" & mars & ";411DUP;;Facture Dupont;Mars;1200;D;AA;F001;E", Lignes("ECE.txt")(0))
        Assert.Equal(3, Lignes("ECE.txt").Length)
    End Sub

    <Fact>
    Public Sub Exporting_again_into_the_same_folder_replaces_the_files()
        Dim compta = Fichier("compta", SampleFiles.Compta())

        ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "X.txt", "ecriture")
        Dim premier = Lignes("ECX.txt")
        ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "X.txt", "compte")
        ExportPRIREMEX.ExportFileOrListePriremex(compta, dossier, "X.txt", "ecriture")

        ' ECX.txt is rewritten rather than appended to, and the PCX.txt written by the second call
        ' is gone after the third.
        Assert.Equal(premier, Lignes("ECX.txt"))
        Assert.False(File.Exists(dossier & "PCX.txt"))
    End Sub

    <Fact>
    Public Sub An_unknown_kind_leaves_the_list_Nothing()
        ' comptes is not a recognised kind (compte is), so no list is built.
        Dim r = ExportPRIREMEX.ExportFileOrListePriremex(Fichier("compta", SampleFiles.Compta()), dossier, "", "comptes")

        Assert.Null(r.LPriremex)
        Assert.Throws(Of NullReferenceException)(Function() r.GetCount())
    End Sub
End Class
