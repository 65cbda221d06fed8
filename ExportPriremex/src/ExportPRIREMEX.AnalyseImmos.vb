' Parses one binary export file into a DataSet and a flat list of typed records. The reader checks
' a three-byte signature, skips three length-prefixed header blocks and twelve fixed bytes, and
' then loops over sections. Each section starts with a four-byte id and a four-byte type and is
' passed to a handler chosen by that type. Once the file is closed, four passes read what the
' parse left in the staging tables of dsPriremex. They join those tables through their sub-section
' references to build the result tables and the objects, and then the staging tables are dropped.
Imports System.IO

Partial Public Class ExportPRIREMEX
    ''' <summary>
    ''' Reads one export file and returns an ArrayList with objects of four kinds, added in this
    ''' order: Champs_IMMO, champs_IMMO_REF_PC, champs_IMMO_ATTRIBUTS, Champs_IMMO_PLAN. Callers
    ''' must check each item's type. The same data is left in the shared dsPriremex as the tables IMMO,
    ''' REF_PC, IMMO_ATTRIBUTS and IMMO_PLAN. If the signature check fails or a section type is
    ''' unknown, the return value is Nothing.
    ''' </summary>
    Public Shared Function Analyse_IMMOS(ByVal fichier As String) As ArrayList
        ' Holds the section type as eight upper-case hex digits, the same form as the literals the
        ' Select Case below compares against.
        Dim type_section As String
        ' A byte count decoded from a four-byte big-endian length field, then capped at the bytes
        ' left in the file before it is passed to ReadBytes.
        Dim taille As Integer = 0
        Dim clé As String
        Dim id As String
        Dim Block1 As String
        Dim DR As DataRow
        Dim DT As DataTable
        ' Champs, Champs2 and Champs3 hold the three lookup levels in turn: the staging rows of
        ' one pass, the named fields of one sub-section, and the value rows behind one field.
        Dim Champs As DataRow()
        Dim Champs2 As DataRow()
        Dim Champs3 As DataRow()
        Dim TL As DataTable
        Dim Valeur_finale As String
        ' Carries the resolved value of one named field from the inner lookup to the field switch
        ' after it. It is not cleared between fields or rows, but every branch of the inner switch
        ' assigns it before the field switch reads it.
        Dim Valeur_finale_sect As String
        Dim FS As FileStream
        Dim BR As BinaryReader
        ' Collects the typed objects in the order the four result passes run, so all IMMO records
        ' come before all REF_PC records, and so on. It becomes the return value only when parsing
        ' reaches the end of the file.
        Dim Liste As New ArrayList

        ' dsPriremex is replaced on every call, so tables from an earlier file are dropped. All
        ' staging tables must exist before the section loop, since the later lookups and the
        ' removals at the end address them by name.
        dsPriremex = New DataSet
        ' Every staging table starts with the same five columns in the same order. The passes
        ' after the parse read them by index, not by name: 0 is the section number, 2 the field
        ' name, 3 the field value and 4 the sub-section reference. Reordering these columns, or
        ' inserting one before them, shifts every Item(n) read below.
        DT = New DataTable
        DT.TableName = "I00000012"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000002"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000010"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000003"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000004"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        ' This table differs from the others: its fifth column is VALEUR_CHAMP2 rather than
        ' Ref_Sous_Section, so Item(4) on one of its rows returns that second value, not a
        ' reference.
        DT = New DataTable
        DT.TableName = "I00000005"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("VALEUR_CHAMP2")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000008"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I0000000D"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I00000011"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)

        ' Four extra columns follow the common five, at indices 5 to 8. The attribute pass reads
        ' index 5 as the asset number and indexes 7 and 8 as two further references, so their
        ' order matters too.
        DT = New DataTable
        DT.TableName = "I0000000A"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        DT.Columns.Add("NUMERO_IMMO")
        DT.Columns.Add("Ref_1")
        DT.Columns.Add("Ref_2")
        DT.Columns.Add("Ref_3")
        dsPriremex.Tables.Add(DT)

        DT = New DataTable
        DT.TableName = "I0000000C"
        DT.Columns.Add("Numero_section")
        DT.Columns.Add("Type_section")
        DT.Columns.Add("Nom_champ")
        DT.Columns.Add("VALEUR_CHAMP")
        DT.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(DT)


        ' The file is opened before the Try block, so if File.Open throws, there is no stream to
        ' close and the exception goes to the caller. Any exception raised inside the Try still
        ' closes the file through Finally.
        FS = File.Open(fichier, FileMode.Open, FileAccess.Read)
        Try
            FS.Seek(0, SeekOrigin.Begin)
            BR = New BinaryReader(FS)
            ' BitConverter.ToString writes each byte as two upper-case hex digits joined by
            ' dashes. For example, bytes 0A 1B FF give "0A-1B-FF", and removing the dashes gives
            ' "0A1BFF". Every byte comparison and length decode in this function works on strings
            ' in this form.
            Block1 = System.BitConverter.ToString(BR.ReadBytes(3))
            Block1 = Replace(Block1, "-", "")
            ' Leaving here runs the Finally block, so the file is still closed. The function
            ' result was never assigned, so the caller gets Nothing, and dsPriremex holds only
            ' empty staging tables.
            If Block1 <> "233320" Then
                Exit Function
            End If

            ' A four-byte length read as a big-endian hex number: bytes 00 00 01 04 become
            ' "00000104" and then 260.
            Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
            Block1 = Replace(Block1, "-", "")
            taille = CLng("&H" & Block1)
            ' Capping at the remaining length keeps ReadBytes from being asked for more than the
            ' file holds. A declared 260 with 100 bytes left reads 100, which puts the reader at
            ' the end of the file, so the section loop below does not run.
            taille = CInt(Math.Min(CLng(taille), FS.Length - FS.Position))
            Block1 = System.BitConverter.ToString(BR.ReadBytes(taille))
            Block1 = Replace(Block1, "-", "")
            clé = hex2xor(Block1)

            ' These four bytes are consumed whatever they hold, which keeps the reader aligned for
            ' the twelve bytes skipped next.
            Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
            Block1 = Replace(Block1, "-", "")
            If Block1 <> "000000C1" Then
            End If

            ' Twelve bytes are skipped without being inspected, and the next read must be the
            ' second length field.
            BR.ReadBytes(12)

            ' Second length-prefixed block, decoded and capped exactly like the first.
            Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
            Block1 = Replace(Block1, "-", "")
            taille = CLng("&H" & Block1)
            taille = CInt(Math.Min(CLng(taille), FS.Length - FS.Position))

            'lecture rubrique
            Block1 = System.BitConverter.ToString(BR.ReadBytes(taille))
            Block1 = Replace(Block1, "-", "")
            clé = hex2xor(Block1)

            ' Third and last length-prefixed block of the header; after it the reader must sit on
            ' the first section.
            Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
            Block1 = Replace(Block1, "-", "")
            taille = CLng("&H" & Block1)
            taille = CInt(Math.Min(CLng(taille), FS.Length - FS.Position))

            'lecture nom coffre
            Block1 = System.BitConverter.ToString(BR.ReadBytes(taille))
            Block1 = Replace(Block1, "-", "")
            clé = hex2xor(Block1)
            'On lit chaque bloc et passe au bloc suivant
            While FS.Position < FS.Length
                Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
                Block1 = Replace(Block1, "-", "")
                ' id is the section's four bytes as hex. It keeps the value of the last section
                ' read once the loop ends, and the amount conversions in the passes below receive
                ' that value.
                id = Block1

                Block1 = System.BitConverter.ToString(BR.ReadBytes(4))
                Block1 = Replace(Block1, "-", "")
                type_section = Block1

                ' Dispatch on the section type. The staging tables read after the loop get their
                ' rows only through these calls, since no other code in this function adds rows to
                ' them.
                Select Case type_section

                    Case "00000010"
                        SkipHeaderSection(BR, id, type_section)
                    Case "00000005"
                        traitement_I00000005(BR, id, type_section)
                    Case "00000003"
                        traitement_I00000003(BR, id, type_section)
                    Case "00000012"
                        traitement_I00000012(BR, id, type_section)
                    Case "00000004"
                        traitement_I00000004(BR, id, type_section)
                    Case "00000008"
                        traitement_I00000008(BR, id, type_section)
                    Case "00000002"
                        traitement_I00000002(BR, id, type_section)
                    Case "0000000D"
                        traitement_I0000000D(BR, id, type_section)
                    Case "00000011"
                        ImportFieldValues(BR, id, type_section)
                    Case "0000000A"
                        traitement_I0000000A(BR, id, type_section)
                    Case "0000000C"
                        traitement_I0000000C(BR, id, type_section)
                    Case "0000000F"
                        traitement_I0000000F(BR, id, type_section)
                    Case "0000000E"
                        traitement_I0000000E(BR, id, type_section)
                    Case "00000001"
                        SkipFixedSection(BR, id, type_section)
                    Case "00000009"
                        traitement_I00000009(BR, id, type_section)

                    ' An unknown type stops parsing at once. The Finally block closes the file and
                    ' the result passes never run. The caller gets Nothing, while dsPriremex keeps
                    ' the staging rows filled so far.
                    Case Else
                        Exit Function

                End Select

            End While
        Finally
            ' Closing in Finally covers a normal end of the loop, both early exits, and any
            ' exception from a handler or from a hex conversion.
            FS.Close()
        End Try

        ' IMMO result table, built from the I00000011 staging rows with one output row and one
        ' Champs_IMMO object per staging row. Nb_immo and Liste_id_immo describe the staging value
        ' itself; Valeur_Entree, Date_Entree and Compte come from sub-section fields.
        DT = New DataTable
        DT.TableName = "IMMO"
        DT.Columns.Add("Numero_Immo")
        DT.Columns.Add("Ref_Compte")
        DT.Columns.Add("Nb_immo")
        DT.Columns.Add("Liste_id_immo")
        DT.Columns.Add("Valeur_Entree")
        DT.Columns.Add("Date_Entree")
        DT.Columns.Add("Compte")
        dsPriremex.Tables.Add(DT)

        TL = New DataTable
        TL = dsPriremex.Tables("I00000011")
        ' Select with no filter returns every row as an array. For an empty table the upper bound
        ' is -1 and the loop body does not run, so no IMMO record is produced.
        Champs = TL.Select
        For i = 0 To Champs.GetUpperBound(0)
            Dim Champs_imm As New Champs_IMMO
            DR = dsPriremex.Tables("IMMO").NewRow
            ' The field-name column holds two values joined by ";". The part before it becomes the
            ' asset number and the part after it the account reference, so "0000001F;00000007"
            ' gives "0000001F" and "00000007". A name without ";" makes index 1 out of range and
            ' throws.
            DR("Numero_Immo") = Split((Champs(i).Item(2)), ";")(0)
            Champs_imm.Numero_Immo = Split((Champs(i).Item(2)), ";")(0)
            DR("Ref_Compte") = Split(Champs(i).Item(2), ";")(1)
            Champs_imm.Ref_compte = Split(Champs(i).Item(2), ";")(1)

            DR("Liste_id_immo") = Champs(i).Item(3)
            Champs_imm.Liste_id_immo = Champs(i).Item(3)

            ' Split on ";" returns one piece per separator plus one, so "A;B;C" gives 3. An empty
            ' string still gives 1, because Split returns a single empty element for it.
            DR("Nb_immo") = Split(Champs(i).Item(3), ";").Length
            Champs_imm.Nb_immo = Split(Champs(i).Item(3), ";").Length


            ' Column 4 is the sub-section reference, and "00000000" and an empty string both mean
            ' there is no sub-section. The row is then added with only the columns set above, and
            ' Valeur_Entree, Date_Entree and Compte stay unset.
            Select Case Champs(i).Item(4)
                Case "00000000"
                    Valeur_finale = Champs(i).Item(3).ToString

                Case ""

                    Valeur_finale = Champs(i).Item(3).ToString

                Case Else
                    Dim TL2 As DataTable
                    TL2 = dsPriremex.Tables("I00000003")
                    ' Any other value is a section number in I00000003, where each matching row is
                    ' one named field of this asset. For a reference "0000002A", every I00000003
                    ' row with Numero_section '0000002A' is visited in turn.
                    Champs2 = TL2.Select("Numero_section = '" & Champs(i).Item(4) & "'")
                    For j = 0 To Champs2.GetUpperBound(0)
                        ' A field's own value is used when its reference is "00000000" or empty;
                        ' otherwise the value is held in I00000002 under that reference.
                        Select Case Champs2(j).Item(4)
                            Case "00000000"
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case ""
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case Else
                                Dim TL3 As DataTable
                                TL3 = dsPriremex.Tables("I00000002")
                                Champs3 = TL3.Select("Numero_section = '" & Champs2(j).Item(4) & "'")
                                Valeur_finale_sect = ""
                                ' When several I00000002 rows share the reference, each one
                                ' overwrites the value, so the last row returned wins. When none
                                ' match, the value stays empty.
                                For k = 0 To Champs3.GetUpperBound(0)
                                    Valeur_finale_sect = Champs3(k).Item(3)
                                Next
                        End Select
                        ' Field names are matched exactly and case-sensitively, so a name not
                        ' listed here is looked up but not stored.
                        Select Case Champs2(j).Item(2)
                            Case "ValeurEntree"
                                ' Every amount field goes through the same three steps in this
                                ' order: double the quotes, controle_valeur, then PriremexMontant2.
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                ' id here is the one left from the last section parsed, not one
                                ' tied to this asset, so every amount in a call is converted with
                                ' the same id.
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("Valeur_Entree") = Valeur_finale_sect
                                ' The row and the object receive the converted amount, not the raw
                                ' text from the staging table.
                                Champs_imm.Valeur_Entree = Valeur_finale_sect
                            Case "DateEntree"
                                ' Precondition: the value is a non-empty hex string, because
                                ' CLng("&H" & ...) raises an exception on anything else. For
                                ' example, "00001F40" is passed to date_priremex as 8000.
                                DR("Date_Entree") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                Champs_imm.Date_Entree = date_priremex(CLng("&H" & Valeur_finale_sect))
                            Case "Compte"
                                DR("Compte") = Valeur_finale_sect
                                Champs_imm.Compte = Valeur_finale_sect
                        End Select
                    Next
            End Select
            ' The row and the object are added after all fields are visited, even when no field
            ' matched, so each I00000011 row yields exactly one IMMO record.
            dsPriremex.Tables("IMMO").Rows.Add(DR)
            Liste.Add(Champs_imm)
        Next

        ' REF_PC result table, built from I0000000D with the same two-level lookup as IMMO but
        ' keeping only three looked-up fields.
        DT = New DataTable
        DT.TableName = "REF_PC"
        DT.Columns.Add("Ref_compte")
        DT.Columns.Add("Type")
        DT.Columns.Add("compteAmortissement")
        DT.Columns.Add("compteDotation")
        DT.Columns.Add("libelle")
        DT.Columns.Add("Compte")
        dsPriremex.Tables.Add(DT)

        TL = New DataTable
        TL = dsPriremex.Tables("I0000000D")
        Champs = TL.Select
        For i = 0 To Champs.GetUpperBound(0)
            Dim IMMO_REF_PC As New champs_IMMO_REF_PC
            DR = dsPriremex.Tables("REF_PC").NewRow
            ' The staging row's section number becomes Ref_compte. Its field name is split on ";"
            ' into Type and Compte, and a name lacking ";" throws here as well.
            DR("Ref_compte") = Champs(i).Item(0)
            IMMO_REF_PC.Ref_compte = Champs(i).Item(0)
            DR("Type") = Split((Champs(i).Item(2)), ";")(0)
            IMMO_REF_PC.Type = Split((Champs(i).Item(2)), ";")(0)
            DR("Compte") = Split(Champs(i).Item(2), ";")(1)
            IMMO_REF_PC.Compte = Split(Champs(i).Item(2), ";")(1)

            ' With no sub-section, the record keeps only Ref_compte, Type and Compte, and the
            ' three looked-up columns stay unset.
            Select Case Champs(i).Item(4)
                Case "00000000"
                    Valeur_finale = Champs(i).Item(3).ToString

                Case ""

                    Valeur_finale = Champs(i).Item(3).ToString

                Case Else
                    Dim TL2 As DataTable
                    TL2 = dsPriremex.Tables("I00000003")
                    ' Fields resolve exactly as in the IMMO pass: a field's own value when its
                    ' reference is "00000000" or empty, otherwise the last matching I00000002
                    ' value.
                    Champs2 = TL2.Select("Numero_section = '" & Champs(i).Item(4) & "'")
                    For j = 0 To Champs2.GetUpperBound(0)
                        Select Case Champs2(j).Item(4)
                            Case "00000000"
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case ""
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case Else
                                Dim TL3 As DataTable
                                TL3 = dsPriremex.Tables("I00000002")
                                Champs3 = TL3.Select("Numero_section = '" & Champs2(j).Item(4) & "'")
                                Valeur_finale_sect = ""
                                For k = 0 To Champs3.GetUpperBound(0)
                                    Valeur_finale_sect = Champs3(k).Item(3)
                                Next
                        End Select
                        ' Only compteAmortissement, compteDotation and libelle are taken, and none
                        ' of them goes through an amount or date conversion. Any other field name
                        ' found in the sub-section is skipped.
                        Select Case Champs2(j).Item(2)
                            Case "compteAmortissement"
                                DR("compteAmortissement") = Valeur_finale_sect
                                IMMO_REF_PC.compteAmortissement = Valeur_finale_sect

                            Case "compteDotation"
                                DR("compteDotation") = Valeur_finale_sect
                                IMMO_REF_PC.compteDotation = Valeur_finale_sect

                            Case "libelle"
                                DR("libelle") = Valeur_finale_sect
                                IMMO_REF_PC.libelle = Valeur_finale_sect

                        End Select
                    Next
            End Select
            ' One REF_PC row and one object per I0000000D row, whatever the lookup found.
            dsPriremex.Tables("REF_PC").Rows.Add(DR)
            Liste.Add(IMMO_REF_PC)
        Next

        ' IMMO_ATTRIBUTS result table, filled from the named fields of each I0000000A row's
        ' sub-section. Columns whose field name never appears, or that no case below writes, stay
        ' unset.
        DT = New DataTable
        DT.TableName = "IMMO_ATTRIBUTS"
        DT.Columns.Add("Id_Immo")
        DT.Columns.Add("Type_Plan")
        DT.Columns.Add("Ref_Type_Plan")
        DT.Columns.Add("Nom")
        DT.Columns.Add("Compte")
        DT.Columns.Add("ValeurEntree")
        DT.Columns.Add("DateEntree")
        DT.Columns.Add("Fournisseur")
        DT.Columns.Add("Origine")
        DT.Columns.Add("codeRgpt")
        DT.Columns.Add("Section")
        DT.Columns.Add("DateMiseEnService")
        DT.Columns.Add("totalComposants")
        DT.Columns.Add("TVA")
        DT.Columns.Add("ValeurTTC")
        DT.Columns.Add("ValeurReevaluee")
        DT.Columns.Add("MtTaxeProf")
        DT.Columns.Add("ugt")
        DT.Columns.Add("affValeurRevente")
        DT.Columns.Add("gestionValeurRevente")
        DT.Columns.Add("Sortie")
        DT.Columns.Add("DateSortie")
        DT.Columns.Add("TypeSortie")
        DT.Columns.Add("ValeurCession")
        DT.Columns.Add("EstVerrouille")
        DT.Columns.Add("EstCalcule")
        DT.Columns.Add("estCopieComposant")
        DT.Columns.Add("Etab")
        DT.Columns.Add("typeComposant")
        DT.Columns.Add("tmpNbComposants")
        DT.Columns.Add("Immo_chapeau")
        DT.Columns.Add("Immo_ref_regroupement")
        DT.Columns.Add("Immo_numero")
        DT.Columns.Add("sectionaxe1")
        dsPriremex.Tables.Add(DT)

        TL = New DataTable
        TL = dsPriremex.Tables("I0000000A")
        Champs = TL.Select
        For i = 0 To Champs.GetUpperBound(0)
            Dim IMMO_ATTRIBUT As New champs_IMMO_ATTRIBUTS
            DR = dsPriremex.Tables("IMMO_ATTRIBUTS").NewRow
            ' A DBNull section number or asset number is stored as an empty string in both the row
            ' and the object, so later code sees "" rather than DBNull for these two.
            If IsDBNull(Champs(i).Item(0)) Then
                IMMO_ATTRIBUT.Id_Immo = ""
                DR("Id_Immo") = ""
            Else
                IMMO_ATTRIBUT.Id_Immo = Champs(i).Item(0)
                DR("Id_Immo") = Champs(i).Item(0)
            End If

            If IsDBNull(Champs(i).Item(5)) Then
                DR("Immo_numero") = ""
                IMMO_ATTRIBUT.Immo_numero = ""
            Else
                DR("Immo_numero") = Champs(i).Item(5)
                IMMO_ATTRIBUT.Immo_numero = Champs(i).Item(5)
            End If

            ' Indexes 7 and 8 are the Ref_2 and Ref_3 columns of I0000000A.
            DR("Immo_chapeau") = Champs(i).Item(7)
            IMMO_ATTRIBUT.Immo_chapeau = Champs(i).Item(7)

            DR("Immo_ref_regroupement") = Champs(i).Item(8)
            IMMO_ATTRIBUT.Immo_ref_regroupement = Champs(i).Item(8)

            ' Nom_champ becomes Type_Plan and VALEUR_CHAMP becomes Ref_Type_Plan.
            DR("Type_Plan") = Champs(i).Item(2)
            IMMO_ATTRIBUT.Type_Plan = Champs(i).Item(2)
            DR("Ref_Type_Plan") = Champs(i).Item(3)
            IMMO_ATTRIBUT.Ref_Type_Plan = Champs(i).Item(3)

            ' With no sub-section, the record holds only the identity and reference columns set
            ' above.
            Select Case Champs(i).Item(4)
                Case "00000000"
                    Valeur_finale = ""

                Case ""
                    Valeur_finale = ""

                Case Else
                    Dim TL2 As DataTable
                    TL2 = dsPriremex.Tables("I00000003")
                    ' The same two-level lookup as the earlier passes: I00000003 rows for the
                    ' field names, then I00000002 rows for values referenced by a field.
                    Champs2 = TL2.Select("Numero_section = '" & Champs(i).Item(4) & "'")
                    For j = 0 To Champs2.GetUpperBound(0)
                        Select Case Champs2(j).Item(4)
                            Case "00000000"
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case ""
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case Else
                                Dim TL3 As DataTable
                                TL3 = dsPriremex.Tables("I00000002")
                                Champs3 = TL3.Select("Numero_section = '" & Champs2(j).Item(4) & "'")
                                Valeur_finale_sect = ""
                                For k = 0 To Champs3.GetUpperBound(0)
                                    ' ToString turns a DBNull value into an empty string, so a
                                    ' null value row yields "" here.
                                    Valeur_finale_sect = Champs3(k).Item(3).ToString
                                Next
                        End Select

                        ' Names are compared exactly. The field "ValeurReevalue" fills the
                        ' ValeurReevaluee column, and the lower-case "etab" fills Etab, so each
                        ' Case must match the spelling in the export, not the column name.
                        Select Case Champs2(j).Item(2)
                            Case "Compte"
                                DR("Compte") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Compte = Valeur_finale_sect
                            Case "DateEntree"
                                ' Attribute dates have no check for "=" or empty values, unlike
                                ' the plan dates below, so each must be a hex number. For example,
                                ' "0000A000" reaches date_priremex as 40960.
                                DR("DateEntree") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                IMMO_ATTRIBUT.DateEntree = date_priremex(CLng("&H" & Valeur_finale_sect))
                            Case "DateMiseEnService"
                                DR("DateMiseEnService") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                IMMO_ATTRIBUT.DateMiseEnService = date_priremex(CLng("&H" & Valeur_finale_sect))
                            Case "EstCalcule"

                                DR("EstCalcule") = Valeur_finale_sect
                                IMMO_ATTRIBUT.EstCalcule = Valeur_finale_sect
                            Case "EstVerrouille"
                                DR("EstVerrouille") = Valeur_finale_sect
                                IMMO_ATTRIBUT.EstVerrouille = Valeur_finale_sect
                            Case "totalComposants"
                                DR("totalComposants") = Valeur_finale_sect
                                IMMO_ATTRIBUT.totalComposants = Valeur_finale_sect
                            Case "gestionValeurRevente"
                                DR("gestionValeurRevente") = Valeur_finale_sect
                                IMMO_ATTRIBUT.gestionValeurRevente = Valeur_finale_sect
                            Case "codeRgpt"
                                DR("codeRgpt") = Valeur_finale_sect
                                IMMO_ATTRIBUT.codeRgpt = Valeur_finale_sect
                            Case "MtTaxeProf"
                                ' Amount fields here use the same three-step conversion as
                                ' ValeurEntree in the IMMO pass, with the id of the last parsed
                                ' section.
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("MtTaxeProf") = Valeur_finale_sect
                                IMMO_ATTRIBUT.MtTaxeProf = Valeur_finale_sect
                            Case "ValeurReevalue"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("ValeurReevaluee") = Valeur_finale_sect
                                IMMO_ATTRIBUT.ValeurReevaluee = Valeur_finale_sect
                            Case "Nom"
                                DR("Nom") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Nom = Valeur_finale_sect
                            Case "ValeurEntree"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("ValeurEntree") = Valeur_finale_sect
                                IMMO_ATTRIBUT.ValeurEntree = Valeur_finale_sect
                            Case "Fournisseur"
                                DR("Fournisseur") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Fournisseur = Valeur_finale_sect
                            Case "Section"
                                DR("Section") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Section = Valeur_finale_sect
                            Case "DateSortie"
                                DR("DateSortie") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                IMMO_ATTRIBUT.DateSortie = date_priremex(CLng("&H" & Valeur_finale_sect))
                            Case "Sortie"
                                DR("Sortie") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Sortie = Valeur_finale_sect
                            Case "TypeSortie"
                                DR("TypeSortie") = Valeur_finale_sect
                                IMMO_ATTRIBUT.TypeSortie = Valeur_finale_sect
                            Case "ValeurCession"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("ValeurCession") = Valeur_finale_sect
                                IMMO_ATTRIBUT.ValeurCession = Valeur_finale_sect
                            Case "ValeurTTC"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("ValeurTTC") = Valeur_finale_sect
                                IMMO_ATTRIBUT.ValeurTTC = Valeur_finale_sect
                            Case "TVA"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("TVA") = Valeur_finale_sect
                                IMMO_ATTRIBUT.TVA = Valeur_finale_sect
                            Case "affValeurRevente"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                                DR("affValeurRevente") = Valeur_finale_sect
                                IMMO_ATTRIBUT.affValeurRevente = Valeur_finale_sect
                            Case "estCopieComposant"
                                DR("estCopieComposant") = Valeur_finale_sect
                                IMMO_ATTRIBUT.estCopieComposant = Valeur_finale_sect
                            Case "etab"
                                DR("Etab") = Valeur_finale_sect
                                IMMO_ATTRIBUT.Etab = Valeur_finale_sect
                            Case "typeComposant"
                                DR("typeComposant") = Valeur_finale_sect
                                IMMO_ATTRIBUT.typeComposant = Valeur_finale_sect
                            Case "tmpNbComposants"
                                DR("tmpNbComposants") = Valeur_finale_sect
                                IMMO_ATTRIBUT.tmpNbComposants = Valeur_finale_sect
                            Case "fBaseAmorEco"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                            Case "cBaseAmorEco"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                            Case "valeurLocative"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                            Case "MtAmortiReprise"
                                Valeur_finale_sect = Replace(Valeur_finale_sect, "'", "''")
                                Valeur_finale_sect = controle_valeur(Valeur_finale_sect)
                                Valeur_finale_sect = PriremexMontant2(Valeur_finale_sect, id)
                            Case "sectionaxe1"
                                DR("sectionaxe1") = Valeur_finale_sect
                                IMMO_ATTRIBUT.sectionaxe1 = Valeur_finale_sect
                            Case Else

                        End Select
                    Next
            End Select
            ' Each I0000000A row yields one row and one object, with or without a sub-section.
            dsPriremex.Tables("IMMO_ATTRIBUTS").Rows.Add(DR)
            Liste.Add(IMMO_ATTRIBUT)
        Next

        ' IMMO_PLAN result table, filled from I0000000C. Some field names, such as DuréePrévue,
        ' DégressifT, LinéaireT and NonAmortissable, are set only on the Champs_IMMO_PLAN object
        ' and are not written to the row.
        DT = New DataTable
        DT.TableName = "IMMO_PLAN"
        DT.Columns.Add("Ref_Type_Plan")
        DT.Columns.Add("Type")
        DT.Columns.Add("affLinéaireT")
        DT.Columns.Add("affDegressifT")
        DT.Columns.Add("affNonAmortissable")
        DT.Columns.Add("BaseAmorEco")
        DT.Columns.Add("affDuréePrévue")
        DT.Columns.Add("TauxEco")
        DT.Columns.Add("DateDebutTheorique")
        DT.Columns.Add("DateFinAmortissement")
        DT.Columns.Add("DureeAmorEco")
        DT.Columns.Add("TauxDegEco")
        DT.Columns.Add("Doteco")
        DT.Columns.Add("AmEco")
        DT.Columns.Add("TotalAmortiEco")
        DT.Columns.Add("TotalAmortiEcoDero")
        DT.Columns.Add("ValResiduelleEco")
        DT.Columns.Add("ValResiduelleEcoDero")
        DT.Columns.Add("soldeDeprec")
        DT.Columns.Add("DateDebutAmortissement")
        DT.Columns.Add("EstCalcule")
        DT.Columns.Add("EstVerrouille")
        DT.Columns.Add("DateFinCalcul")
        DT.Columns.Add("Coef")

        dsPriremex.Tables.Add(DT)

        TL = New DataTable
        TL = dsPriremex.Tables("I0000000C")
        Champs = TL.Select
        For i = 0 To Champs.GetUpperBound(0)
            Dim IMMO_PL As New Champs_IMMO_PLAN
            ' The plan's section number becomes Ref_Type_Plan and its field name becomes Type.
            DR = dsPriremex.Tables("IMMO_PLAN").NewRow
            DR("Ref_Type_Plan") = Champs(i).Item(0)
            IMMO_PL.Ref_Type_Plan = Champs(i).Item(0)
            DR("Type") = Champs(i).Item(2)
            IMMO_PL.Type = Champs(i).Item(2)

            ' Unlike the other three passes, here the row is added only inside the lookup branch.
            ' A plan whose reference is "00000000" or empty yields neither a table row nor an
            ' object.
            Select Case Champs(i).Item(4)
                Case "00000000"
                    Valeur_finale = ""

                Case ""
                    Valeur_finale = ""

                Case Else
                    Dim TL2 As DataTable
                    TL2 = dsPriremex.Tables("I00000003")
                    Champs2 = TL2.Select("Numero_section = '" & Champs(i).Item(4) & "'")
                    For j = 0 To Champs2.GetUpperBound(0)
                        Select Case Champs2(j).Item(4)
                            Case "00000000"
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case ""
                                Valeur_finale_sect = Champs2(j).Item(3).ToString

                            Case Else
                                ' Sub-section values come from Valeur_immo3, given the reference,
                                ' instead of the inline I00000002 lookup used by the other passes.
                                Valeur_finale_sect = Valeur_immo3(Champs2(j).Item(4))
                        End Select

                        Select Case Champs2(j).Item(2)

                            Case "affDuréePrévue"
                                ' Durations are stored as text when empty or when they contain
                                ' "=", and otherwise parsed as hex, so "0000003C" becomes 60. Any
                                ' other text that is not hex throws in CLng.
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    DR("affDuréePrévue") = Valeur_finale_sect
                                    IMMO_PL.affDuréePrévue = Valeur_finale_sect
                                Else

                                    DR("affDuréePrévue") = CLng("&H" & Valeur_finale_sect)
                                    IMMO_PL.affDuréePrévue = CLng("&H" & Valeur_finale_sect)

                                End If


                            ' DuréePrévue and DureeAmorEco follow the same rule as affDuréePrévue
                            ' but are written to the object only.
                            Case "DuréePrévue"
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    IMMO_PL.DuréePrévue = Valeur_finale_sect
                                Else

                                    IMMO_PL.DuréePrévue = CLng("&H" & Valeur_finale_sect)

                                End If

                            Case "DureeAmorEco"

                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    IMMO_PL.DureeAmorEco = Valeur_finale_sect
                                Else

                                    IMMO_PL.DureeAmorEco = CLng("&H" & Valeur_finale_sect)

                                End If
                            Case "affDegressifT"
                                DR("affDegressifT") = Valeur_finale_sect
                                IMMO_PL.affDegressifT = Valeur_finale_sect
                            ' DégressifT, LinéaireT and NonAmortissable go to the object only,
                            ' while their "aff" forms go to both the row and the object.
                            Case "DégressifT"
                                IMMO_PL.DegressifT = Valeur_finale_sect
                            Case "affLinéaireT"
                                DR("affLinéaireT") = Valeur_finale_sect
                                IMMO_PL.affLinéaireT = Valeur_finale_sect
                            Case "LinéaireT"
                                IMMO_PL.LinéaireT = Valeur_finale_sect

                            Case "affNonAmortissable"
                                DR("affNonAmortissable") = Valeur_finale_sect
                                IMMO_PL.affNonAmortissable = Valeur_finale_sect
                            Case "NonAmortissable"
                                IMMO_PL.NonAmortissable = Valeur_finale_sect

                            Case "AmEco"
                                DR("AmEco") = Valeur_finale_sect
                                IMMO_PL.AmEco = Valeur_finale_sect

                            Case "BaseAmorEco"

                                ' BaseAmorEco keeps values that are empty or contain "=" as text,
                                ' like the durations; any other value is treated as an amount.
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then


                                    DR("BaseAmorEco") = Valeur_finale_sect
                                    IMMO_PL.BaseAmorEco = Valeur_finale_sect
                                Else

                                    ' BaseAmorEco goes straight to PriremexMontant2 with an empty id.
                                    ' It skips the quote doubling and controle_valeur steps that
                                    ' the amounts in the other tables go through.
                                    DR("BaseAmorEco") = PriremexMontant2(Valeur_finale_sect, "")
                                    IMMO_PL.BaseAmorEco = PriremexMontant2(Valeur_finale_sect, "")
                                End If

                            ' Plan dates follow the same rule as durations: raw when they contain
                            ' "=" or are empty, otherwise hex passed to date_priremex.
                            Case "DateDebutAmortissement"

                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    DR("DateDebutAmortissement") = Valeur_finale_sect
                                    IMMO_PL.DateDebutAmortissement = Valeur_finale_sect
                                Else

                                    DR("DateDebutAmortissement") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                    IMMO_PL.DateDebutAmortissement = date_priremex(CLng("&H" & Valeur_finale_sect))

                                End If

                            Case "DateDebutTheorique"
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    DR("DateDebutTheorique") = Valeur_finale_sect
                                    IMMO_PL.DateDebutTheorique = Valeur_finale_sect
                                Else

                                    DR("DateDebutTheorique") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                    IMMO_PL.DateDebutTheorique = date_priremex(CLng("&H" & Valeur_finale_sect))


                                End If


                            Case "DateFinAmortissement"
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    DR("DateFinAmortissement") = Valeur_finale_sect
                                    IMMO_PL.DateFinAmortissement = Valeur_finale_sect
                                Else

                                    DR("DateFinAmortissement") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                    IMMO_PL.DateFinAmortissement = date_priremex(CLng("&H" & Valeur_finale_sect))

                                End If

                            Case "DateFinCalcul"
                                If InStr(Valeur_finale_sect, "=") > 0 Or Valeur_finale_sect = "" Then

                                    DR("DateFinCalcul") = Valeur_finale_sect
                                    IMMO_PL.DateFinCalcul = Valeur_finale_sect
                                Else

                                    DR("DateFinCalcul") = date_priremex(CLng("&H" & Valeur_finale_sect))
                                    IMMO_PL.DateFinCalcul = date_priremex(CLng("&H" & Valeur_finale_sect))

                                End If

                            ' The row column was created as "Doteco". DataRow lookup by name falls
                            ' back to a case-insensitive match when there is no exact one, so
                            ' "DotEco" writes that column.
                            Case "DotEco"
                                DR("DotEco") = Valeur_finale_sect
                                IMMO_PL.Doteco = Valeur_finale_sect
                            Case "EstCalcule"
                                DR("EstCalcule") = Valeur_finale_sect
                                IMMO_PL.EstCalcule = Valeur_finale_sect
                            Case "EstVerrouille"
                                DR("EstVerrouille") = Valeur_finale_sect
                                IMMO_PL.EstVerrouille = Valeur_finale_sect
                            ' Rates, totals, residual values and Coef are stored as text exactly
                            ' as resolved, with no hex, date or amount conversion.
                            Case "TauxEco"
                                DR("TauxEco") = Valeur_finale_sect
                                IMMO_PL.TauxEco = Valeur_finale_sect
                            Case "TauxDegEco"
                                DR("TauxDegEco") = Valeur_finale_sect
                                IMMO_PL.TauxDegEco = Valeur_finale_sect
                            Case "TotalAmortiEco"
                                DR("TotalAmortiEco") = Valeur_finale_sect
                                IMMO_PL.TotalAmortiEco = Valeur_finale_sect
                            Case "TotalAmortiEcoDero"
                                DR("TotalAmortiEcoDero") = Valeur_finale_sect
                                IMMO_PL.TotalAmortiEcoDero = Valeur_finale_sect
                            Case "ValResiduelleEco"
                                DR("ValResiduelleEco") = Valeur_finale_sect
                                IMMO_PL.ValResiduelleEco = Valeur_finale_sect
                            Case "ValResiduelleEcoDero"
                                DR("ValResiduelleEcoDero") = Valeur_finale_sect
                                IMMO_PL.ValResiduelleEcoDero = Valeur_finale_sect
                            Case "Coef"
                                DR("Coef") = Valeur_finale_sect
                                IMMO_PL.Coef = Valeur_finale_sect
                            Case "ValeurEntree"

                            Case Else

                        End Select
                    Next
                    ' Adding here, after the field loop, gives one plan row and one object for
                    ' each I0000000C row that has a sub-section reference.
                    dsPriremex.Tables("IMMO_PLAN").Rows.Add(DR)
                    Liste.Add(IMMO_PL)
            End Select
        Next

        ' Only the four result tables stay in dsPriremex after this. Tables.Remove throws if a name
        ' is missing, so a staging table added or removed above must be added or removed here too.
        dsPriremex.Tables.Remove("I00000002")
        dsPriremex.Tables.Remove("I00000012")
        dsPriremex.Tables.Remove("I00000010")
        dsPriremex.Tables.Remove("I00000003")
        dsPriremex.Tables.Remove("I00000004")
        dsPriremex.Tables.Remove("I00000005")
        dsPriremex.Tables.Remove("I00000008")
        dsPriremex.Tables.Remove("I0000000D")
        dsPriremex.Tables.Remove("I00000011")
        dsPriremex.Tables.Remove("I0000000A")
        dsPriremex.Tables.Remove("I0000000C")
        ' This is reached only after the whole file has been parsed. Each value was written to the
        ' row and to the object from the same expression, except the fields set only on plan
        ' objects.
        Analyse_IMMOS = Liste

    End Function

End Class
