' Decodes records of a binary section stream into rows of the shared dsPriremex data set, with one
' reader per record layout. Each importer reads fixed-size words from the BinaryReader at its
' current position and turns them into uppercase hex strings without dashes. Length-prefixed text
' goes through lire_octets, which never asks for more bytes than remain. The reader position is
' the shared state: each importer must consume exactly its record so the caller's next read starts
' at the next section, and some branches peek a word and seek back to leave it unread. Rows go
' into tables named T00000020, T00000034, T0000001E or T00000025, which must already exist in
' dsPriremex.
Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Clamps the requested count to the bytes left in the stream, so a corrupt length prefix
    ''' yields a short array instead of reading past the end; with 10 bytes left, a request of 50
    ''' returns 10 bytes. The remaining count is floored at zero in case the position lies beyond
    ''' the length.
    ''' </summary>
    Private Shared Function lire_octets(ByVal br As System.IO.BinaryReader, ByVal nombre As Integer) As Byte()
        Dim restant As Long = Math.Max(0L, br.BaseStream.Length - br.BaseStream.Position)
        If nombre > restant Then nombre = CInt(restant)
        Return br.ReadBytes(nombre)
    End Function
    ''' <summary>
    ''' Decodes one record stored in T00000020: a date reference, a sub-section reference, a
    ''' length-prefixed amount, a label, a debit/credit value, a pointing mark, a transaction number
    ''' and an object text. A multi-currency block and a statement block follow, each with a layout
    ''' chosen by one marker byte. The thirteen decoded fields are joined with semicolons into
    ''' VALEUR_CHAMP, which is why semicolons are stripped or replaced inside text fields.
    ''' </summary>
    Private Shared Sub ImportStandardRecord(ByVal br As System.IO.BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim compteur_data As Integer = 0
        Dim valeur_lue As String
        Dim val_hexa As String
        Dim nom_champ As String
        Dim montant_transaction As String
        Dim objet_transaction As String



        Dim table_mult As String = ""
        Dim table_lt_hd As String = ""
        Dim table_data As String = ""
        Dim table_data_lt As String = ""
        Dim table_rel As String = ""
        Dim table_rel_lt_hd As String = ""

        Dim x As Integer


        ' operation 20

        ' Ref_transaction                M  00000004 [peut etre 00000000 ou FFFF8000]
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' The hex string keeps the stream's byte order, so the four bytes are read as a big-endian
        ' number before date_priremex converts it; bytes 00 00 01 2C give 300.
        Dim ref_transaction As String = date_priremex(CLng("&H" & val_hexa))
        'Ref_Sous_Section                M  00000004
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' Kept as raw eight-digit hex; it becomes the row's Ref_Sous_Section.
        Dim ref_sous_section As String = val_hexa

        ' Nb_caractères_montant           M 00000004 XXXX (X entier)
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' A zero count still works: lire_octets(br, 0) returns an empty array, so the amount ends
        ' up empty.
        If val_hexa <> "0000000" And val_hexa <> "FFFF8000" Then
            ' Montant_transaction             M X data
            valeur_lue = ""
            compteur_data = CInt(CLng("&H" & val_hexa))
            val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
            val_hexa = Replace(val_hexa, "-", "")
            ' Each byte becomes one character through Chr; bytes 31 32 2E 35 give "12.5". Spaces
            ' and semicolons are then dropped so the amount cannot split the joined field.
            For x = 1 To Len(val_hexa) Step 2
                valeur_lue &= Chr(CLng("&H" & Mid(val_hexa, x, 2)))
            Next
            montant_transaction = Replace(valeur_lue, " ", "")
            montant_transaction = Replace(montant_transaction, ";", "")
        Else
            montant_transaction = ""
        End If

        ' Libellé_transaction_M           M  00000004 (peut etre 00000000 ou FFFF8000)
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' The FFFF8000 marker stands for an empty label, as it does for the amount.
        compteur_data = 0
        ' Any other value, zero included, is the label byte count; a zero count reads nothing and
        ' hands hex2xor an empty string.
        If val_hexa <> "FFFF8000" Then compteur_data = CInt(CLng("&H" & val_hexa))

        ' Libellé_transaction_M           M  XXXXXXXX
        val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
        val_hexa = Replace(val_hexa, "-", "")
        valeur_lue = hex2xor(val_hexa)
        Dim libelle_transaction_m As String = Replace(valeur_lue, ";", "")

        ' Débit/Crédit                   M  00000008 
        val_hexa = BitConverter.ToString(br.ReadBytes(8))
        val_hexa = Replace(val_hexa, "-", "")
        valeur_lue = val_hexa
        valeur_lue = Replace(valeur_lue, "'", "''")
        ' The eight raw bytes travel as sixteen hex digits through controle_valeur and then
        ' PriremexMontant2, which also receives the section number.
        valeur_lue = controle_valeur(valeur_lue)
        valeur_lue = PriremexMontant2(valeur_lue, numero_section)
        Dim debit_credit As String = valeur_lue
        'Marque_pointage                      M  00000004 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' Only 0 and 1 are recognised: 0 gives D, 1 gives C, and any other word gives a question
        ' mark instead of raising an error.
        If val_hexa = "00000000" Then
            valeur_lue = "D"
        ElseIf val_hexa = "00000001" Then
            valeur_lue = "C"
        Else
            valeur_lue = "?"
        End If
        Dim marque_pointage As String = valeur_lue


        'num transaction 
        valeur_lue = ""
        Dim num_transaction As String = ""
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' Zero bytes are skipped instead of padding the text, so 00 41 42 00 gives "AB"; a zero
        ' word or FFFF8000 gives an empty number.
        If val_hexa <> "00000000" And val_hexa <> "FFFF8000" Then
            For x = 1 To Len(val_hexa) Step 2
                If Mid(val_hexa, x, 2) <> "00" Then
                    num_transaction &= Chr(CInt("&H" & Mid(val_hexa, x, 2)))
                End If
            Next
        Else
            num_transaction = ""
        End If


        ' Nb_Caractères_Libellé_transacti M  00000004 peut etre FFFF8000 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")

        ' objet_transaction 	M X data 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        If val_hexa <> "FFFF8000" Then
            compteur_data = CInt(CLng("&H" & val_hexa))

            val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
            val_hexa = Replace(val_hexa, "-", "")
            valeur_lue = hex2xor(val_hexa)
            ' Separators, carriage returns and tabs become spaces so the object text stays on one
            ' line and in one field.
            objet_transaction = Replace(valeur_lue, ";", " ")
            objet_transaction = Replace(objet_transaction, vbCr, " ")
            objet_transaction = Replace(objet_transaction, vbTab, " ")
        Else
            objet_transaction = ""
        End If


        ' Multidevises_Tl    O   00000001   6E ou 6F ou 73 
        val_hexa = BitConverter.ToString(br.ReadBytes(1))
        val_hexa = Replace(val_hexa, "-", "")
        ' The marker picks the layout: 6E is two 4-byte words, 6F two 8-byte words plus a skipped
        ' 4-byte word, 73 a length-prefixed text followed by an 8-byte word. Slots a layout does
        ' not fill stay empty strings in the joined output.
        Select Case val_hexa
            Case "6E"

                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                table_mult = val_hexa

                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                table_lt_hd = val_hexa

            Case "6F"

                val_hexa = BitConverter.ToString(br.ReadBytes(8))
                val_hexa = Replace(val_hexa, "-", "")
                table_mult = val_hexa

                val_hexa = BitConverter.ToString(br.ReadBytes(8))
                val_hexa = Replace(val_hexa, "-", "")
                table_lt_hd = val_hexa

                val_hexa = BitConverter.ToString(br.ReadBytes(4))

            Case "73"
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                compteur_data = CInt(CLng("&H" & val_hexa))

                val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
                val_hexa = Replace(val_hexa, "-", "")
                table_data = hex2xor(val_hexa)
                val_hexa = BitConverter.ToString(br.ReadBytes(8))
                val_hexa = Replace(val_hexa, "-", "")
                table_data_lt = val_hexa

            Case Else
                ' Only a message is shown; nothing past the marker byte is consumed, so the next
                ' byte is read as the statement marker.
                MsgBox("attendu 6E")
        End Select

        ' Relevésort         F   00000001   45 ou 46 
        val_hexa = BitConverter.ToString(br.ReadBytes(1))
        val_hexa = Replace(val_hexa, "-", "")
        ' For 45 two 4-byte words follow; for 46 one word is peeked first to see whether the next
        ' section has already begun.
        Select Case val_hexa

            Case "45"
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                table_rel = val_hexa
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                table_rel_lt_hd = val_hexa

            Case "46"
                Dim pos_1 As Long
                pos_1 = br.BaseStream.Position
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                table_rel = val_hexa

                ' Both sides are read as hex numbers. If the word equals the section number plus
                ' one, the record has no second word and the stream is rewound so the word remains
                ' for the caller; with numero_section "0000000A", a word 0000000B triggers the
                ' rewind. numero_section must be valid hex or CLng throws.
                If CLng("&H" & val_hexa) = CLng("&H" & numero_section) + 1 Then
                    br.BaseStream.Seek(pos_1, System.IO.SeekOrigin.Begin)
                Else
                    val_hexa = BitConverter.ToString(br.ReadBytes(4))
                    val_hexa = Replace(val_hexa, "-", "")
                    table_rel_lt_hd = val_hexa
                End If

            Case Else
                ' An unknown statement marker ends the record without adding any row.
                Exit Sub

        End Select


        Dim valeurschamp As String = ref_transaction & ";" & montant_transaction & ";" & libelle_transaction_m & ";" & objet_transaction & ";" & debit_credit & ";" & marque_pointage & ";" & num_transaction & ";" & table_mult & ";" & table_lt_hd & ";" & table_data & ";" & table_data_lt & ";" & table_rel & ";" & table_rel_lt_hd
        ' Single quotes are doubled after joining, so every field, decoded texts included, is
        ' escaped exactly once.
        valeurschamp = Replace(valeurschamp, "'", "''")
        Dim index As String = ref_sous_section
        ' Nom_champ stays empty for these rows; the sub-section reference fills Ref_Sous_Section.
        nom_champ = ""
        Dim dr As DataRow
        ' The table must exist in dsPriremex, because a missing table makes NewRow fail on Nothing.
        dr = dsPriremex.Tables("T00000020").NewRow
        dr.Item("Numero_section") = numero_section
        dr.Item("Type_section") = type_section
        dr.Item("Nom_champ") = nom_champ
        dr.Item("VALEUR_CHAMP") = valeurschamp
        dr.Item("Ref_Sous_Section") = index
        dsPriremex.Tables("T00000020").Rows.Add(dr)

    End Sub
    ''' <summary>
    ''' Decodes the longer record stored in T00000034. Fields up to objet_transaction are read as in
    ''' ImportStandardRecord, except that the transaction number stays raw hex and the object text
    ''' only loses semicolons. Only the 6E multi-currency layout is accepted, and the statement
    ''' block is longer. The row joins only the first seven fields; the later words are read to
    ''' leave the stream at the end of the record.
    ''' </summary>
    Private Shared Sub ImportExtendedRecord(ByVal br As System.IO.BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim compteur_data As Integer = 0
        Dim valeur_lue As String
        Dim val_hexa As String
        Dim nom_champ As String
        Dim montant_transaction As String
        Dim objet_transaction As String
        Dim table_mult, table_lt_hd, rel_out, rel_out_lt_hd, rel_ref, rel_lt_hd As String


        ' operation 52
        ' Ref_transaction                M  00000004 [peut etre 00000000 ou FFFF8000]
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        Dim ref_transaction As String = date_priremex(CLng("&H" & val_hexa))
        'Ref_Sous_Section                M  00000004
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        Dim ref_sous_section As String = val_hexa

        ' Nb_caractères_montant           M 00000004 XXXX (X entier)
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' As in ImportStandardRecord, a zero count reads nothing and leaves the amount empty.
        If val_hexa <> "0000000" And val_hexa <> "FFFF8000" Then
            ' Montant_transaction             M X data
            valeur_lue = ""
            compteur_data = CInt(CLng("&H" & val_hexa))
            val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
            val_hexa = Replace(val_hexa, "-", "")
            Dim x As Integer
            For x = 1 To Len(val_hexa) Step 2
                valeur_lue &= Chr(CLng("&H" & Mid(val_hexa, x, 2)))
            Next
            montant_transaction = Replace(valeur_lue, " ", "")
            montant_transaction = Replace(montant_transaction, ";", "")
        Else
            montant_transaction = ""
        End If

        ' Libellé_transaction_M           M  00000004 (peut etre 00000000 ou FFFF8000)
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        compteur_data = 0
        If val_hexa <> "FFFF8000" Then compteur_data = CInt(CLng("&H" & val_hexa))

        ' Libellé_transaction_M           M  XXXXXXXX
        val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
        val_hexa = Replace(val_hexa, "-", "")
        valeur_lue = hex2xor(val_hexa)
        Dim libelle_transaction_m As String = Replace(valeur_lue, ";", "")

        ' Débit/Crédit                   M  00000008 
        val_hexa = BitConverter.ToString(br.ReadBytes(8))
        val_hexa = Replace(val_hexa, "-", "")
        valeur_lue = val_hexa
        valeur_lue = Replace(valeur_lue, "'", "''")
        valeur_lue = controle_valeur(valeur_lue)
        valeur_lue = PriremexMontant2(valeur_lue, numero_section)
        Dim debit_credit As String = valeur_lue
        'Marque_pointage                      M  00000004 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        If val_hexa = "00000000" Then
            valeur_lue = "D"
        ElseIf val_hexa = "00000001" Then
            valeur_lue = "C"
        Else
            valeur_lue = "?"
        End If
        Dim marque_pointage As String = valeur_lue


        'num transaction 
        valeur_lue = ""
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' Unlike ImportStandardRecord, the four bytes are kept as eight hex digits, zero bytes
        ' included.
        Dim num_transaction As String = val_hexa


        ' Nb_Caractères_Libellé_transacti M  00000004 peut etre FFFF8000 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")

        ' objet_transaction 	M X data 
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        If val_hexa <> "FFFF8000" Then
            compteur_data = CInt(CLng("&H" & val_hexa))

            val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
            val_hexa = Replace(val_hexa, "-", "")
            valeur_lue = hex2xor(val_hexa)
            objet_transaction = Replace(valeur_lue, ";", "")
        Else
            objet_transaction = ""
        End If


        ' Multidevises_Tl    O   00000001   6E ou 6F ou 73 
        val_hexa = BitConverter.ToString(br.ReadBytes(1))
        val_hexa = Replace(val_hexa, "-", "")
        ' Any other marker shows a message and consumes nothing more, so the next byte becomes the
        ' statement marker.
        If val_hexa = "6E" Then
            val_hexa = BitConverter.ToString(br.ReadBytes(4))
            val_hexa = Replace(val_hexa, "-", "")
            table_mult = val_hexa
            val_hexa = BitConverter.ToString(br.ReadBytes(4))
            val_hexa = Replace(val_hexa, "-", "")
            table_lt_hd = val_hexa

        Else
            MsgBox("attendu 6E")
        End If

        ' Relevésort         F   00000001   45 ou 46 
        val_hexa = BitConverter.ToString(br.ReadBytes(1))
        val_hexa = Replace(val_hexa, "-", "")
        ' For 45 the block is 4, 4, 8 and 4 bytes, 20 in all.
        Select Case val_hexa

            Case "45"
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                rel_out = val_hexa
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                rel_out_lt_hd = val_hexa

                val_hexa = BitConverter.ToString(br.ReadBytes(8))
                val_hexa = Replace(val_hexa, "-", "")
                rel_ref = val_hexa
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                rel_lt_hd = val_hexa


            Case "46"
                Dim pos_1 As Long
                pos_1 = br.BaseStream.Position
                val_hexa = BitConverter.ToString(br.ReadBytes(4))
                val_hexa = Replace(val_hexa, "-", "")
                rel_ref = val_hexa
                ' Same next-section test as ImportStandardRecord: a word equal to numero_section
                ' plus one is put back for the caller.
                If CLng("&H" & val_hexa) = CLng("&H" & numero_section) + 1 Then
                    br.BaseStream.Seek(pos_1, System.IO.SeekOrigin.Begin)
                Else
                    ' Two more 4-byte words follow the peeked one; each overwrites rel_lt_hd, so
                    ' only the position they reach matters.
                    val_hexa = BitConverter.ToString(br.ReadBytes(4))
                    val_hexa = Replace(val_hexa, "-", "")
                    rel_lt_hd = val_hexa

                    val_hexa = BitConverter.ToString(br.ReadBytes(4))
                    val_hexa = Replace(val_hexa, "-", "")
                    rel_lt_hd = val_hexa

                    ' The position is saved before the next pair of words so both can be put back.
                    pos_1 = br.BaseStream.Position
                    val_hexa = BitConverter.ToString(br.ReadBytes(4))
                    val_hexa = Replace(val_hexa, "-", "")
                    rel_lt_hd = val_hexa

                    val_hexa = BitConverter.ToString(br.ReadBytes(4))
                    val_hexa = Replace(val_hexa, "-", "")

                    ' If the second word of the pair is one of these five values, the stream
                    ' returns to the saved position and leaves both words unread; otherwise the
                    ' block takes 20 bytes after the marker instead of 12.
                    If val_hexa = "0000001A" Or val_hexa = "00000034" Or val_hexa = "0000001D" Or val_hexa = "0000001C" Or val_hexa = "00000020" Then
                        br.BaseStream.Seek(pos_1, System.IO.SeekOrigin.Begin)
                    End If
                    rel_lt_hd = val_hexa

                End If
            Case Else
                ' An unknown statement marker shows a message and ends the record without a row.
                MsgBox("11")
                Exit Sub

        End Select

        ' Seven fields are joined here, so this table's VALEUR_CHAMP has six separators.
        Dim valeurschamp As String = ref_transaction & ";" & montant_transaction & ";" & libelle_transaction_m & ";" & objet_transaction & ";" & debit_credit & ";" & marque_pointage & ";" & num_transaction
        valeurschamp = Replace(valeurschamp, "'", "''")
        Dim index As String = ref_sous_section
        nom_champ = ""
        Dim dr As DataRow
        dr = dsPriremex.Tables("T00000034").NewRow
        dr.Item("Numero_section") = numero_section
        dr.Item("Type_section") = type_section
        dr.Item("Nom_champ") = nom_champ
        dr.Item("VALEUR_CHAMP") = valeurschamp
        dr.Item("Ref_Sous_Section") = index
        dsPriremex.Tables("T00000034").Rows.Add(dr)


    End Sub
    ''' <summary>
    ''' Layout: four skipped 4-byte words, then a count, then that many 4-byte entries. A
    ''' length-prefixed label and two trailing 4-byte words follow. Each entry adds one row, and the
    ''' label adds one more, in T0000001E or the table named by the caller.
    ''' </summary>
    Private Shared Sub traitement_0000001E(ByVal br As System.IO.BinaryReader, ByVal numero_section As String, ByVal type_section As String, Optional ByVal table As String = "T0000001E")
        Dim compteur_data As Integer = 0
        Dim val_hexa As String
        ' The first four words are read only to step over them; the fifth is the entry count.
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        Dim nbVal As Integer = CInt(CLng("&H" & val_hexa))
        Dim valeur, nom_champ, ref_sous_section As String
        ' The count is checked against the 4-byte words left before any row is added, so an
        ' oversized count throws EndOfStreamException instead of leaving partial rows; with 42
        ' bytes left, 42 \ 4 allows at most 10 entries.
        If nbVal > (br.BaseStream.Length - br.BaseStream.Position) \ 4 Then
            Throw New System.IO.EndOfStreamException()
        End If
        ' Each entry row stores one raw hex word as its value; nom_champ is only set after this
        ' loop, so entry rows do not carry the label.
        While nbVal > 0
            val_hexa = BitConverter.ToString(br.ReadBytes(4))
            val_hexa = Replace(val_hexa, "-", "")
            valeur = val_hexa
            Dim dr As DataRow
            dr = dsPriremex.Tables(table).NewRow
            dr.Item("Numero_section") = numero_section
            dr.Item("Type_section") = type_section
            dr.Item("Nom_champ") = nom_champ
            dr.Item("VALEUR_CHAMP") = valeur
            dr.Item("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables(table).Rows.Add(dr)
            nbVal = nbVal - 1
        End While
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        ' This word is the label length; lire_octets caps it at the bytes left.
        compteur_data = CInt(CLng("&H" & val_hexa))
        valeur = ""
        val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
        val_hexa = Replace(val_hexa, "-", "")
        valeur = hex2xor(val_hexa)
        nom_champ = valeur
        ' Only Nom_champ gets doubled quotes; VALEUR_CHAMP keeps the label as decoded.
        nom_champ = Replace(nom_champ, "'", "''")


        Dim dr_1 As DataRow
        dr_1 = dsPriremex.Tables(table).NewRow
        dr_1.Item("Numero_section") = numero_section
        dr_1.Item("Type_section") = type_section
        dr_1.Item("Nom_champ") = nom_champ
        dr_1.Item("VALEUR_CHAMP") = valeur
        dr_1.Item("Ref_Sous_Section") = ref_sous_section
        dsPriremex.Tables(table).Rows.Add(dr_1)
        ' The two trailing words are read and discarded so the reader ends after the record.
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")


        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
    End Sub
    ''' <summary>
    ''' Follows the same steps as traitement_0000001E, word for word, but always writes to
    ''' T00000025, which gives the same rows as calling traitement_0000001E with table "T00000025".
    ''' </summary>
    Private Shared Sub ImportValueListAlternate(ByVal br As System.IO.BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim compteur_data As Integer = 0
        Dim val_hexa As String
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        Dim nbVal As Integer = CInt(CLng("&H" & val_hexa))
        Dim valeur, nom_champ, ref_sous_section As String

        ' Same guard as traitement_0000001E: the count must fit in the remaining 4-byte words, or
        ' EndOfStreamException is thrown before any row is added.
        If nbVal > (br.BaseStream.Length - br.BaseStream.Position) \ 4 Then
            Throw New System.IO.EndOfStreamException()
        End If
        While nbVal > 0
            val_hexa = BitConverter.ToString(br.ReadBytes(4))
            val_hexa = Replace(val_hexa, "-", "")
            valeur = val_hexa
            Dim dr As DataRow
            dr = dsPriremex.Tables("T00000025").NewRow
            dr.Item("Numero_section") = numero_section
            dr.Item("Type_section") = type_section
            dr.Item("Nom_champ") = nom_champ
            dr.Item("VALEUR_CHAMP") = valeur
            dr.Item("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("T00000025").Rows.Add(dr)
            nbVal = nbVal - 1
        End While
        ' The label length word; the label fills both Nom_champ and VALEUR_CHAMP of one extra row.
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
        compteur_data = CInt(CLng("&H" & val_hexa))
        valeur = ""
        val_hexa = BitConverter.ToString(lire_octets(br, compteur_data))
        val_hexa = Replace(val_hexa, "-", "")
        valeur = hex2xor(val_hexa)
        nom_champ = valeur
        nom_champ = Replace(nom_champ, "'", "''")

        Dim dr_1 As DataRow
        dr_1 = dsPriremex.Tables("T00000025").NewRow
        dr_1.Item("Numero_section") = numero_section
        dr_1.Item("Type_section") = type_section
        dr_1.Item("Nom_champ") = nom_champ
        dr_1.Item("VALEUR_CHAMP") = valeur
        dr_1.Item("Ref_Sous_Section") = ref_sous_section
        dsPriremex.Tables("T00000025").Rows.Add(dr_1)

        ' The two trailing words are consumed only to move the reader past the record.
        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")


        val_hexa = BitConverter.ToString(br.ReadBytes(4))
        val_hexa = Replace(val_hexa, "-", "")
    End Sub
End Class
