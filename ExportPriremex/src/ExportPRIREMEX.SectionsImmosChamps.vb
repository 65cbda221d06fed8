Imports System.IO
Partial Public Class ExportPRIREMEX

    Private Shared Sub SkipHeaderSection(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String

        Dim taille As Integer

        taille = 0
        Dim j As Integer
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFF980FF
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The third word is checked against FFFF8000. A mismatch only shows a message box that
        ' waits to be dismissed; reading then goes on from the same position, so later counts come
        ' from wherever the stream now is.
        If hexValue <> "FFFF8000" Then
            MsgBox("anomalie")
        End If
        'entete champ 
        '00000930
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The fourth word is checked against 00000003 here, with the same message-box-only
        ' handling.
        If hexValue <> "00000003" Then
            MsgBox("anomalie")
        End If
        'découpage champ
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The fifth word is a count of 4-byte words to skip. For example, "00000003" skips 12
        ' bytes, and "00000000" makes the For loop run no times.
        taille = CLng("&H" & hexValue)
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next j
        ' entete champ 
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' After the first list, a zero word is expected, and then two more count-prefixed lists
        ' follow, each skipped the same way.
        If hexValue <> "00000000" Then
            MsgBox("anomalie")
        End If
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This is the second list. The count word and that many words are consumed, so a count of
        ' 2 advances 12 bytes in all.
        taille = CLng("&H" & hexValue)
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next j
        ' entete de champ 
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This is the third and last list. After it the stream sits just past the header, and
        ' nothing has been stored.
        taille = CLng("&H" & hexValue)
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next j

    End Sub

    ''' <summary>
    ''' The routine reads a sub-section whose only variable parts are a skipped list and a
    ''' length-prefixed value. The value bytes are consumed to keep the stream aligned, and no row
    ''' is added to any table.
    ''' </summary>
    Private Shared Sub traitement_I0000000F(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String
        Dim valeur_champ As String

        Dim taille As Integer

        taille = 0
        Dim j As Integer
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF980F
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This is the same check as in SkipHeaderSection: a message box on mismatch, with no
        ' change to what is read next.
        If hexValue <> "FFFF8000" Then
            MsgBox("anomalie")
        End If
        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'découpage champ
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This is a count of 4-byte words to skip. The loop reads exactly that many words, with
        ' nothing between the count and the list.
        taille = CLng("&H" & hexValue)
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next j
        ' entete champ 
        'valeur champ
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        ' One word is consumed between the list and the value's length word.
        hexValue = Replace(hexValue, "-", "")

        ' TYPE MOUVEMENT
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The length word gives the byte count of the value itself, not a word count. For example,
        ' "00000005" reads 5 bytes, which become a 10-digit hex string.
        taille = CLng("&H" & hexValue)
        valeur_champ = System.BitConverter.ToString(br.ReadBytes(taille))
        valeur_champ = Replace(valeur_champ, "-", "")

        'entete champ 
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        ' A closing word is read so the stream ends just past this sub-section.
        hexValue = Replace(hexValue, "-", "")

    End Sub

    ''' <summary>
    ''' The routine reads the same byte layout as traitement_I0000000F, word for word, and likewise
    ''' adds no row.
    ''' </summary>
    Private Shared Sub traitement_I0000000E(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String
        Dim valeur_champ As String
        Dim taille As Integer

        taille = 0
        Dim j As Integer
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF980F
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        If hexValue <> "FFFF8000" Then
            MsgBox("anomalie")
        End If
        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'découpage champ
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        taille = CLng("&H" & hexValue)
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next j
        ' entete champ 
        'valeur champ
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")

        ' TYPE MOUVEMENT
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' As in traitement_I0000000F, this is a byte length, so ReadBytes takes exactly that many
        ' bytes. At the end of the stream, ReadBytes returns fewer bytes and the hex string is
        ' shorter.
        taille = CLng("&H" & hexValue)
        valeur_champ = System.BitConverter.ToString(br.ReadBytes(taille))
        valeur_champ = Replace(valeur_champ, "-", "")

        'entete champ 
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")

    End Sub

    ''' <summary>
    ''' The routine consumes exactly six 4-byte words, 24 bytes, and reads no count from the data,
    ''' so the amount skipped does not depend on the file contents.
    ''' </summary>
    Private Shared Sub SkipFixedSection(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String

        Dim taille As Integer

        taille = 0
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF9801
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' A mismatch only shows a message box. The remaining words are still read.
        If hexValue <> "FFFF8000" Then
            MsgBox("anomalie")
        End If
        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'découpage champ
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The sixth word ends the section; there is no list to skip here.
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")

    End Sub

    ''' <summary>
    ''' Like the other field routines above, this one only advances the stream. The value it decodes
    ''' with hex2xor is not written to any table.
    ''' </summary>
    Private Shared Sub traitement_I00000009(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String
        Dim valeur_champ As String

        Dim taille As Integer

        Dim nom_champ As String
        taille = 0
        Dim j As Integer
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF9809
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' On a mismatch only the first 12 bytes have been read. The rest of the sub-section is
        ' left in the stream for the caller's next read.
        If hexValue <> "FFFF8000" Then
            MsgBox("anomalie")
        Else
            'entete champ 
            '00000900
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            nom_champ = hexValue
            'découpage champ
            'FFFF8000
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            ' One extra word follows the count before the listed words, so count n consumes n + 1
            ' words. For example, count 2 reads 12 bytes after the count word.
            taille = CLng("&H" & hexValue)
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            For j = 0 To taille - 1
                hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            Next j

            ' entete champ    0000954E
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            'valeur champ
            If hexValue <> "FFFF8000" Then ' FFFF8000 marks a null value
                taille = CLng("&H" & hexValue)
                hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
                hexValue = Replace(hexValue, "-", "")
                valeur_champ = hex2xor(hexValue)
            End If

            ' entete champ 00009764
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")

        End If
    End Sub

    ''' <summary>
    ''' The routine reads one field sub-section and adds one row to I00000011. Nom_champ holds a
    ''' decoded nature text plus a raw usage word, VALEUR_CHAMP holds the list of ids, and
    ''' Ref_Sous_Section holds the fourth header word.
    ''' </summary>
    Private Shared Sub ImportFieldValues(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String
        Dim valeur_champ As String

        Dim taille As Integer
        Dim dr_I00000011 As System.Data.DataRow

        Dim nom_champ As String
        Dim nom_champ_reel As String
        Dim ch As String
        Dim PPP As String
        Dim j As Integer
        taille = 0
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF9811
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' A mismatch here returns at once with no row added, leaving the stream 12 bytes into the
        ' sub-section.
        If hexValue <> "FFFF8000" Then
            Exit Sub
        End If

        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        nom_champ = hexValue
        ' The fourth header word is kept raw and becomes the row's Ref_Sous_Section.
        nom_champ_reel = hexValue
        'découpage champ
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        taille = CLng("&H" & hexValue)
        ' As in traitement_I00000009, one word sits between the count and the listed words, so
        ' count n consumes n + 1 words.
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        Next j
        'entete champ Nature de l'article

        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'valeur champ
        valeur_champ = ""
        If hexValue <> "FFFF8000" Then
            taille = CLng("&H" & hexValue)
            hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
            hexValue = Replace(hexValue, "-", "")
            valeur_champ = hex2xor(hexValue)
        End If
        ' entete  utiliation de l'article

        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The usage word is appended as raw hex. With a null nature the name is just a semicolon
        ' followed by 8 hex digits, such as ";0000000A".
        valeur_champ = valeur_champ & ";" & hexValue

        'entete champ    95A6
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'valeur champ
        taille = CLng("&H" & hexValue)
        ' PPP records whether the list has exactly one id. A count of 0 leaves ch empty, and lists
        ' of 2 or more ids keep their semicolon separators.
        If taille = 1 Then
            PPP = CStr(1)

        Else
            PPP = CStr(0)
        End If
        ch = ""
        For j = 0 To taille - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            ch = ch & ";" & hexValue
        Next j
        ' Drops the separator before the first id, so the list reads id1;id2.
        ch = Mid(ch, 2)
        If PPP = 1 Then
            ' With one id, the value is its 8 hex digits alone, such as "0000012C".
            ch = Replace(ch, ";", "")
        End If

        ' The row goes into the I00000011 table of the shared dsPriremex dataset; each storing
        ' routine here writes to a table named after its section.
        dr_I00000011 = dsPriremex.Tables("I00000011").NewRow
        dr_I00000011("Numero_section") = numero_section
        dr_I00000011("Type_section") = type_section
        dr_I00000011("Nom_champ") = valeur_champ
        dr_I00000011("VALEUR_CHAMP") = ch
        dr_I00000011("Ref_Sous_Section") = nom_champ_reel
        dsPriremex.Tables("I00000011").Rows.Add(dr_I00000011)

    End Sub

    ''' <summary>
    ''' The routine reads exactly three 4-byte words, 12 bytes, with no header or count, and stores
    ''' them as raw hex in a single I00000005 row: the first as Nom_champ and the other two as the
    ''' two values.
    ''' </summary>
    Private Shared Sub traitement_I00000005(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String

        Dim taille As Integer
        Dim dr_I00005 As System.Data.DataRow

        Dim nom_champ_reel As String
        Dim valeur_champ As String
        Dim valeur_champ2 As String
        taille = 0
        ' entete de champ       '00009503
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        nom_champ_reel = hexValue
        'valeur champ
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        valeur_champ = hexValue
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        valeur_champ2 = hexValue
        dr_I00005 = dsPriremex.Tables("I00000005").NewRow
        dr_I00005("Numero_section") = numero_section
        dr_I00005("Type_section") = type_section
        dr_I00005("Nom_champ") = nom_champ_reel
        dr_I00005("VALEUR_CHAMP") = valeur_champ
        dr_I00005("VALEUR_CHAMP2") = valeur_champ2
        dsPriremex.Tables("I00000005").Rows.Add(dr_I00005)

    End Sub

    ''' <summary>
    ''' The routine reads a count word and then that many name/value entries, adding one row per
    ''' entry. The optional table argument sends the rows to another table with the same columns,
    ''' which must exist in dsPriremex.
    ''' </summary>
    Public Shared Sub traitement_I00000003(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String, Optional ByVal table As String = "I00000003")
        Dim hexValue As String
        Dim taille As Integer
        Dim nb_sous_sous_sections As Integer = 0
        Dim dr_i00003 As DataRow
        Dim nom_champ As String
        Dim ch, ref_sous_section As String
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The first word is the entry count. For example, "00000002" gives two passes, and a count
        ' of 0 adds no rows.
        nb_sous_sous_sections = CLng("&H" & hexValue)
        While nb_sous_sous_sections > 0
            ' ch and ref_sous_section are reset on each pass, so one entry's value never carries
            ' into the next row.
            ch = ""
            ref_sous_section = ""
            'entete du champ nom_champ
            'xxxxxxxx
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            ' Each entry starts with the byte length of its name, and those bytes are decoded with
            ' hex2xor.
            taille = CLng("&H" & hexValue)
            ' valeur champ
            hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
            hexValue = Replace(hexValue, "-", "")
            nom_champ = hex2xor(hexValue)
            'entete du champ valeur_champ
            'xxxxxxxx
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            ' The next word is a type tag that decides how many bytes the value takes.
            Select Case hexValue
                Case "00000001"
                    'valeur champ
                    hexValue = System.BitConverter.ToString(br.ReadBytes(4))
                    hexValue = Replace(hexValue, "-", "")
                    ch = hexValue
                Case "00000002"
                    ' Type 2 values are 8 bytes and are stored as 16 hex digits.
                    hexValue = System.BitConverter.ToString(br.ReadBytes(8))
                    hexValue = Replace(hexValue, "-", "")
                    ch = hexValue
                Case "00000003"
                    'entete du champ Référence de la sous-section
                    'xxxxxxxx
                    hexValue = System.BitConverter.ToString(br.ReadBytes(4))
                    hexValue = Replace(hexValue, "-", "")
                    ' Type 3 has a sub-tag. 0 means the value is null and a reference word
                    ' follows; 1 means a length-prefixed text follows. Any other sub-tag reads
                    ' nothing more and leaves both value and reference empty.
                    Select Case hexValue
                        Case "00000000"
                            ' La valeur du champ "Référence de la sous-section" est nulle.

                            'entete du champ Code de référence de la sous-section
                            'xxxxxxxx
                            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
                            hexValue = Replace(hexValue, "-", "")

                            ' For a null value, the reference word fills Ref_Sous_Section and
                            ' VALEUR_CHAMP stays empty.
                            ref_sous_section = hexValue
                        Case "00000001"
                            'entete du champ Référence de la sous-section
                            'xxxxxxxx
                            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
                            hexValue = Replace(hexValue, "-", "")
                            taille = CLng("&H" & hexValue)

                            ' valeur champ Référence de la sous-section
                            hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
                            hexValue = Replace(hexValue, "-", "")
                            ch = hex2xor(hexValue)

                    End Select
                ' An unrecognised tag is taken to be followed by one 4-byte word, stored as raw
                ' hex.
                Case Else
                    'valeur champ
                    hexValue = System.BitConverter.ToString(br.ReadBytes(4))
                    hexValue = Replace(hexValue, "-", "")
                    ch = hexValue
            End Select
            ' The count is decremented before the row is built; this entry's row is still added on
            ' the same pass.
            nb_sous_sous_sections = nb_sous_sous_sections - 1
            ' Single quotes in the value are doubled, so l'actif becomes l''actif. The name is
            ' stored as decoded.
            ch = Replace(ch, "'", "''")
            dr_i00003 = dsPriremex.Tables(table).NewRow
            dr_i00003("Numero_section") = numero_section
            dr_i00003("Type_section") = type_section
            dr_i00003("Nom_champ") = nom_champ
            dr_i00003("VALEUR_CHAMP") = ch
            dr_i00003("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables(table).Rows.Add(dr_i00003)

        End While
    End Sub

    ''' <summary>
    ''' The routine reads one fixed layout with two skipped word lists and several length-prefixed
    ''' texts. It adds a single I0000000A row that keeps the texts and the raw words between them as
    ''' two semicolon-joined lists.
    ''' </summary>
    Public Shared Sub traitement_I0000000A(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)

        Dim hexValue As String
        Dim valeur_champ As String
        Dim code_banque As String

        Dim taille As Integer
        Dim k As Integer = 0
        Dim nb_sous_sous_sections As Integer
        Dim dr_I0000000A As System.Data.DataRow
        Dim cus As String
        Dim Ref_1, Ref_2, Ref_3 As String

        Dim ref_sous_section As String
        ' entete de sous-section 
        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' entete de champ
        ' 00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'FFFF9810
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")

        ' The fourth header word becomes Ref_Sous_Section.
        ref_sous_section = hexValue ' fin sous section

        'FFFF8000
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This is the count of 4-byte words skipped before the code text; a count of 0 makes the
        ' loop run no times.
        nb_sous_sous_sections = CLng("&H" & hexValue)
        For k = 0 To nb_sous_sous_sections - 1

            ' entete champ 
            ' 00000900
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
            ' entete champ 
            ' 00009502
        Next k
        'entete champ 
        'valeur champ
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' One word is skipped before this one, which is either the null marker or the byte length
        ' of the code text.
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' With the marker, no text bytes are read and code_banque is not assigned.
        If hexValue <> "FFFF8000" Then ' not "Cette valeur est nulle
            taille = CLng("&H" & hexValue)
            valeur_champ = System.BitConverter.ToString(br.ReadBytes(taille))
            valeur_champ = Replace(valeur_champ, "-", "")
            code_banque = hex2xor(valeur_champ)
        End If
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' The three words after the code are stored raw in Ref_1, Ref_2 and Ref_3, in stream
        ' order.
        Ref_1 = hexValue
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        Ref_2 = hexValue
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        Ref_3 = hexValue
        'entete champ 
        '00000900
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This second skipped list is again a count followed by that many 4-byte words.
        nb_sous_sous_sections = CLng("&H" & hexValue)
        For k = 0 To nb_sous_sous_sections - 1
            hexValue = System.BitConverter.ToString(br.ReadBytes(4))
            hexValue = Replace(hexValue, "-", "")
        Next k
        'entete champ 
        '00009508
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        'valeur champ
        'FFFF9156
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' From here, three length-prefixed texts alternate with raw words. The texts are joined
        ' into valeur_champ and the words into cus, so three of each give, for example, "a;b;c"
        ' and "w1;w2;w3".
        taille = CLng("&H" & hexValue)
        valeur_champ = System.BitConverter.ToString(br.ReadBytes(taille))
        valeur_champ = Replace(valeur_champ, "-", "")
        valeur_champ = hex2xor(valeur_champ)

        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        cus = hexValue

        'FFFF9154
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        ' This length word has no null-marker check; it is always read as a byte count, as are the
        ' other two text lengths.
        taille = CLng("&H" & hexValue)
        hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
        hexValue = Replace(hexValue, "-", "")
        valeur_champ = valeur_champ & ";" & hex2xor(hexValue)

        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")

        cus = cus & ";" & hexValue
        'valeur champ
        'FFFF9156
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        taille = CLng("&H" & hexValue)
        hexValue = System.BitConverter.ToString(br.ReadBytes(taille))
        hexValue = Replace(hexValue, "-", "")
        valeur_champ = valeur_champ & ";" & hex2xor(hexValue)

        'FFFF9152
        hexValue = System.BitConverter.ToString(br.ReadBytes(4))
        hexValue = Replace(hexValue, "-", "")
        cus = cus & ";" & hexValue
        dr_I0000000A = dsPriremex.Tables("I0000000A").NewRow
        dr_I0000000A("Numero_section") = numero_section
        dr_I0000000A("Type_section") = type_section
        ' Nom_champ holds the joined texts and VALEUR_CHAMP the joined raw words, while the
        ' decoded code goes to NUMERO_IMMO.
        dr_I0000000A("Nom_champ") = valeur_champ
        dr_I0000000A("VALEUR_CHAMP") = cus
        dr_I0000000A("NUMERO_IMMO") = code_banque
        dr_I0000000A("Ref_Sous_Section") = ref_sous_section
        dr_I0000000A("Ref_1") = Ref_1
        dr_I0000000A("Ref_2") = Ref_2
        dr_I0000000A("Ref_3") = Ref_3


        dsPriremex.Tables("I0000000A").Rows.Add(dr_I0000000A)

    End Sub

End Class
