' Parses the section records of a binary accounting export. Each routine gets a BinaryReader
' positioned at the start of one section body, together with that section's number and type, and
' reads the body in a fixed order. It adds rows (section number, type, field name, value,
' sub-section reference) to a per-type table of the shared dsPriremex dataset. Words are read as
' raw bytes and turned into uppercase hex strings in file order, so the first byte is the most
' significant. Variable blocks carry a 4-byte length and are read through ReadBlock. Some routines
' store nothing and only advance the reader, so each must consume exactly its record or the next
' record is read at the wrong offset.
Imports System.IO

Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Guards a read of count bytes. A negative count raises ArgumentOutOfRangeException. On a
    ''' seekable stream, a count larger than Length minus Position raises EndOfStreamException
    ''' before any byte is consumed. On a stream that cannot seek, no check is made. Callers also
    ''' pass an entry count times a minimum entry size, so an impossible count fails before any
    ''' entry is read.
    ''' </summary>
    Private Shared Sub EnsureAvailable(br As BinaryReader, count As Long)
        If count < 0 Then Throw New ArgumentOutOfRangeException("count")
        Dim s = br.BaseStream
        If s.CanSeek AndAlso count > s.Length - s.Position Then
            Throw New EndOfStreamException()
        End If
    End Sub

    ''' <summary>
    ''' Checks the length with EnsureAvailable first, so a corrupt length from the file throws
    ''' instead of letting BinaryReader.ReadBytes return fewer bytes at end of stream.
    ''' </summary>
    Private Shared Function ReadBlock(br As BinaryReader, count As Integer) As Byte()
        EnsureAvailable(br, count)
        Return br.ReadBytes(count)
    End Function

    ''' <summary>
    ''' Skips a record of two length-prefixed blocks and a trailing word. Each block is preceded by
    ''' five 4-byte words, and only the fifth is its length. A fifth word of 00000010 makes
    ''' ReadBlock consume 16 bytes. Nothing is stored; the reader moves 44 + L1 + L2 bytes in total.
    ''' </summary>
    Private Shared Sub traitement_0000003C(br As BinaryReader, numero_section As String, type_section As String)
        Dim Lg_champ As Integer = 0

        'LG champ code 00000002
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        ' BitConverter.ToString gives "AA-BB-CC-DD"; dropping the dashes leaves an 8-digit hex
        ' string in file order, so bytes 00 00 00 1C read as 0000001C.
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        ' CLng of "&H" plus the hex string turns 0000001C into 28. The target is an Integer, so a
        ' value above Int32.MaxValue raises OverflowException on assignment, and a negative length
        ' makes ReadBlock throw.
        Lg_champ = CLng("&H" & tmp)
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")


        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Lg_champ = CLng("&H" & tmp)
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")


        ' Trailing word, read only to move past it.
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")


    End Sub

    ''' <summary>
    ''' Reads a skipped word, then a tag that must be 00000002, then an 8-byte name and an 8-byte
    ''' value, both kept as 16-digit hex. With any other tag a message box is shown and the 16 bytes
    ''' are not read, but a row is still added with an empty name. Rows go to T00000038 unless the
    ''' caller names another table.
    ''' </summary>
    Private Shared Sub AddTaggedValueRow(br As BinaryReader, numero_section As String, type_section As String, Optional table As String = "T00000038")
        Dim Nom_champ As String = ""
        Dim val As String
        Dim Ref_Sous_Section As String = ""

        Dim tmp As String = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        If tmp <> "00000002" Then
            MsgBox("attendu 2")
        Else

            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")
            Nom_champ = tmp

            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")
            val = tmp

        End If

        ' The named table of dsPriremex must already exist with the five columns set below;
        ' Ref_Sous_Section is always empty here.
        Dim row = dsPriremex.Tables(table).NewRow
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        row("Nom_champ") = Nom_champ
        row("VALEUR_CHAMP") = val
        row("Ref_Sous_Section") = Ref_Sous_Section
        dsPriremex.Tables(table).Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Skips a list of entries; nothing is stored. Each entry is a 4-byte length, that many bytes,
    ''' then 8 more bytes. The first word is the entry count: 00000002 and 00000003 are written out
    ''' as two and three entries, and any other value runs the loop, so the layout is the same in
    ''' every branch. Tag 00000002 with lengths 5 and 0 consumes 4 + 17 + 12 = 33 bytes.
    ''' </summary>
    Private Shared Sub SkipVariableRecord(br As BinaryReader, numero_section As String, type_section As String)
        Dim Lg_champ As Integer = 0
        Dim tmp As String = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        If tmp = "00000002" Then
            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            Lg_champ = CLng("&H" & tmp)
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")

            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            Lg_champ = CLng("&H" & tmp)
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")
        ElseIf tmp = "00000003" Then
            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            Lg_champ = CLng("&H" & tmp)
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")

            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            Lg_champ = CLng("&H" & tmp)
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")

            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            Lg_champ = CLng("&H" & tmp)
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            tmp = BitConverter.ToString(br.ReadBytes(8))
            tmp = Replace(tmp, "-", "")
        Else
            Dim nbChamps = CLng("&H" & tmp)
            ' Each entry is at least 12 bytes: the length word plus 8 bytes with an empty block. A
            ' count of 00000064 therefore needs 1200 bytes left or raises EndOfStreamException
            ' before the loop. A count of zero skips both the check and the loop.
            If nbChamps > 0 Then EnsureAvailable(br, nbChamps * 12)
            For i = 1 To nbChamps

                tmp = BitConverter.ToString(br.ReadBytes(4))
                tmp = Replace(tmp, "-", "")
                Lg_champ = CLng("&H" & tmp)
                tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
                tmp = Replace(tmp, "-", "")
                tmp = BitConverter.ToString(br.ReadBytes(8))
                tmp = Replace(tmp, "-", "")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads one field entry into T00000026. It skips two leading words and a block of 4 + 4n bytes
    ''' sized by a count n. Then come one or two length-prefixed texts decoded with hex2xor, an
    ''' 8-byte value and a 1-byte check.
    ''' </summary>
    Private Shared Sub ReadFieldEntry(br As BinaryReader, numero_section As String, type_section As String)
        Dim Lg_champ As Integer = 0, Nom_champ As String, Ref_Sous_Section As String
        Dim val, val1, val2, val3 As String
        'SECTION 00000026
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        val = tmp

        'LG champ 
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        ' The block holds the count word plus n 4-byte numbers; with n = 00000003, ReadBlock skips
        ' 16 bytes.
        Lg_champ = 4 + (4 * CLng("&H" & tmp))


        'champs des nombres 
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Lg_champ = CLng("&H" & tmp)
        val1 = ""
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        ' val1 and val2 both keep the first decoded text; val2 becomes the first half of the name.
        val1 = hex2xor(tmp)
        val2 = val1

        '1st
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        ' FFFF8000 in the length slot means there is no second text. The jump skips both the read
        ' and the name assignment, so Nom_champ gets no value from this record.
        If tmp = "FFFF8000" Then
            GoTo suite
        End If
        Lg_champ = CLng("&H" & tmp)
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        val1 = hex2xor(tmp)
        val3 = val1
        ' The name is the two texts joined by a semicolon, so A and B give A;B, and each single
        ' quote is doubled.
        Nom_champ = val2 & ";" & val3
        Nom_champ = Replace(Nom_champ, "'", "''")
suite:

        '04 32 00 00 , 80 D4 00 00
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = BitConverter.ToString(br.ReadBytes(8))
        tmp = Replace(tmp, "-", "")
        val1 = tmp

        tmp = BitConverter.ToString(br.ReadBytes(1))
        tmp = Replace(tmp, "-", "")

        ' The next byte must be 45 or 46; any other byte only shows a message box, and parsing
        ' carries on.
        If tmp <> "45" And tmp <> "46" Then
            MsgBox("erreur 45")
        End If

        'champ VALEUR
        tmp = BitConverter.ToString(br.ReadBytes(4))


        Dim row = dsPriremex.Tables("T00000026").NewRow
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        row("Nom_champ") = Nom_champ
        row("VALEUR_CHAMP") = val1
        row("Ref_Sous_Section") = Ref_Sous_Section
        dsPriremex.Tables("T00000026").Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Reads a 0000001A record: a reference word, a skipped block sized by a count, a label built
    ''' from raw characters, a name and a list of 4-byte values. Each value becomes one row of
    ''' T0000001A with name;label as Nom_champ and the reference word as Ref_Sous_Section. The tail
    ''' fields are then read, and a nonzero word among them goes to AddEtiquetteCol with the label
    ''' and LCol.
    ''' </summary>
    Private Shared Sub traitement_0000001A(br As BinaryReader, numero_section As String, type_section As String, LCol As ArrayList)
        Dim Lg_champ As Integer = 0, val, val1, val3, val4, Nom_champ, val2 As String, nbVal As Integer
        'SECTION 0000001A
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        val2 = tmp

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        ' As in ReadFieldEntry, a count n sizes a skipped block of 4 + 4n bytes.
        Lg_champ = 4 + (4 * CLng("&H" & tmp))

        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))

        'strange ?
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        Lg_champ = CLng("&H" & tmp)
        val = ""
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        ' Each pair of hex digits becomes one character through Chr, without hex2xor, so 41 42
        ' gives "AB". Chr maps codes above 7F through the system ANSI code page.
        For d As Integer = 1 To Len(tmp) Step 2
            val = val & Chr(CLng("&H" & Mid(tmp, d, 2)))
        Next

        val1 = val

        'First --test
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Lg_champ = CLng("&H" & tmp)
        ' A length of 000000FF (255) or more is read and discarded, and the name becomes the fixed
        ' text COMPTE PARASITE instead of a decoded one.
        If Lg_champ >= 255 Then
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            Nom_champ = "COMPTE PARASITE"
        Else
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
            val = hex2xor(tmp)
            Nom_champ = val
            'CHAMP
            Nom_champ = Replace(Nom_champ, "'", "''")
        End If


        'Nombre de champ
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        nbVal = CLng("&H" & tmp)
        ' Each value is one 4-byte word, so at least 4 × nbVal bytes must remain.
        If nbVal > 0 Then EnsureAvailable(br, CLng(nbVal) * 4)
        val = ""
        ' With no values, one row is still written with an empty value, so the record always
        ' leaves a row in T0000001A.
        If nbVal = 0 Then
            Dim row = dsPriremex.Tables("T0000001A").NewRow
            row("Numero_section") = numero_section
            row("Type_section") = type_section
            row("Nom_champ") = Nom_champ & ";" & val1
            row("VALEUR_CHAMP") = val
            row("Ref_Sous_Section") = val2
            dsPriremex.Tables("T0000001A").Rows.Add(row)
        End If
        ' One row per value word, kept as 8-digit hex; nbVal 2 gives two rows with the same name
        ' and reference.
        While nbVal > 0
            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            val = tmp

            Dim row = dsPriremex.Tables("T0000001A").NewRow
            row("Numero_section") = numero_section
            row("Type_section") = type_section
            row("Nom_champ") = Nom_champ & ";" & val1
            row("VALEUR_CHAMP") = val
            row("Ref_Sous_Section") = val2
            dsPriremex.Tables("T0000001A").Rows.Add(row)
            nbVal = nbVal - 1
        End While

        ' Skips a word, then reads two 8-byte values as 16-digit hex into val3 and val4.
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        tmp = BitConverter.ToString(br.ReadBytes(8))
        tmp = Replace(tmp, "-", "")

        val3 = tmp
        tmp = BitConverter.ToString(br.ReadBytes(8))
        tmp = Replace(tmp, "-", "")

        val4 = tmp

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        tmp = BitConverter.ToString(br.ReadBytes(4))
        Dim c As String
        c = Replace(tmp, "-", "")
        ' Only a nonzero word is passed to AddEtiquetteCol, together with the label val1 and the
        ' caller's LCol list.
        If c <> "00000000" Then AddEtiquetteCol(val1, c, LCol)


        ' Two more words are skipped.
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = BitConverter.ToString(br.ReadBytes(4))

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        ' Three optional length-prefixed blocks follow. FFFF8000 in a length slot means the block
        ' is absent and nothing more is read for it; otherwise the block is read and discarded.
        If tmp <> "FFFF8000" Then
            Lg_champ = CLng("&H" & tmp)
            val = ""
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
        End If


        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        If tmp <> "FFFF8000" Then
            Lg_champ = CLng("&H" & tmp)
            val = ""
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
        End If

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        If tmp <> "FFFF8000" Then
            Lg_champ = CLng("&H" & tmp)
            val = ""
            tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
            tmp = Replace(tmp, "-", "")
        End If
    End Sub

    ''' <summary>
    ''' Reads a 0000001F record: a skipped word, then a name and a reference text, both
    ''' length-prefixed and decoded with hex2xor. A count of 4-byte values follows, each giving one
    ''' row. A final decoded text names one more row with an empty value. All rows share the
    ''' reference text; with a count of zero only that last row is written.
    ''' </summary>
    Private Shared Sub traitement_0000001F(br As BinaryReader, numero_section As String, type_section As String)
        Dim Lg_champ As Integer = 0, Nom_champ, val, val2 As String, nbVal As Integer
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")


        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Lg_champ = CLng("&H" & tmp)
        val = ""
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        val = hex2xor(tmp)

        Nom_champ = val
        ' Single quotes are doubled, so l'an becomes l''an.
        Nom_champ = Replace(Nom_champ, "'", "''")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Lg_champ = CLng("&H" & tmp)
        val = ""
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        val2 = hex2xor(tmp)

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        nbVal = CLng("&H" & tmp)
        ' Each value is one 4-byte word, so the check needs 4 × nbVal bytes left.
        If nbVal > 0 Then EnsureAvailable(br, CLng(nbVal) * 4)

        While nbVal > 0

            tmp = BitConverter.ToString(br.ReadBytes(4))
            tmp = Replace(tmp, "-", "")
            val = tmp

            Dim row = dsPriremex.Tables("T0000001F").NewRow
            row("Numero_section") = numero_section
            row("Type_section") = type_section
            row("Nom_champ") = Nom_champ
            row("VALEUR_CHAMP") = val
            row("Ref_Sous_Section") = val2
            dsPriremex.Tables("T0000001F").Rows.Add(row)


            nbVal = nbVal - 1
        End While


        'suite 1F 
        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        'READ N OCTETS
        Lg_champ = CLng("&H" & tmp)
        val = ""
        tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
        tmp = Replace(tmp, "-", "")
        val = hex2xor(tmp)

        Nom_champ = val
        Nom_champ = Replace(Nom_champ, "'", "''")
        val = ""

        ' Written after the loop in every case, with the last decoded text as its name.
        Dim row2 = dsPriremex.Tables("T0000001F").NewRow
        row2("Numero_section") = numero_section
        row2("Type_section") = type_section
        row2("Nom_champ") = Nom_champ
        row2("VALEUR_CHAMP") = val
        row2("Ref_Sous_Section") = val2
        dsPriremex.Tables("T0000001F").Rows.Add(row2)

    End Sub

    ''' <summary>
    ''' Field list, the layout traitement_I00000003 reads: a 4-byte count, then per field a
    ''' length-prefixed XOR name and a tag (1: 4 bytes; 2: 8 bytes; 3: sub-tag 0 and a 4-byte
    ''' reference, or sub-tag 1 and a length-prefixed XOR text). One row per field goes to
    ''' T0000000E, where the account and 0000002E records find it by section number.
    ''' </summary>
    Private Shared Sub traitement_0000000E(br As BinaryReader, numero_section As String, type_section As String)
        traitement_I00000003(br, numero_section, type_section, "T0000000E")
    End Sub

    ''' <summary>
    ''' Analytic section or structure: FFFF8000, a layout tag, a count, then that many entries of a
    ''' 4-byte key and a value. With tag 3 the value is the 00000000 or FFFF8000 marker alone or a
    ''' length-prefixed XOR text; with tags 1, 6 and 4 it is one 4-byte word, kept as FFFF8000 or
    ''' as a decimal number. An unknown tag reads nothing more. One row per entry: key, value.
    ''' </summary>
    Private Shared Sub traitement_0000000D(br As BinaryReader, numero_section As String, type_section As String)
        Dim Lg_champ As Integer = 0, Nom_champ, val, layout As String, nbVal As Integer
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        layout = Replace(tmp, "-", "")
        ' With any other layout the routine returns after only the first two words, leaving the
        ' reader at the count word.
        If layout <> "00000003" And layout <> "00000001" And layout <> "00000006" And layout <> "00000004" Then
            Exit Sub
        End If

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")
        nbVal = CLng("&H" & tmp)
        ' Every entry takes at least a key and a value word.
        If nbVal > 0 Then EnsureAvailable(br, CLng(nbVal) * 8)
        While nbVal > 0
            tmp = BitConverter.ToString(br.ReadBytes(4))
            Nom_champ = Replace(tmp, "-", "")

            tmp = BitConverter.ToString(br.ReadBytes(4))
            val = Replace(tmp, "-", "")
            ' Under layout 3, the markers 00000000 and FFFF8000 stay as the value text; any other
            ' word is a length, and the decoded text it prefixes replaces it.
            If layout = "00000003" Then
                If val <> "00000000" And val <> "FFFF8000" Then
                    Lg_champ = CLng("&H" & val)
                    tmp = BitConverter.ToString(ReadBlock(br, Lg_champ))
                    tmp = Replace(tmp, "-", "")
                    val = hex2xor(tmp)
                End If
            ElseIf val <> "FFFF8000" Then
                ' For layouts 1, 6 and 4 the word becomes decimal, so 0000002A gives "42".
                val = CLng("&H" & val).ToString
            End If

            Dim row = dsPriremex.Tables("T0000000D").NewRow
            row("Numero_section") = numero_section
            row("Type_section") = type_section
            row("Nom_champ") = Nom_champ
            row("VALEUR_CHAMP") = val
            row("Ref_Sous_Section") = ""
            dsPriremex.Tables("T0000000D").Rows.Add(row)
            nbVal = nbVal - 1
        End While
    End Sub

    ''' <summary>
    ''' Account settings: FFFF8000, then the account length as one 4-byte word. One row, whose value
    ''' is that length in decimal, e.g. 0000000A gives "10".
    ''' </summary>
    Private Shared Sub traitement_00000017(br As BinaryReader, numero_section As String, type_section As String)
        ' The first word is consumed without being compared to FFFF8000.
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Dim row = dsPriremex.Tables("T00000017").NewRow
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        row("Nom_champ") = ""
        row("VALEUR_CHAMP") = CLng("&H" & tmp).ToString
        row("Ref_Sous_Section") = ""
        dsPriremex.Tables("T00000017").Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Auxiliary-account settings: FFFF8000, then the section number of the 0000000E field list
    ''' that holds tailleCodeAux. One row, with that section number as Nom_champ.
    ''' </summary>
    Private Shared Sub traitement_0000002E(br As BinaryReader, numero_section As String, type_section As String)
        Dim tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        tmp = BitConverter.ToString(br.ReadBytes(4))
        tmp = Replace(tmp, "-", "")

        Dim row = dsPriremex.Tables("T0000002E").NewRow
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        ' The section number stays as 8-digit hex, unlike traitement_00000017, which converts its
        ' word to decimal.
        row("Nom_champ") = tmp
        row("VALEUR_CHAMP") = ""
        row("Ref_Sous_Section") = ""
        dsPriremex.Tables("T0000002E").Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Value list, the layout traitement_0000001E reads: four skipped 4-byte words, a count, that
    ''' many 4-byte entries, a length-prefixed XOR label and two trailing words. One row per entry
    ''' and one for the label, in T00000016.
    ''' </summary>
    Private Shared Sub traitement_00000016(br As BinaryReader, numero_section As String, type_section As String)
        traitement_0000001E(br, numero_section, type_section, "T00000016")
    End Sub

    ''' <summary>
    ''' Value list, read as for 00000016; rows go to T00000018.
    ''' </summary>
    Private Shared Sub traitement_00000018(br As BinaryReader, numero_section As String, type_section As String)
        traitement_0000001E(br, numero_section, type_section, "T00000018")
    End Sub

    ''' <summary>
    ''' Tagged value, the layout AddTaggedValueRow reads: a skipped word, the tag 00000002, an
    ''' 8-byte name and an 8-byte value, all kept as hex. One row in T00000023.
    ''' </summary>
    Private Shared Sub traitement_00000023(br As BinaryReader, numero_section As String, type_section As String)
        ' Passing T00000023 replaces AddTaggedValueRow's default table T00000038.
        AddTaggedValueRow(br, numero_section, type_section, "T00000023")
    End Sub

    ''' <summary>
    ''' Tagged value, read as for 00000023; the row goes to T00000039.
    ''' </summary>
    Private Shared Sub traitement_00000039(br As BinaryReader, numero_section As String, type_section As String)
        AddTaggedValueRow(br, numero_section, type_section, "T00000039")
    End Sub

    ''' <summary>
    ''' Dated list, the layout traitement_I00000002 reads: a layout word, a count, then per entry a
    ''' date word and a value (with layout 3 a length-prefixed XOR text). One row per entry in
    ''' T00000028.
    ''' </summary>
    Private Shared Sub traitement_00000028(br As BinaryReader, numero_section As String, type_section As String)
        traitement_I00000002(br, numero_section, type_section, "T00000028")
    End Sub

End Class
