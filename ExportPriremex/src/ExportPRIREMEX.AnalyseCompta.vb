' Reads a binary accounting export block by block into the shared DataSet dsPriremex, then turns
' its tables into typed objects returned in one ArrayList. Analyse_COMPTA rebuilds dsPriremex with
' one five-column table per block type, checks a 3-byte signature and reads three length-prefixed
' header sections. It then passes each block, chosen by its 4-byte type code, to a handler that
' reads on from the same BinaryReader. Once the file is closed, rows are joined across tables
' through Numero_section and Ref_Sous_Section to build, in order, the account settings, the
' journals, the accounts with their collective links and prior-year balances, the collective
' labels, and the journal entries. Every read is positional, so each step depends on the previous
' one having consumed exactly its bytes.
Imports System.IO

Partial Public Class ExportPRIREMEX

#Region "Module COMPTABILITE"

    ''' <summary>
    ''' Returns one list in this order: the account settings, the journals, the chart of accounts,
    ''' the collective labels (Etiquette), then the journal entries. Returns Nothing on a wrong
    ''' signature, a bad length prefix or an unknown block type.
    ''' </summary>
    Public Shared Function Analyse_COMPTA(ByVal fichier As String) As ArrayList

        ' longueur is inferred as Integer from the literal 0; it receives each length only after
        ' longueur_lue, a Long, has passed the range check.
        Dim longueur = 0
        Dim longueur_lue As Long
        Dim champs As String
        Dim champs_enrg As String

        Dim str_num, section_precedente As String
        Dim CR As DataTable
        Dim ligcr As DataRow
        Dim T_collectif As New ArrayList

        ' A new DataSet is created on every call, so tables left by a previous file are dropped;
        ' the table names below are later looked up by exact string, both with the bang operator
        ' and with Tables(...).
        dsPriremex = New DataSet
        CR = New DataTable
        ' Every table has the same five columns, and later code reads them by index: 0
        ' Numero_section, 1 Type_section, 2 Nom_champ, 3 VALEUR_CHAMP, 4 Ref_Sous_Section. Each
        ' name is T followed by the eight-digit type code tested in the Select Case below.
        CR.TableName = "T0000000D"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000000E"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001A"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001B"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001C"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001D"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001E"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001F"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000020"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        CR = New DataTable
        CR.TableName = "T00000017"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000016"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        CR = New DataTable
        CR.TableName = "T0000002E"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000018"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000026"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000028"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000034"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000023"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        CR = New DataTable
        CR.TableName = "T00000039"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T00000038"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        CR = New DataTable
        CR.TableName = "T00000025"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        '///Creation des recherches temporaires
        CR = New DataTable
        ' T0000001A_1 receives the merged, de-duplicated rows of T0000001A and T0000001B built
        ' after the read loop, and it is the source of the chart of accounts.
        CR.TableName = "T0000001A_1"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)
        CR = New DataTable
        CR.TableName = "T0000001B_1"
        CR.Columns.Add("Numero_section")
        CR.Columns.Add("Type_section")
        CR.Columns.Add("Nom_champ")
        CR.Columns.Add("VALEUR_CHAMP")
        CR.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(CR)

        Dim fs_compt As FileStream
        Dim br_compt As BinaryReader
        ' File.Open sits outside the Try, so if it fails no stream exists and the exception
        ' reaches the caller; once it succeeds, the Finally closes the stream on every exit,
        ' including each early Exit Function.
        fs_compt = File.Open(fichier, FileMode.Open, FileAccess.Read)
        Try
            fs_compt.Seek(0, SeekOrigin.Begin)
            br_compt = New BinaryReader(fs_compt)


            ' BitConverter.ToString renders bytes as uppercase hex pairs joined by dashes;
            ' removing the dashes gives a plain hex string. This string is compared to a fixed
            ' value, and the same pattern turns every later 4-byte field into an eight-character
            ' string.
            Dim Struct = BitConverter.ToString(br_compt.ReadBytes(3))
            Struct = Replace(Struct, "-", "")
            ' Leaving here returns Nothing, since no return value has been assigned.
            If Struct <> "233320" Then
                Exit Function
            End If
            'FileHeader
            Struct = BitConverter.ToString(br_compt.ReadBytes(4))
            Struct = Replace(Struct, "-", "")
            ' The hex string follows file order, so the length is big-endian on any machine: bytes
            ' 00 00 01 2C give "0000012C", and CLng("&H0000012C") = 300.
            longueur_lue = CLng("&H" & Struct)
            ' The length must not exceed the bytes left after the prefix; otherwise ReadBytes
            ' would return a short array and every later read would be misaligned. Failing the
            ' check returns Nothing.
            If longueur_lue < 0 OrElse longueur_lue > fs_compt.Length - fs_compt.Position Then
                Exit Function
            End If
            longueur = longueur_lue
            Struct = BitConverter.ToString(br_compt.ReadBytes(longueur))
            Struct = Replace(Struct, "-", "")
            champs = hex2xor(Struct)
            'definitions
            Struct = BitConverter.ToString(br_compt.ReadBytes(4))
            ' These four bytes are read only to move past them; together with the 12 bytes below,
            ' 16 bytes separate the first header section from the next length prefix.
            Struct = Replace(Struct, "-", "")
            'Vient la clé de cryptage de la structure
            br_compt.ReadBytes(12)
            'Lecture du nom de la structure
            Struct = BitConverter.ToString(br_compt.ReadBytes(4))
            Struct = Replace(Struct, "-", "")
            longueur_lue = CLng("&H" & Struct)
            If longueur_lue < 0 OrElse longueur_lue > fs_compt.Length - fs_compt.Position Then
                Exit Function
            End If
            longueur = longueur_lue
            Struct = BitConverter.ToString(br_compt.ReadBytes(longueur))
            Struct = Replace(Struct, "-", "")
            champs = hex2xor(Struct)
            ' A third length-prefixed section follows the name; after it, the loop below starts
            ' reading block headers.
            Struct = BitConverter.ToString(br_compt.ReadBytes(4))
            Struct = Replace(Struct, "-", "")
            longueur_lue = CLng("&H" & Struct)
            If longueur_lue < 0 OrElse longueur_lue > fs_compt.Length - fs_compt.Position Then
                Exit Function
            End If
            longueur = longueur_lue
            Struct = BitConverter.ToString(br_compt.ReadBytes(longueur))
            Struct = Replace(Struct, "-", "")
            champs = hex2xor(Struct)

            ' Each pass reads an 8-byte header, a 4-byte number then a 4-byte type, and relies on
            ' the handler to consume the block's body so that the next pass starts on the next
            ' header. If fewer than 8 bytes remain, ReadBytes returns a short array, the type
            ' string is shorter than eight characters, and Case Else ends with Nothing.
            While fs_compt.Position < fs_compt.Length

                Struct = BitConverter.ToString(br_compt.ReadBytes(4))
                Struct = Replace(Struct, "-", "")
                str_num = Struct

                Struct = BitConverter.ToString(br_compt.ReadBytes(4))
                Struct = Replace(Struct, "-", "")
                champs_enrg = Struct

                ' The type is compared as text, so case matters: BitConverter output is uppercase,
                ' matching literals such as "0000001A". Types 00000032 and 0000003C are accepted
                ' although no table with their name is created above.
                Select Case champs_enrg
                    Case "00000016"
                        traitement_00000016(br_compt, str_num, champs_enrg)
                    Case "0000000E"
                        traitement_0000000E(br_compt, str_num, champs_enrg)
                    Case "00000017"
                        traitement_00000017(br_compt, str_num, champs_enrg)

                    Case "00000018"
                        traitement_00000018(br_compt, str_num, champs_enrg)
                    Case "0000001A"
                        ' Only this handler receives T_collectif; the Etiquette objects found in
                        ' that list are resolved and appended to the result after the loop.
                        traitement_0000001A(br_compt, str_num, champs_enrg, T_collectif)
                    Case "0000001B"
                        traitement_0000001B(br_compt, str_num, champs_enrg)
                    Case "0000001C"
                        traitement_0000001C(br_compt, str_num, champs_enrg)
                    Case "0000001D"
                        traitement_0000001D(br_compt, str_num, champs_enrg)
                    Case "0000001E"
                        traitement_0000001E(br_compt, str_num, champs_enrg)
                    Case "0000001F"
                        traitement_0000001F(br_compt, str_num, champs_enrg)
                    Case "00000020"
                        ImportStandardRecord(br_compt, str_num, champs_enrg)
                    Case "00000026"
                        ReadFieldEntry(br_compt, str_num, champs_enrg)
                    Case "00000028"
                        traitement_00000028(br_compt, str_num, champs_enrg)
                    Case "00000034"
                        ImportExtendedRecord(br_compt, str_num, champs_enrg)
                    Case "00000023"
                        traitement_00000023(br_compt, str_num, champs_enrg)
                    Case "00000039"
                        traitement_00000039(br_compt, str_num, champs_enrg)
                    Case "00000038"
                        AddTaggedValueRow(br_compt, str_num, champs_enrg)
                    Case "00000025"
                        ImportValueListAlternate(br_compt, str_num, champs_enrg)
                    Case "00000032"
                        SkipVariableRecord(br_compt, str_num, champs_enrg)
                    Case "0000000D"
                        traitement_0000000D(br_compt, str_num, champs_enrg)
                    Case "0000002E"
                        traitement_0000002E(br_compt, str_num, champs_enrg)
                    Case "0000003C"
                        traitement_0000003C(br_compt, str_num, champs_enrg)
                    Case Else
                        ' Any unlisted type stops parsing and returns Nothing, because the size of
                        ' an unknown block is not known here and reading on would misalign.
                        Exit Function
                End Select

            End While
        Finally
            fs_compt.Close()
        End Try


        Dim T As DataTable
        Dim DR(), DR_t(), DR_tt() As DataRow
        Dim nbr_ligne As Integer
        Dim arrayList_pcg = New ArrayList
        'parametre compta =17
        'ajout de bloc parametre de comptable
        T = dsPriremex.Tables!T00000017
        ' Select() with no filter returns all rows as an array; GetUpperBound(0) of an empty array
        ' is -1, so each For loop here does not run on an empty table.
        DR = T.Select()
        Dim R As Champs_parametrage_compta

        R = New Champs_parametrage_compta
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            ' Every row overwrites longueurCompte, so the VALEUR_CHAMP of the last row wins; with
            ' no row, the field keeps its default.
            R.longueurCompte = DR(j)(3)
        Next

        ' In T0000002E rows, Nom_champ holds a section number into T0000000E; among that section's
        ' rows, the one named tailleCodeAux supplies longueurCompteAuxi, and the last one found
        ' wins.
        T = dsPriremex.Tables!T0000002E
        DR = T.Select()
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            T = dsPriremex.Tables!T0000000E
            DR_t = T.Select("Numero_section = '" & DR(j)(2) & "'")
            Dim nbr_ligne_t As Integer
            nbr_ligne_t = DR_t.GetUpperBound(0)
            For kk = 0 To nbr_ligne_t
                Select Case DR_t(kk)(2)
                    Case "tailleCodeAux"
                        R.longueurCompteAuxi = DR_t(kk)(3)
                End Select
            Next
        Next
        ' The single settings object is always the first element of the result, whatever the
        ' tables hold.
        arrayList_pcg.Add(R)

        T = dsPriremex.Tables!T0000001C
        DR = T.Select()
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            Dim Rj = New Champs_journal
            Rj.CodeJournal = DR(j)(2)

            ' VALEUR_CHAMP of a journal row is a semicolon list with the label first, the type
            ' second and the counterpart third: "A;B;C" gives Libelle "A", Type "B", Contrepartie
            ' "C". A value with fewer than three parts makes Split(...)(2) throw
            ' IndexOutOfRangeException.
            Rj.Type = Split(DR(j)(3), ";")(1)
            Rj.Libelle = Split(DR(j)(3), ";")(0)
            Rj.Contrepartie = Split(DR(j)(3), ";")(2)
            arrayList_pcg.Add(Rj)
        Next

        ' Only the first row of each run of consecutive rows sharing a Numero_section is copied,
        ' so each section is reduced to one row; rows of the same section separated by another
        ' section would each start a new run.
        T = dsPriremex.Tables!T0000001A
        DR = T.Select()
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            If DR(j)(0) <> section_precedente Then
                section_precedente = DR(j)(0)
                ligcr = dsPriremex.Tables("T0000001A_1").NewRow()
                ligcr("Numero_section") = DR(j)(0)
                ligcr("Type_section") = DR(j)(1)
                ligcr("Nom_champ") = DR(j)(2)
                ligcr("VALEUR_CHAMP") = DR(j)(3)
                ligcr("Ref_Sous_Section") = DR(j)(4)
                dsPriremex.Tables("T0000001A_1").Rows.Add(ligcr)
            End If
        Next
        ' The reset keeps the first T0000001B row from being skipped when its section number
        ' equals the last one seen in T0000001A.
        section_precedente = ""
        T = dsPriremex.Tables!T0000001B
        DR = T.Select()
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            If DR(j)(0) <> section_precedente Then
                section_precedente = DR(j)(0)
                ' T0000001B rows go into the same T0000001A_1 table; their Type_section column is
                ' what later tells them apart.
                ligcr = dsPriremex.Tables("T0000001A_1").NewRow()
                ligcr("Numero_section") = DR(j)(0)
                ligcr("Type_section") = DR(j)(1)
                ligcr("Nom_champ") = DR(j)(2)
                ligcr("VALEUR_CHAMP") = DR(j)(3)
                ligcr("Ref_Sous_Section") = DR(j)(4)
                dsPriremex.Tables("T0000001A_1").Rows.Add(ligcr)
            End If
        Next

        T = dsPriremex.Tables!T0000001A_1
        DR = T.Select()
        ' Each label whose NumeroAffiche equals a merged section number gets that row's account
        ' number, the second part of Nom_champ: a label showing "00000042", matched to a row whose
        ' Nom_champ is "X;411000", becomes "411000". Labels with no match keep their value. This
        ' must run before the chart loop, which copies NumeroAffiche into collectif.
        For Each C As Etiquette In T_collectif.OfType(Of Etiquette)()


            For k = 0 To DR.GetUpperBound(0)
                If C.NumeroAffiche = DR(k)(0) Then
                    C.NumeroAffiche = Split(DR(k)(2), ";")(1)
                    Exit For
                End If
            Next
        Next
        ' DR still holds the merged rows selected above; each becomes one account, with Nom_champ
        ' split into the label, then the account number.
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne
            Dim P = New Champs_plan_comptable
            P.NumeroCompte = Split(DR(j)(2), ";")(1)
            P.Libelle = Split(DR(j)(2), ";")(0)
            ' Rows from T0000001B are flagged with collectif "1"; any other row takes the resolved
            ' NumeroAffiche of the first label that shares its account number, or keeps the
            ' default when none does.
            Select Case DR(j)(1)
                Case "0000001B"
                    P.collectif = "1"
                Case Else
                    For Each C As Etiquette In T_collectif.OfType(Of Etiquette)()
                        If C.NumeroCompte = P.NumeroCompte Then
                            P.collectif = C.NumeroAffiche
                            Exit For
                        End If
                    Next
            End Select

            ' Ref_Sous_Section links the account to a section of T0000000E that holds named
            ' values; only soldeCompteN_1 and sensSoldeN_1 are used, and other names are ignored.
            DR_t = dsPriremex.Tables!T0000000E.Select("Numero_section = '" & DR(j)(4) & "'")
            Dim nbr_ligne_t As Integer
            nbr_ligne_t = DR_t.GetUpperBound(0)
            For kk = 0 To nbr_ligne_t

                Select Case DR_t(kk)(2)
                    Case "soldeCompteN_1"
                        P.SoldeN_1 = PriremexMontant2(DR_t(kk)(3), "SOLDE")
                    Case "sensSoldeN_1"
                        ' A missing direction stored as DBNull becomes an empty string instead of
                        ' being assigned directly.
                        If IsDBNull(DR_t(kk)(3)) Then
                            P.SensN_1 = ""
                        Else
                            P.SensN_1 = DR_t(kk)(3)
                        End If
                End Select


            Next


            arrayList_pcg.Add(P)
        Next
        ' The collective labels, resolved above, follow the chart of accounts.
        arrayList_pcg.AddRange(T_collectif)

        ' Each T0000001D row is a journal whose VALEUR_CHAMP names a section of T00000020; rows
        ' with the value "00000000" are skipped and yield no entry.
        T = dsPriremex.Tables!T0000001D
        DR = T.Select()
        nbr_ligne = DR.GetUpperBound(0)
        For j = 0 To nbr_ligne

            If DR(j)(3) <> "00000000" Then


                ' Every T00000020 row of that section is one entry line, and its Ref_Sous_Section
                ' names the account section in T0000001A.
                DR_t = dsPriremex.Tables!T00000020.Select("Numero_section = '" & DR(j)(3) & "'")
                Dim nbr_ligne_t As Integer
                nbr_ligne_t = DR_t.GetUpperBound(0)
                For kk = 0 To nbr_ligne_t
                    DR_tt = dsPriremex.Tables!T0000001A.Select("Numero_section = '" & DR_t(kk)(4) & "'")

                    Dim nbr_Ltt As Integer
                    nbr_Ltt = DR_tt.Count
                    ' Only lines whose account section is found in T0000001A are emitted, using
                    ' the first match; a line pointing to a T0000001B section, or to no section,
                    ' is dropped without notice.
                    If nbr_Ltt > 0 Then
                        Dim C = New Champs_ecritures
                        C.code_journal = Split(DR(j)(2), ";")(0)
                        ' VALEUR_CHAMP of a line is a semicolon list in the order date, piece
                        ' number, label, label continuation, amount, direction, lettering code;
                        ' fewer than seven parts make Split(...)(6) throw. The amount stays as
                        ' text here, unlike the balances above.
                        C.Date_ecriture = Split(DR_t(kk)(3), ";")(0)
                        C.Montant = Split(DR_t(kk)(3), ";")(4)
                        C.Numero_piece = Split(DR_t(kk)(3), ";")(1)
                        C.Sens = Split(DR_t(kk)(3), ";")(5)
                        C.Code_lettrage = Split(DR_t(kk)(3), ";")(6)
                        C.Libelle = Split(DR_t(kk)(3), ";")(2)
                        C.Libelle_suite = Split(DR_t(kk)(3), ";")(3)
                        ' The account number is the second part of the account row's Nom_champ, as
                        ' in the chart of accounts, while the journal code is the first part of
                        ' the journal row's Nom_champ.
                        C.numero_compte = Split(DR_tt(0)(2), ";")(1)
                        C.Type_ecriture = "E"
                        arrayList_pcg.Add(C)
                    End If
                Next

            End If
        Next


        Return arrayList_pcg

    End Function

#End Region


End Class
