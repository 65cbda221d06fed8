' Parses three kinds of binary records from a shared BinaryReader into tables of the shared
' dataset dsPriremex. traitement_0000001B, traitement_0000001C and traitement_0000001D each read
' their record field by field in stream order and add rows to the table named after them. Every
' 4-byte field is turned into uppercase hex text by BitConverter.ToString and hyphen removal, then
' parsed with CLng("&H"...), so counts and lengths are read most-significant byte first. Text
' fields are length-prefixed and decoded either byte by byte with Chr or through hex2xor. Each
' routine leaves the reader positioned after the bytes it consumed.
Partial Public Class ExportPRIREMEX

    'Dataset de recuperation des données

    Private Shared Sub traitement_0000001B(br As System.IO.BinaryReader, numero_section As String, type_section As String)

        ' Reads a skipped field, the sub-section reference, a counted block, the account number
        ' and the label. It then reads nbVal 4-byte values and writes one T0000001B row per value,
        ' or a single row when nbVal is zero. Trailing fields are consumed last, so the reader is
        ' left after them.
        Dim part_length As Integer = 0
        ' The first 4 bytes are consumed without being kept.
        Dim Michaine As String = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        ' Kept as the 8-digit hex text of the raw bytes, not as a number, and stored unchanged in
        ' Ref_Sous_Section of every row.
        Dim ref_sous_section As String = Michaine

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        ' The count field gives a number of 4-byte entries plus a 4-byte header: a count of
        ' 00000003 makes 4 + 4*3 = 16 bytes, which the next read skips.
        part_length = 4 + 4 * CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")

        ' Byte length of the account number; a length of zero gives an empty string, since the
        ' loop below then does not run.
        part_length = CLng("&H" & Michaine)
        Dim Mich1 As String = ""
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        ' Each pair of hex digits becomes one character through Chr: bytes 41 42 give "4142" and
        ' then "AB".
        For j As Integer = 1 To Len(Michaine) Step 2
            Mich1 = Mich1 & Chr(CLng("&H" & Mid(Michaine, j, 2)))
        Next
        Dim numero_compte As String = Mich1

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)
        ' Single quotes are doubled in libelle only; Mich1 keeps the undoubled hex2xor result,
        ' which the nbVal = 0 row below stores as its value.
        Dim libelle As String = Replace(Mich1, "'", "''")


        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")

        ' Number of 4-byte values that follow; each one becomes one row.
        Dim nbVal As Integer = CLng("&H" & Michaine)

        ' With no values a single row is still added, and its VALEUR_CHAMP is the label text still
        ' held in Mich1 rather than an 8-digit hex value.
        If nbVal = 0 Then
            'on créer un enregistrement
            Dim dr As DataRow

            ' T0000001B must already exist in dsPriremex with these five columns, or building the
            ' row fails.
            dr = dsPriremex.Tables("T0000001B").NewRow()
            dr("Numero_section") = numero_section
            dr("Type_section") = type_section
            ' Nom_champ packs label and account number as "label;number", the same in every row of
            ' this record.
            dr("Nom_champ") = libelle & ";" & numero_compte
            dr("VALEUR_CHAMP") = Mich1
            dr("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("T0000001B").Rows.Add(dr)


        End If

        ' Stops early at the end of the stream even if fewer than nbVal values were read, so a
        ' truncated record yields fewer rows.
        While nbVal > 0 AndAlso br.BaseStream.Position < br.BaseStream.Length
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            ' Each value is stored as its 8-digit hex text: bytes 00 00 01 F4 give "000001F4".
            Mich1 = Michaine

            Dim dr As DataRow

            dr = dsPriremex.Tables("T0000001B").NewRow()
            dr("Numero_section") = numero_section
            dr("Type_section") = type_section
            dr("Nom_champ") = libelle & ";" & numero_compte
            dr("VALEUR_CHAMP") = Mich1
            dr("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("T0000001B").Rows.Add(dr)
            nbVal = nbVal - 1
        End While

        ' After the values, fields of 4, 8 and 8 bytes and then six 4-byte fields are consumed,
        ' and none of them is kept.
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(8))
        Michaine = Replace(Michaine, "-", "")


        Michaine = System.BitConverter.ToString(br.ReadBytes(8))
        Michaine = Replace(Michaine, "-", "")


        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        ' The sixth 4-byte field is a length prefix unless it equals FFFF8000, in which case no
        ' text follows and nothing more is read for it.
        If Michaine <> "FFFF8000" Then
            part_length = CLng("&H" & Michaine)
            Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
            Michaine = Replace(Michaine, "-", "")
            Mich1 = hex2xor(Michaine)
        End If
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        ' The next optional text field follows the same FFFF8000 rule.
        If Michaine <> "FFFF8000" Then
            part_length = CLng("&H" & Michaine)
            Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
            Michaine = Replace(Michaine, "-", "")
            Mich1 = hex2xor(Michaine)
        End If

        ' Three more length-prefixed text fields are always present and are read through hex2xor
        ' to move the reader past them.
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)


    End Sub

    Private Shared Sub traitement_0000001C(br As System.IO.BinaryReader, numero_section As String, type_section As String)

        ' Uses the same leading layout as traitement_0000001B, but the Chr-decoded text is
        ' code_journal. It then reads a 4-byte type code and a flag byte that selects how the
        ' optional contrepartie field is laid out. It writes exactly one row to T0000001C.
        Dim part_length As Integer = 0
        Dim Michaine As String = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Dim ref_sous_section As String = Michaine

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = 4 + 4 * CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")

        part_length = CLng("&H" & Michaine)
        Dim Mich1 As String = ""
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        For j As Integer = 1 To Len(Michaine) Step 2
            Mich1 = Mich1 & Chr(CLng("&H" & Mid(Michaine, j, 2)))
        Next
        ' Decoded byte by byte with Chr like the account number in traitement_0000001B, and used
        ' as Nom_champ.
        Dim code_journal As String = Mich1

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)
        ' libelle is not quote-doubled here; doubling is applied once to the combined value before
        ' the row is written.
        Dim libelle As String = Mich1

        ' 8 bytes are skipped, then the 4-byte type code is read.
        Michaine = System.BitConverter.ToString(br.ReadBytes(8))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")

        ' Known codes map to short labels: 00000054 gives BQ and the cases below give OD, AC, VT,
        ' AN and SIT. Any other code is kept as its hex text, so 00000099 stays "00000099".
        If Michaine <> "00000054" Then
            Select Case Michaine
                Case "0000004F"
                    Mich1 = "OD"
                Case "00000041"
                    Mich1 = "AC"
                Case "00000056"
                    Mich1 = "VT"
                Case "0000004E"
                    Mich1 = "AN"
                Case "00000050"
                    Mich1 = "SIT"
                Case Else
                    Mich1 = Michaine
            End Select
        Else
            Mich1 = "BQ"
        End If

        Dim type_journal As String = Mich1

        ' Fields of 4, 8, 8 and 4 bytes are skipped, then a single flag byte decides which of
        ' three layouts follows.
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(8))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(8))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(1))
        Michaine = Replace(Michaine, "-", "")

        Dim contrepartie As String

        ' Flag 45: three 4-byte fields are skipped and the fourth is a length prefix; 00000000 or
        ' FFFF8000 means there is no text and contrepartie is empty.
        If Michaine = "45" Then
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            If Michaine <> "00000000" And Michaine <> "FFFF8000" Then
                part_length = CLng("&H" & Michaine)
                Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
                Michaine = Replace(Michaine, "-", "")
                Mich1 = hex2xor(Michaine)
                contrepartie = Mich1
            Else
                contrepartie = ""
            End If

        ElseIf Michaine = "4E" Then
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            ' Flag 4E: after three skipped fields the position is saved before the possible length
            ' prefix is read, so those 4 bytes can be handed back to the stream.
            Dim pos As Long = br.BaseStream.Position
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")

            contrepartie = ""
            If Michaine <> "00000000" And Michaine <> "FFFF8000" Then
                ' A value equal to numero_section read as hex plus one is not treated as a length.
                ' The reader seeks back to pos, so those bytes stay unread and contrepartie stays
                ' empty. For example, numero_section "0000000A" (10) makes a field of 0000000B
                ' rewind. numero_section must be valid hex text, or CLng throws.
                If CLng("&H" & Michaine) <> CLng("&H" & numero_section) + 1 Then
                    part_length = CLng("&H" & Michaine)
                    Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
                    Michaine = Replace(Michaine, "-", "")
                    Mich1 = hex2xor(Michaine)
                    contrepartie = Mich1
                Else
                    br.BaseStream.Seek(pos, System.IO.SeekOrigin.Begin)


                End If
            End If
        Else
            ' Any other flag uses the same layout as flag 45: four 4-byte fields, the last being
            ' an optional length prefix.
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            contrepartie = ""
            If Michaine <> "00000000" And Michaine <> "FFFF8000" Then
                part_length = CLng("&H" & Michaine)
                Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
                Michaine = Replace(Michaine, "-", "")
                Mich1 = hex2xor(Michaine)
                contrepartie = Mich1

            End If
        End If

        ' The stored value is "libelle;type_journal;contrepartie", for example "label;BQ;" when no
        ' contrepartie was read, with single quotes doubled across the whole string.
        Mich1 = libelle & ";" & type_journal & ";" & contrepartie
        Dim valeur_champ As String
        valeur_champ = Replace(Mich1, "'", "''")
        Dim dr As DataRow

        ' One row per record, unlike the one-row-per-value tables filled by the other two
        ' routines.
        dr = dsPriremex.Tables("T0000001C").NewRow()
        dr("Numero_section") = numero_section
        dr("Type_section") = type_section
        dr("Nom_champ") = code_journal
        dr("VALEUR_CHAMP") = valeur_champ
        dr("Ref_Sous_Section") = ref_sous_section
        dsPriremex.Tables("T0000001C").Rows.Add(dr)


    End Sub

    Private Shared Sub traitement_0000001D(br As System.IO.BinaryReader, numero_section As String, type_section As String)

        ' Reads the same leading layout as traitement_0000001B, but appends the hex2xor label to
        ' the Chr-decoded text, so Nom_champ becomes "nom_champ;label". It writes one T0000001D
        ' row per 4-byte value, or one row with 00000000 when the count is zero. A flag byte at
        ' the end decides how many trailing bytes are consumed.
        Dim part_length As Integer = 0
        Dim Michaine As String = System.BitConverter.ToString(br.ReadBytes(4))
        Dim nbVal As Integer = 0

        Michaine = Replace(Michaine, "-", "")
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        Dim ref_sous_section As String = Michaine

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        ' Same count-based skip as in traitement_0000001B: 4 + 4 * count bytes.
        part_length = 4 + 4 * CLng("&H" & Michaine)

        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))

        Michaine = Replace(Michaine, "-", "")

        part_length = CLng("&H" & Michaine)

        Dim Mich1 As String = ""
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        For j As Integer = 1 To Len(Michaine) Step 2
            Mich1 = Mich1 & Chr(CLng("&H" & Mid(Michaine, j, 2)))

        Next

        Dim nom_champ As String = Mich1
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        part_length = CLng("&H" & Michaine)
        Michaine = System.BitConverter.ToString(LireOctets(br, part_length))
        Michaine = Replace(Michaine, "-", "")
        Mich1 = hex2xor(Michaine)
        ' Neither part is quote-doubled here, unlike in the other two routines.
        nom_champ = nom_champ & ";" & Mich1

        Dim valeur As String = ""
        Michaine = System.BitConverter.ToString(br.ReadBytes(4))
        Michaine = Replace(Michaine, "-", "")
        nbVal = CLng("&H" & Michaine)

        If nbVal = 0 Then
            'on créer un enregistrement
            Dim dr As DataRow

            dr = dsPriremex.Tables("T0000001D").NewRow()
            dr("Numero_section") = numero_section
            dr("Type_section") = type_section
            dr("Nom_champ") = nom_champ
            ' Zero values still produce one row, holding the literal "00000000", the same 8-digit
            ' form the loop stores.
            dr("VALEUR_CHAMP") = "00000000"
            dr("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("T0000001D").Rows.Add(dr)
        End If

        ' Stops at the end of the stream, as in traitement_0000001B, so a truncated record yields
        ' fewer rows.
        While nbVal > 0 AndAlso br.BaseStream.Position < br.BaseStream.Length
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            valeur = Michaine

            Dim dr As DataRow

            dr = dsPriremex.Tables("T0000001D").NewRow()
            dr("Numero_section") = numero_section
            dr("Type_section") = type_section
            dr("Nom_champ") = nom_champ
            dr("VALEUR_CHAMP") = valeur
            dr("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("T0000001D").Rows.Add(dr)


            nbVal = nbVal - 1
        End While


        ' After the values, 12, 8, 8 and 4 bytes are skipped before the single flag byte is read.
        Michaine = System.BitConverter.ToString(br.ReadBytes(12))

        Michaine = System.BitConverter.ToString(br.ReadBytes(8))

        Michaine = System.BitConverter.ToString(br.ReadBytes(8))

        Michaine = System.BitConverter.ToString(br.ReadBytes(4))

        Michaine = System.BitConverter.ToString(br.ReadBytes(1))
        Michaine = Replace(Michaine, "-", "")

        ' Flags 45 and 46 consume three more 4-byte fields and end the record.
        If Michaine = "45" OrElse Michaine = "46" Then
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Exit Sub
        ElseIf Michaine = "4E" Then
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            ' Flag 4E: after two skipped fields the position is saved, so the third field can be
            ' handed back.
            Dim pos As Long = br.BaseStream.Position
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            ' The third field is consumed only when it is 00000000 or 00000001; any other value
            ' makes the reader seek back, so those 4 bytes are read again by whatever reads next.
            If Michaine <> "00000000" And Michaine <> "00000001" Then
                br.BaseStream.Seek(pos, System.IO.SeekOrigin.Begin)

                Exit Sub
            End If

        Else
            ' Any other flag consumes three 4-byte fields, the same as flags 45 and 46.
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")
            Michaine = System.BitConverter.ToString(br.ReadBytes(4))
            Michaine = Replace(Michaine, "-", "")

            Exit Sub
        End If
    End Sub

End Class
