' Reads a partner file with a binary, section-based layout and returns its partners as
' Champs_associes objects in an ArrayList. Export_Associe resets the shared dsPriremex and id,
' checks a three-byte header and reads past three length-prefixed XOR-decoded strings. It then
' reads one section after another, each opened by a 4-byte number and a 4-byte type code that
' picks the handler; every handler except the 00000028 one appends rows to the table named "A"
' plus that type code. Each 0000001A section tags its field rows with the current id and then
' advances it, and afterwards one ASSOCIES row per id is built by joining those fields with the
' 00000019 rows they reference. Every 4-byte number is read as big-endian: the bytes become hex
' text in file order, which is parsed with &H.
Imports System.IO

Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the header check fails or an unknown section type
    ''' is met, because the function value is set only at the end; with no 0000001A section it
    ''' returns an empty list.
    ''' </summary>
    Public Shared Function Export_Associe(ByVal fichier As String) As ArrayList
        Dim valeur As String
        Dim reponse, numero_section, type_section As String
        Dim tailleRef As Integer = 0
        Dim valeur1 As String
        Dim tableEx As DataTable
        Dim data_row As DataRow
        Dim ligne_associes() As DataRow
        Dim nom_fichier As String
        Dim fs_associes As FileStream
        Dim br As BinaryReader
        Dim lNum As Long
        Dim associe_liste As New ArrayList

        ' dsPriremex and id are shared, so each call replaces the tables and counter of the previous
        ' call, and calls running at the same time would share them.
        dsPriremex = New DataSet

        'SECTION 00000019 MOYENS DE CONTACT (TELEPHONE, FAX, MAIL)
        tableEx = New DataTable()
        tableEx.TableName = "A00000019"
        tableEx.Columns.Add("Numero_section")
        tableEx.Columns.Add("Type_section")
        tableEx.Columns.Add("Nom_champ")
        tableEx.Columns.Add("VALEUR_CHAMP")
        tableEx.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(tableEx)

        tableEx = New DataTable()
        tableEx.TableName = "A0000002A"
        tableEx.Columns.Add("Numero_section")
        tableEx.Columns.Add("Type_section")
        tableEx.Columns.Add("Nom_champ")
        tableEx.Columns.Add("VALEUR_CHAMP")
        tableEx.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(tableEx)

        tableEx = New DataTable()
        tableEx.TableName = "A00000002"
        tableEx.Columns.Add("Numero_section")
        tableEx.Columns.Add("Type_section")
        tableEx.Columns.Add("Nom_champ")
        tableEx.Columns.Add("VALEUR_CHAMP")
        tableEx.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(tableEx)

        tableEx = New DataTable()
        tableEx.TableName = "A00000001"
        tableEx.Columns.Add("Numero_section")
        tableEx.Columns.Add("Type_section")
        tableEx.Columns.Add("Nom_champ")
        tableEx.Columns.Add("VALEUR_CHAMP")
        tableEx.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(tableEx)


        ' Only this table has an Id column, which groups the field rows of one partner.
        tableEx = New DataTable()
        tableEx.TableName = "A0000001A"
        tableEx.Columns.Add("Numero_section")
        tableEx.Columns.Add("Type_section")
        tableEx.Columns.Add("Nom_champ")
        tableEx.Columns.Add("VALEUR_CHAMP")
        tableEx.Columns.Add("Id")
        tableEx.Columns.Add("Ref_Sous_Section")
        dsPriremex.Tables.Add(tableEx)

        '**************************************************************************1
        nom_fichier = Replace(fichier, Path.DirectorySeparatorChar & "gestion" & Path.DirectorySeparatorChar & "associes", "")
        ' With the machine's separator, "...\Dossier\gestion\associes" becomes "...\Dossier" (and
        ' ".../Dossier/gestion/associes" ".../Dossier"), and its last segment "Dossier" is stored in
        ' NumeroDossier for every partner.
        Dim resultSplit As Array = Split(nom_fichier, Path.DirectorySeparatorChar)
        ' With no separator in the path the split gives a single element, which is then taken
        ' whole.
        Dim tailleSplitFichier As Integer = resultSplit.Length
        nom_fichier = CStr(resultSplit(tailleSplitFichier - 1))
        Rem Récupérer le fichier contenant la base de données
        fs_associes = File.Open(fichier, FileMode.Open, FileAccess.Read)
        Try
            fs_associes.Seek(0, SeekOrigin.Begin)
            br = New BinaryReader(fs_associes)

            'lire les trois premieres 3 octets 233320 + nb total + violet 33 00 00 00
            reponse = BitConverter.ToString(br.ReadBytes(3))
            reponse = Replace(reponse, "-", "")
            If reponse <> "233320" Then
                Exit Function
            End If
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            ' Bytes 00 00 00 0C become "00-00-00-0C", then "0000000C", and CLng("&H0000000C")
            ' gives 12, the number of bytes the next read takes.
            tailleRef = CLng("&H" & reponse)
            reponse = BitConverter.ToString(LireOctets(br, tailleRef))
            reponse = Replace(reponse, "-", "")
            ' The three header strings decoded here and below each overwrite valeur and are never
            ' used; they are read only to bring the stream to the first section.
            valeur = hex2xor(reponse)
            Rem couleur  de la cle (000000C1)
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            If reponse <> "000000C1" Then
            End If
            Rem avoir le nombre d'octets à lire
            br.ReadBytes(12)
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            tailleRef = CLng("&H" & reponse)
            Rem Lire la référence 
            reponse = BitConverter.ToString(LireOctets(br, tailleRef))
            reponse = Replace(reponse, "-", "")
            valeur = hex2xor(reponse)
            Rem couleur bleu de la cle (FF000080)
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            tailleRef = CLng("&H" & reponse)
            Rem Lire la référence
            reponse = BitConverter.ToString(LireOctets(br, tailleRef))
            reponse = Replace(reponse, "-", "")
            valeur = hex2xor(reponse)
            Rem Faire une boucle jusqu'à ce que position du fichier soit égale à sa longueur
            id = 0
' GoTo recommencez jumps back here, just before the While, so the condition is tested again, the
' same as moving on to the next iteration; reading stops when the position reaches the file's
' length.
recommencez:
            While fs_associes.Position < fs_associes.Length
                reponse = BitConverter.ToString(br.ReadBytes(4))
                reponse = Replace(reponse, "-", "")
                numero_section = reponse

                reponse = BitConverter.ToString(br.ReadBytes(4))
                reponse = Replace(reponse, "-", "")
                type_section = reponse
                ' Each handler has to consume exactly its section's bytes, since the next header
                ' is read straight after it returns; a type not listed here ends the whole
                ' function at once.
                Select Case type_section
                    Case "00000019"
                        ' The section number is what lands in Numero_section and what
                        ' Ref_Sous_Section references are later matched against.
                        traitement_A00000019(br, numero_section, type_section)
                        GoTo recommencez
                    Case "0000002A"
                        traitement_A0000002A(br, numero_section, type_section)
                        GoTo recommencez
                    Case "00000002"

                        traitement_A00000002(br, numero_section, type_section)
                        GoTo recommencez
                    Case "00000001"
                        traitement_A00000001(br, numero_section, type_section)
                        GoTo recommencez
                    Case "0000001A"
                        traitement_A0000001A(br, numero_section, type_section)
                        GoTo recommencez

                    Case "00000028"
                        traitement_A00000028(br, numero_section, type_section)
                        GoTo recommencez
                    Case Else
                        ' The tables filled so far stay in dsPriremex, the Finally closes the
                        ' file, and no list is returned.
                        Exit Function
                End Select
            End While
        Finally
            fs_associes.Close()
        End Try


        'traitement des tables A0000001A par table associé*****

        tableEx = New DataTable()
        ' One row per partner, every value held as text.
        tableEx.TableName = "ASSOCIES"
        tableEx.Columns.Add("NumeroDossier")
        tableEx.Columns.Add("adNaiss")
        tableEx.Columns.Add("Adresse1")
        tableEx.Columns.Add("Adresse2")
        tableEx.Columns.Add("Adresse3")
        tableEx.Columns.Add("Code")
        tableEx.Columns.Add("CodePostal")
        tableEx.Columns.Add("dateNaiss")
        tableEx.Columns.Add("depNaiss")
        tableEx.Columns.Add("TypeAss")
        tableEx.Columns.Add("Mr")
        tableEx.Columns.Add("nbTitres")
        tableEx.Columns.Add("nomP")
        tableEx.Columns.Add("prenomP")
        tableEx.Columns.Add("formJUR")
        tableEx.Columns.Add("PCTitres")
        tableEx.Columns.Add("Ville")
        tableEx.Columns.Add("PAYS")
        tableEx.Columns.Add("nom")
        tableEx.Columns.Add("typeTitreAss")
        tableEx.Columns.Add("nomJFille")
        tableEx.Columns.Add("associeId")
        tableEx.Columns.Add("nbDroitsVote")
        tableEx.Columns.Add("typeTitres")
        tableEx.Columns.Add("PProp")
        dsPriremex.Tables.Add(tableEx)


        ' Only the 0000001A field rows are walked here; A00000019 is searched when a field points
        ' to a sub-section, and the other section tables are not read by this function.
        Dim tableAssociesA1A As New DataTable()
        tableAssociesA1A = dsPriremex.Tables("A0000001A")


        ' id ends equal to the number of 0000001A sections read, so each index from 0 to id - 1
        ' has exactly one partner, even one whose section had no fields.
        For i As Integer = 0 To id - 1
            ligne_associes = tableAssociesA1A.Select("Id=" & i)

            ' Every column starts as an empty string so a field absent from the file gives ""
            ' rather than DBNull, which keeps the CStr copies below from failing.
            data_row = dsPriremex.Tables("ASSOCIES").NewRow()
            data_row("NumeroDossier") = nom_fichier
            data_row("adNaiss") = ""
            data_row("Adresse1") = ""
            data_row("Adresse2") = ""
            data_row("Adresse3") = ""
            data_row("Code") = ""
            data_row("CodePostal") = ""
            data_row("dateNaiss") = ""
            data_row("depNaiss") = ""
            data_row("TypeAss") = ""
            data_row("Mr") = ""
            data_row("nbTitres") = ""
            data_row("nomP") = ""
            data_row("prenomP") = ""
            data_row("formJUR") = ""
            data_row("PCTitres") = ""
            data_row("Ville") = ""
            data_row("PAYS") = ""
            data_row("nom") = ""
            data_row("typeTitreAss") = ""
            data_row("nomJFille") = ""
            data_row("associeId") = ""
            data_row("nbDroitsVote") = ""
            data_row("typeTitres") = ""
            data_row("PProp") = ""
            ' An empty match array has an upper bound of -1, so a partner with no field rows keeps
            ' every field empty except NumeroDossier.
            For j As Integer = 0 To ligne_associes.GetUpperBound(0)
                Dim ligneSousSectionAssocie() As DataRow
                ' A field either carries its own value or points, through the hex section number
                ' read for value type 3 with sub-code 0, to a 00000019 section that holds it.
                If ligne_associes(j)("Ref_Sous_Section") = "" Then
                    If IsDBNull(ligne_associes(j)("VALEUR_CHAMP")) Then
                        valeur1 = ""
                    Else
                        valeur1 = CStr(ligne_associes(j)("VALEUR_CHAMP"))
                    End If
                Else

                    ' Set to the reference first, so the reference text itself, such as
                    ' "0000001F", stays the value when no 00000019 row matches.
                    valeur1 = CStr(ligne_associes(j)("Ref_Sous_Section"))
                    tableEx = dsPriremex.Tables("A00000019")
                    ' When several 00000019 rows share the number, the loop keeps the last one's
                    ' value.
                    ligneSousSectionAssocie = tableEx.Select("Numero_section = '" & ligne_associes(j)("Ref_Sous_Section") & "'")
                    For h As Integer = 0 To ligneSousSectionAssocie.GetUpperBound(0)

                        If IsDBNull(ligneSousSectionAssocie(h)("VALEUR_CHAMP")) Then
                            valeur1 = ""
                        Else
                            valeur1 = CStr(ligneSousSectionAssocie(h)("VALEUR_CHAMP"))
                        End If
                    Next
                End If


                ' Names must match the spellings listed here, several of which differ from their
                ' column names (code, formJur, pcTitres, Pays, typeTitresAss); unlisted names are
                ' dropped, and a later row with the same name overwrites an earlier one.
                Select Case ligne_associes(j)("Nom_champ")

                    Case "adNaiss"
                        data_row("adNaiss") = valeur1
                    Case "Adresse1"
                        data_row("Adresse1") = valeur1
                    Case "Adresse2"
                        data_row("Adresse2") = valeur1
                    Case "Adresse3"
                        data_row("Adresse3") = valeur1
                    Case "code"
                        data_row("Code") = valeur1
                    Case "CodePostal"
                        data_row("CodePostal") = valeur1
                    Case "dateNaiss"
                        ' The value is expected as the hex text of a type 1 field: "0000000A"
                        ' gives lNum 10, which is passed to date_priremex and its result stored.
                        lNum = CLng("&H" & valeur1)
                        valeur1 = date_priremex(lNum)
                        data_row("dateNaiss") = valeur1
                    Case "depNaiss"
                        data_row("depNaiss") = valeur1
                    Case "TypeAss"
                        data_row("TypeAss") = valeur1
                    Case "Mr"
                        data_row("Mr") = valeur1
                    Case "nbTitres"
                        ' Hex text becomes a decimal string: "00000064" gives "100".
                        lNum = CLng("&H" & valeur1)
                        valeur1 = CStr(lNum)
                        data_row("nbTitres") = valeur1
                    Case "nomP"
                        data_row("nomP") = valeur1
                    Case "prenomP"
                        data_row("prenomP") = valeur1
                    Case "formJur"
                        data_row("formJUR") = valeur1
                    Case "TypeAss"
                        data_row("TypeAss") = valeur1
                    Case "pcTitres"
                        data_row("PCTitres") = valeur1
                    Case "Ville"
                        data_row("Ville") = valeur1
                    Case "nom"
                        data_row("nom") = valeur1
                    Case "Pays"
                        data_row("PAYS") = valeur1
                    Case "typeTitres"
                        data_row("typeTitres") = valeur1
                    Case "nbDroitsVote"
                        ' Converted the same way as nbTitres: "00000003" gives "3".
                        lNum = CLng("&H" & valeur1)
                        valeur1 = CStr(lNum)
                        data_row("nbDroitsVote") = valeur1
                    Case "nomJFille"
                        data_row("nomJFille") = valeur1
                    Case "typeTitresAss"
                        data_row("typeTitreAss") = valeur1
                    Case "associeId"
                        data_row("associeId") = valeur1
                    Case "PProp"
                        ' Same hex-to-decimal conversion: "00000032" gives "50".
                        lNum = CLng("&H" & valeur1)
                        valeur1 = CStr(lNum)

                        data_row("PProp") = valeur1
                    Case Else
                End Select

            Next

            ' The row is added to ASSOCIES before its values are copied, so the table and the
            ' returned list hold the same values.
            dsPriremex.Tables("ASSOCIES").Rows.Add(data_row)

            ' Each property is copied from its own column; PAYS feeds Pays, and every column is a
            ' non-null string by now.
            Dim associe As New Champs_associes
            associe.NumeroDossier = CStr(data_row("NumeroDossier"))
            associe.adNaiss = CStr(data_row("adNaiss"))
            associe.Adresse1 = CStr(data_row("Adresse1"))
            associe.Adresse2 = CStr(data_row("Adresse2"))
            associe.Adresse3 = CStr(data_row("Adresse3"))
            associe.Code = CStr(data_row("Code"))
            associe.CodePostal = CStr(data_row("CodePostal"))
            associe.dateNaiss = CStr(data_row("dateNaiss"))
            associe.depNaiss = CStr(data_row("depNaiss"))
            associe.TypeAss = CStr(data_row("TypeAss"))
            associe.Mr = CStr(data_row("Mr"))
            associe.nbTitres = CStr(data_row("nbTitres"))
            associe.nomP = CStr(data_row("nomP"))
            associe.prenomP = CStr(data_row("prenomP"))
            associe.formJUR = CStr(data_row("formJUR"))
            associe.PCTitres = CStr(data_row("PCTitres"))
            associe.Ville = CStr(data_row("Ville"))
            associe.Pays = CStr(data_row("PAYS"))
            associe.nom = CStr(data_row("nom"))
            associe.typeTitreAss = CStr(data_row("typeTitreAss"))
            associe.nomJFille = CStr(data_row("nomJFille"))
            associe.associeId = CStr(data_row("associeId"))
            associe.nbDroitsVote = CStr(data_row("nbDroitsVote"))
            associe.typeTitres = CStr(data_row("typeTitres"))
            associe.PProp = CStr(data_row("PProp"))
            associe_liste.Add(associe)
        Next


        ' The only place the return value is set.
        Export_Associe = associe_liste
    End Function

    ''' <summary>
    ''' Reads one partner section: a 4-byte field count, then for each field a length-prefixed
    ''' XOR-decoded name, a 4-byte value type code and a value laid out by that code, adding one
    ''' A0000001A row per field under the current id.
    ''' </summary>
    Private Shared Sub traitement_A0000001A(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim taille As Integer = 0
        Dim valeur, nom_champ As String
        Dim ref_sous_section As String = ""
        valeur = ""
        Dim nb_champs As Integer
        Dim reponse As String = BitConverter.ToString(br.ReadBytes(4))
        reponse = Replace(reponse, "-", "")
        ' With a count of zero no row is added, yet id still advances below, so that partner comes
        ' out with only NumeroDossier set.
        nb_champs = CLng("&H" & reponse)
        While nb_champs > 0
            ref_sous_section = ""
            valeur = ""
            Rem Lire le nom du champ
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            ' The name length uses the same big-endian reading: 00 00 00 06 gives 6 bytes, fewer
            ' if the file ends first, as LireOctets clamps it.
            taille = CLng("&H" & reponse)
            reponse = BitConverter.ToString(LireOctets(br, taille))
            reponse = Replace(reponse, "-", "")
            nom_champ = hex2xor(reponse)
            Rem Type de la valeur
            reponse = BitConverter.ToString(br.ReadBytes(4))
            reponse = Replace(reponse, "-", "")
            ' Value type codes: 1 keeps four raw bytes as hex text, 2 hands eight bytes to
            ' PriremexMontant2, and 3 is either a four-byte sub-section reference (sub-code 0) or a
            ' length-prefixed string (sub-code 1). Any other code skips four bytes, and the field
            ' row is still added with an empty value.
            Select Case reponse
                Case "00000001"
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    valeur = reponse
                Case "00000002"
                    reponse = BitConverter.ToString(br.ReadBytes(8))
                    reponse = Replace(reponse, "-", "")
                    ' The 16 hex digits of the eight bytes are passed together with the section
                    ' number and type joined into one string.
                    valeur = PriremexMontant2(reponse, numero_section & type_section)
                Case "00000003"
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    Select Case reponse
                        Case "00000000"
                            reponse = BitConverter.ToString(br.ReadBytes(4))
                            reponse = Replace(reponse, "-", "")
                            ' Kept as hex text so Export_Associe can match it against the
                            ' Numero_section of A00000019 rows, which is stored the same way.
                            ref_sous_section = reponse
                            valeur = ""
                        Case "00000001"
                            reponse = BitConverter.ToString(br.ReadBytes(4))
                            reponse = Replace(reponse, "-", "")
                            taille = CLng("&H" & reponse)
                            reponse = BitConverter.ToString(LireOctets(br, taille))
                            reponse = Replace(reponse, "-", "")
                            valeur = hex2xor(reponse)
                            ref_sous_section = ""
                        Case Else
                            ' The four bytes are consumed and dropped, so both valeur and
                            ' ref_sous_section stay empty for this field.
                            reponse = BitConverter.ToString(br.ReadBytes(4))
                            reponse = Replace(reponse, "-", "")
                    End Select
                Case Else
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
            End Select
            Dim data_row As DataRow = dsPriremex.Tables("A0000001A").NewRow()
            data_row("Numero_section") = numero_section
            data_row("Type_section") = type_section
            ' Ties every field of this section to the same partner index.
            data_row("Id") = id
            data_row("Nom_champ") = nom_champ
            data_row("VALEUR_CHAMP") = valeur
            data_row("Ref_Sous_Section") = ref_sous_section
            dsPriremex.Tables("A0000001A").Rows.Add(data_row)
            nb_champs = nb_champs - 1
        End While
        ' Advanced once per section, after all its fields, so the next 0000001A section starts a
        ' new partner.
        id = id + 1
    End Sub

    ''' <summary>
    ''' Reads a contact sub-section: a layout word, then for layouts 3 and 1 a 4-byte entry count
    ''' and that many entries, each a date word and a value, stored in A00000019 under this
    ''' section's number. Any other layout reads nothing further and adds no row.
    ''' </summary>
    Private Shared Sub traitement_A00000019(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        Dim taille As Integer = 0
        Dim valeur As String = ""
        Dim ref_sous_section As String = ""
        ref_sous_section = ""
        valeur = ""
        Dim nb_valeurs As Integer
        Dim data_row As DataRow
        Dim reponse As String = BitConverter.ToString(br.ReadBytes(4))
        reponse = Replace(reponse, "-", "")
        Select Case reponse
            Case "00000003"
                reponse = BitConverter.ToString(br.ReadBytes(4))
                reponse = Replace(reponse, "-", "")
                nb_valeurs = CLng("&H" & reponse)
                valeur = ""
                ' With a count of zero this row is added and so is the one after the loop, both
                ' empty, giving two rows for the section.
                If nb_valeurs = 0 Then
                    ref_sous_section = ""
                    valeur = ""
                    data_row = dsPriremex.Tables("A00000019").NewRow()
                    data_row("Numero_section") = numero_section
                    data_row("Type_section") = type_section
                    data_row("Nom_champ") = ""
                    data_row("VALEUR_CHAMP") = valeur
                    data_row("Ref_Sous_Section") = ref_sous_section
                    dsPriremex.Tables("A00000019").Rows.Add(data_row)
                End If
                While nb_valeurs > 0
                    ref_sous_section = ""
                    valeur = ""
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    ' The entry's date goes into the Ref_Sous_Section column; Export_Associe reads
                    ' only VALEUR_CHAMP from this table, so the date does not reach the partner
                    ' record.
                    ref_sous_section = date_priremex(CLng("&H" & reponse))
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    ' FFFF8000 means no text follows; any other word is the byte length of the XOR
                    ' text.
                    If reponse = "FFFF8000" Then
                        valeur = ""
                    Else
                        taille = CLng("&H" & reponse)
                        reponse = BitConverter.ToString(LireOctets(br, taille))
                        reponse = Replace(reponse, "-", "")
                        valeur = hex2xor(reponse)
                    End If
                    nb_valeurs = nb_valeurs - 1
                End While
                ' Only one row is added after the loop, holding the last entry's values: with a
                ' count of 2 the first entry is read past and only the second entry's date and
                ' text are kept.
                data_row = dsPriremex.Tables("A00000019").NewRow()
                data_row("Numero_section") = numero_section
                data_row("Type_section") = type_section
                data_row("Nom_champ") = ""
                data_row("VALEUR_CHAMP") = valeur
                data_row("Ref_Sous_Section") = ref_sous_section
                dsPriremex.Tables("A00000019").Rows.Add(data_row)
            Case "00000001"
                reponse = BitConverter.ToString(br.ReadBytes(4))
                reponse = Replace(reponse, "-", "")
                nb_valeurs = CLng("&H" & reponse)
                valeur = ""
                If nb_valeurs = 0 Then
                    ref_sous_section = ""
                    valeur = ""
                    data_row = dsPriremex.Tables("A00000019").NewRow()
                    data_row("Numero_section") = numero_section
                    data_row("Type_section") = type_section
                    data_row("Nom_champ") = ""
                    data_row("VALEUR_CHAMP") = valeur
                    data_row("Ref_Sous_Section") = ref_sous_section
                    dsPriremex.Tables("A00000019").Rows.Add(data_row)
                End If
                While nb_valeurs > 0
                    ref_sous_section = ""
                    valeur = ""
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    ref_sous_section = date_priremex(CLng("&H" & reponse))
                    reponse = BitConverter.ToString(br.ReadBytes(4))
                    reponse = Replace(reponse, "-", "")
                    If reponse = "FFFF8000" Then
                        valeur = ""
                    Else
                        ' Here the word is the value itself, kept as hex text, not a length.
                        valeur = reponse
                    End If
                    nb_valeurs = nb_valeurs - 1
                End While
                data_row = dsPriremex.Tables("A00000019").NewRow()
                data_row("Numero_section") = numero_section
                data_row("Type_section") = type_section
                data_row("Nom_champ") = ""
                data_row("VALEUR_CHAMP") = valeur
                data_row("Ref_Sous_Section") = ref_sous_section
                dsPriremex.Tables("A00000019").Rows.Add(data_row)
        End Select
    End Sub

    ''' <summary>
    ''' Reads up to taille bytes but never asks for more than remain: with 10 bytes left and a
    ''' length of 32 it returns 10 bytes, and none at the end of the stream, where Math.Max keeps
    ''' the count from going negative.
    ''' </summary>
    Private Shared Function LireOctets(ByVal br As BinaryReader, ByVal taille As Integer) As Byte()
        Dim restant As Long = br.BaseStream.Length - br.BaseStream.Position
        If taille > restant Then
            taille = CInt(Math.Max(restant, 0L))
        End If
        Return br.ReadBytes(taille)
    End Function

    ''' <summary>
    ''' Dated list, the layout traitement_I00000002 reads: a layout word, a count, then per entry a
    ''' date word and a value (with layout 3 a length-prefixed XOR text). One row per entry in
    ''' A0000002A.
    ''' </summary>
    Private Shared Sub traitement_A0000002A(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        traitement_I00000002(br, numero_section, type_section, "A0000002A")
    End Sub

    ''' <summary>
    ''' Tagged value, the layout AddTaggedValueRow reads: a skipped word, the tag 00000002, an
    ''' 8-byte name and an 8-byte value, all kept as hex. One row in A00000002.
    ''' </summary>
    Private Shared Sub traitement_A00000002(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        AddTaggedValueRow(br, numero_section, type_section, "A00000002")
    End Sub

    ''' <summary>
    ''' Value list, the layout traitement_0000001E reads: four skipped 4-byte words, a count, that
    ''' many 4-byte entries, a length-prefixed XOR label and two trailing words. One row per entry
    ''' and one for the label, in A00000001.
    ''' </summary>
    Private Shared Sub traitement_A00000001(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        traitement_0000001E(br, numero_section, type_section, "A00000001")
    End Sub

    ''' <summary>
    ''' Fixed block of six 4-byte words, the third one FFFF8000, read by SkipFixedSection. Nothing is
    ''' kept: there is no table for this section.
    ''' </summary>
    Private Shared Sub traitement_A00000028(ByVal br As BinaryReader, ByVal numero_section As String, ByVal type_section As String)
        ' Though nothing is kept, the whole block still has to be consumed so that the next
        ' section header sits where the main loop reads it.
        SkipFixedSection(br, numero_section, type_section)
    End Sub

End Class
