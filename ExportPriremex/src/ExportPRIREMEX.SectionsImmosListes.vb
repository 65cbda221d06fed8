' Decodes several list-shaped section bodies from a binary stream into rows of the shared
' dsPriremex DataSet. Each traitement_ routine reads its section straight from the BinaryReader it
' is given, so it must be called with the reader positioned at the start of that section's body,
' and the bytes it consumes decide where the next section begins. Words are read as 4 bytes and
' turned into 8-character hex strings in file byte order, so bytes 00 00 00 03 become "00000003".
' Element counts go through LireCompte, which rejects a count whose elements cannot fit in what
' remains of a seekable stream. Every row written uses the same five columns: Numero_section,
' Type_section, Nom_champ, VALEUR_CHAMP and Ref_Sous_Section.
Imports System.IO

Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Reads two leading words, then an element count, then one 4-byte word per element. Each
    ''' element becomes a row whose Ref_Sous_Section holds the word as hex, with empty Nom_champ and
    ''' VALEUR_CHAMP.
    ''' </summary>
    Public Shared Sub traitement_I00000004(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim num1 As String
        Dim num As Integer = 0
        Dim str6, Ref_ssSection As String
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' Only the third word read here is used, as the element count; the first two just move the
        ' reader forward.
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' Each element is 4 bytes, so a count of 5 needs at least 20 bytes left in a seekable
        ' stream.
        num = LireCompte(br, str5, 4)
        While (num > 0)
            str5 = BitConverter.ToString(br.ReadBytes(4))
            str5 = Replace(str5, "-", "")
            Ref_ssSection = str5
            str6 = ""
            num1 = ""

            Dim row As DataRow = dsPriremex.Tables("I00000004").NewRow()
            row("Numero_section") = numero_section
            row("Type_section") = type_section
            row("Nom_champ") = num1
            row("VALEUR_CHAMP") = str6
            row("Ref_Sous_Section") = Ref_ssSection
            dsPriremex.Tables("I00000004").Rows.Add(row)
            num = (num - 1)
        End While
    End Sub

    ''' <summary>
    ''' Consumes the section's bytes without adding any row: a header word, a reference word, a
    ''' counted list of 4-byte words and one trailing word.
    ''' </summary>
    Public Shared Sub traitement_I00000012(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim Ref_ssSection As String
        Dim num As Integer = 0
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' The header word is compared with the FFFF8000 marker, and a message box is shown when it
        ' differs; reading continues either way.
        If (str5 <> "FFFF8000") Then
            MsgBox("anomaile")
        End If
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        Ref_ssSection = str5
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num = LireCompte(br, str5, 4)
        ' The listed words are read only to move past them.
        While (num > 0)
            str5 = BitConverter.ToString(br.ReadBytes(4))
            str5 = Replace(str5, "-", "")
            num = (num - 1)
        End While
        ' This final word is part of the section and must be read so that the reader ends at the
        ' next section.
        str5 = BitConverter.ToString(br.ReadBytes(4))
    End Sub

    ''' <summary>
    ''' Reads a length word followed by that many bytes, decodes the bytes as hex through hex2xor,
    ''' and stores the result as VALEUR_CHAMP in one row.
    ''' </summary>
    Public Shared Sub traitement_I00000008(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim num1 As String
        Dim i As Integer = 0
        Dim str6, Ref_ssSection As String
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' An element size of 1 makes the count a byte length, so "0000000A" asks for 10 more
        ' bytes.
        i = LireCompte(br, str5, 1)
        str5 = BitConverter.ToString(br.ReadBytes(i))
        str5 = Replace(str5, "-", "")
        str6 = hex2xor(str5)
        num1 = ""

        Dim row As DataRow = dsPriremex.Tables("I00000008").NewRow()
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        row("Nom_champ") = num1
        row("VALEUR_CHAMP") = str6
        row("Ref_Sous_Section") = Ref_ssSection
        dsPriremex.Tables("I00000008").Rows.Add(row)

    End Sub

    ''' <summary>
    ''' Reads a 4-byte type tag, then a count, then a list of pairs whose first word is always a
    ''' date decoded by date_priremex; the tag decides how the value half is read. Rows go to the
    ''' table named by the table parameter. A tag not listed in the Select consumes no further bytes
    ''' and adds no rows.
    ''' </summary>
    Public Shared Sub traitement_I00000002(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String, Optional ByVal table As String = "I00000002")
        Dim Ref_ssSection As String
        Dim i As Integer = 0
        Dim num2 As Integer = 0
        Dim str6 As String = ""
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        Select Case str5
            Case "00000003"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                Dim num1 As String = ""
                ' Each pair is at least 8 bytes, a date word plus a length word; the text bytes
                ' that follow are not part of the size passed to LireCompte.
                num2 = LireCompte(br, str5, 8)
                While (num2 > 0)
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    num1 = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    ' FFFF8000 in the length position stands for a missing value: "?" is stored
                    ' and no text bytes are read.
                    If (str5 = "FFFF8000") Then
                        str6 = "?"
                    Else
                        i = LireCompte(br, str5, 1)
                        str5 = BitConverter.ToString(br.ReadBytes(i))
                        str5 = Replace(str5, "-", "")
                        str6 = hex2xor(str5)
                    End If
                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = num1
                    row("VALEUR_CHAMP") = str6
                    ' Ref_Sous_Section carries the type tag as a leading digit so rows of
                    ' different tags can be told apart within the same table.
                    row("Ref_Sous_Section") = "3 " & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)
                    num2 = (num2 - 1)
                End While
            Case "00000004"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                ' Tag 4 pairs are two 4-byte words, 8 bytes per element.
                num2 = LireCompte(br, str5, 8)
                While (num2 > 0)
                    str6 = ""
                    Dim dateName As String = ""
                    Ref_ssSection = ""
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    dateName = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    If (str5 = "FFFF8000") Then
                        str6 = "?"
                    Else
                        ' The value word is kept as raw hex text rather than converted.
                        str6 = str5
                    End If

                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = dateName
                    row("VALEUR_CHAMP") = str6
                    row("Ref_Sous_Section") = "4 " & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)

                    num2 = (num2 - 1)
                End While
            Case "00000005"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                ' Tag 5 pairs are a 4-byte date plus an 8-byte amount, so 12 bytes per element.
                num2 = LireCompte(br, str5, 12)
                While (num2 > 0)
                    str6 = ""
                    Dim dateName As String = ""
                    Ref_ssSection = ""
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    dateName = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(8))
                    str5 = Replace(str5, "-", "")
                    ' The table name passed to PriremexMontant2 is always "I00000002", whichever
                    ' table the rows are written to.
                    str6 = PriremexMontant2(str5, "I00000002")

                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = dateName
                    row("VALEUR_CHAMP") = str6
                    row("Ref_Sous_Section") = "5 " & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)

                    num2 = (num2 - 1)
                End While
            Case "00000002"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                ' Tag 2 reads the same 12-byte layout as tag 5 and differs only in the "2 "
                ' prefix.
                num2 = LireCompte(br, str5, 12)
                While (num2 > 0)
                    str6 = ""
                    Dim dateName As String = ""
                    Ref_ssSection = ""
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    dateName = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(8))
                    str5 = Replace(str5, "-", "")
                    str6 = PriremexMontant2(str5, "I00000002")

                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = dateName
                    row("VALEUR_CHAMP") = str6
                    row("Ref_Sous_Section") = "2 " & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)

                    num2 = (num2 - 1)
                End While
            Case "00000006"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                num2 = LireCompte(br, str5, 8)
                While (num2 > 0)
                    str6 = ""
                    Dim dateName As String = ""
                    Ref_ssSection = ""
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    dateName = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    ' For tag 6 both words of a pair are dates, so VALEUR_CHAMP holds a second
                    ' date_priremex result.
                    str6 = date_priremex(CLng("&H" & str5))

                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = dateName
                    row("VALEUR_CHAMP") = str6
                    ' Ref_ssSection is empty here, so the column holds just "6".
                    row("Ref_Sous_Section") = "6" & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)

                    num2 = (num2 - 1)
                End While
            Case "00000001"
                str5 = BitConverter.ToString(br.ReadBytes(4))
                str5 = Replace(str5, "-", "")
                num2 = LireCompte(br, str5, 8)
                While (num2 > 0)
                    str6 = ""
                    Dim dateName As String = ""
                    Ref_ssSection = ""
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    dateName = date_priremex(CLng("&H" & str5))
                    str5 = BitConverter.ToString(br.ReadBytes(4))
                    str5 = Replace(str5, "-", "")
                    If (str5 = "FFFF8000") Then
                        str6 = "?"
                    Else
                        ' The value word is stored as decimal text, so "0000001F" becomes "31";
                        ' FFFF8000 is caught first and stored as "?".
                        str6 = CStr(CLng("&H" & str5))
                    End If

                    Dim row As DataRow = dsPriremex.Tables(table).NewRow()
                    row("Numero_section") = numero_section
                    row("Type_section") = type_section
                    row("Nom_champ") = dateName
                    row("VALEUR_CHAMP") = str6
                    row("Ref_Sous_Section") = "1" & Ref_ssSection
                    dsPriremex.Tables(table).Rows.Add(row)

                    num2 = (num2 - 1)
                End While
        End Select
    End Sub


    ''' <summary>
    ''' Walks a fixed sequence: a skipped word, a reference word, a counted list of words, three
    ''' more words whose last is a text length, the text, a second length-prefixed text and a final
    ''' counted list. It writes one row whose Nom_champ joins the two texts.
    ''' </summary>
    Private Shared Sub traitement_I0000000D(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim num2 As Integer = 0
        Dim str3, str7, num1, Ref_ssSection As String
        Dim num As Integer
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        Ref_ssSection = str5
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num = LireCompte(br, str5, 4)
        While (num > 0)
            str5 = BitConverter.ToString(br.ReadBytes(4))
            str5 = Replace(str5, "-", "")
            num = (num - 1)
        End While
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' Only the third of these three words is used, as the byte length of the first text.
        num2 = LireCompte(br, str5, 1)
        num1 = ""
        str5 = BitConverter.ToString(br.ReadBytes(num2))
        str5 = Replace(str5, "-", "")
        str3 = hex2xor(str5)
        ' Single quotes are doubled in both decoded texts before they are stored.
        str3 = Replace(str3, "'", "''")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num2 = LireCompte(br, str5, 1)
        str5 = BitConverter.ToString(br.ReadBytes(num2))
        str5 = Replace(str5, "-", "")
        num1 = hex2xor(str5)
        str7 = num1
        str7 = Replace(str7, "'", "''")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num1 = ""
        ' The words of this last list are not stored; each adds one ";" to VALEUR_CHAMP, so a
        ' count of 3 gives ";;;" and a count of 0 leaves it empty.
        num = LireCompte(br, str5, 4)
        While (num > 0)
            str5 = BitConverter.ToString(br.ReadBytes(4))
            str5 = Replace(str5, "-", "")
            num1 = (num1 & ";")
            num = (num - 1)
        End While

        Dim row As DataRow = dsPriremex.Tables("I0000000D").NewRow()
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        ' The second text read comes first in Nom_champ, joined to the first by ";".
        row("Nom_champ") = str7 & ";" & str3
        row("VALEUR_CHAMP") = num1
        row("Ref_Sous_Section") = Ref_ssSection
        dsPriremex.Tables("I0000000D").Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Reads four header words, keeping the fourth as the sub-section reference, skips a counted
    ''' list of words, then reads two words and a length-prefixed text. One row stores the text as
    ''' Nom_champ and the second of those two words, as raw hex, as VALEUR_CHAMP.
    ''' </summary>
    Private Shared Sub traitement_I0000000C(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim num2 As Integer = 0
        Dim num1, str4 As String
        Dim num As Integer
        Dim Ref_ssSection As String
        Dim str5 As String = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        Ref_ssSection = str5
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num = LireCompte(br, str5, 4)
        While (num > 0)
            str5 = BitConverter.ToString(br.ReadBytes(4))
            str5 = Replace(str5, "-", "")
            num = (num - 1)
        End While
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        ' Of the two words read after the list, only this second one is kept.
        num1 = str5
        str5 = BitConverter.ToString(br.ReadBytes(4))
        str5 = Replace(str5, "-", "")
        num2 = LireCompte(br, str5, 1)
        str5 = BitConverter.ToString(br.ReadBytes(num2))
        str5 = Replace(str5, "-", "")
        str4 = hex2xor(str5)

        Dim row As DataRow = dsPriremex.Tables("I0000000C").NewRow()
        row("Numero_section") = numero_section
        row("Type_section") = type_section
        row("Nom_champ") = str4
        row("VALEUR_CHAMP") = num1
        row("Ref_Sous_Section") = Ref_ssSection
        dsPriremex.Tables("I0000000C").Rows.Add(row)

    End Sub

    ''' <summary>
    ''' Parses an 8-character hex word into an element count and checks it against the remaining
    ''' length of the stream before any loop uses it. The check runs only when the count is positive
    ''' and the stream can seek; for a 12-byte element, a count of 4 needs 48 bytes after the
    ''' current position. A count of zero or less passes through, and the callers' While loops then
    ''' run no times.
    ''' </summary>
    Private Shared Function LireCompte(ByVal br As BinaryReader, ByVal valeur As String, ByVal tailleElement As Integer) As Integer
        Dim compte As Long = CLng("&H" & valeur)
        ' compte is a Long, so compte * tailleElement is computed in 64-bit arithmetic, and a
        ' count near the 32-bit range cannot wrap before the comparison.
        If compte > 0 AndAlso br.BaseStream.CanSeek AndAlso compte * tailleElement > br.BaseStream.Length - br.BaseStream.Position Then
            Throw New InvalidDataException("Taille de section au-delà de la fin du fichier")
        End If
        Return CInt(compte)
    End Function

End Class
