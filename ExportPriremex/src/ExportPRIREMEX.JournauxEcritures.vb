' Parses a text of hexadecimal digits (two digits per byte) into journal descriptions and
' accounting-entry lines. traitement_journaux and traitement_ecritures each scan from a start
' position for their own fixed 16-digit key, check that the 8 digits on either side of the key
' differ by one, then walk length-prefixed fields with a 1-based Mid cursor. Journal records
' become Champs_journal objects in an ArrayList, while entries are located indirectly, by
' searching str for each account reference a journal record lists, and are returned as
' semicolon-separated strings. Both pass param2 through to PriremexMontant2 and share hex2xor and
' controle_valeur for decoding. ToBinary64String and PadTo64 build and left-pad 64-character
' binary strings.
Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' Returns an ArrayList with one Champs_journal per occurrence of the journal key at or after
    ''' position, which is used as a 0-based IndexOf start. Every length field is 8 hex digits
    ''' counting bytes, doubled to get a count of characters; param2 is only passed on to
    ''' PriremexMontant2 for analytic amounts.
    ''' </summary>
    Private Shared Function traitement_journaux(ByVal str As String, ByVal position As Integer, ByVal param2 As String)

        'Position début de compte
        Dim index As Integer
        Dim posfincompte, lonprefixeetnumerojournal, lonprefixeetnumeroaxe, lonlibelle, longueur_champs, lonprefixeetnumerocompte As Integer
        Dim numeroperformat As Integer
        Dim numerojournal As String
        Dim libellejournal As String
        Dim prefixeetnumerocompte As String
        Dim prefixeetnumeroaxe As String
        Dim prefixeetcontrepartie As String
        Dim i As Integer
        Dim code_axe As String

        Dim cle As String
        Dim prefixeetcontrepartie2 As String

        Dim codeentetezonesupplementaires As String
        Dim position_debutinstruction As Integer
        'Déclarations de la collection
        Dim collection As New ArrayList
        Dim classe As Champs_journal

        position_debutinstruction = position

        ' Each journal record is located by this 16-digit key; the loop ends when IndexOf finds no
        ' further occurrence, so a str without the key gives an empty collection.
        cle = "0000001CFFFF8000"
        index = str.IndexOf(cle, position_debutinstruction)
        While index <> -1
            classe = New Champs_journal
            ' IndexOf is 0-based while Mid is 1-based, so adding 1 turns the match position into a
            ' Mid position; the following 16 then step past the key itself.
            index += 1
            'Lecture du préfixe du champs code journal
            index += 16
            ' Record check: the 8 digits just before the key must be one less than the 8 digits
            ' just after it, e.g. "0000000A" before and "0000000B" after passes. A record failing
            ' the check still gets an unfilled Champs_journal added below.
            If CLng("&H" & Mid(str, index - 16 - 8, 8)) = CLng("&H" & Mid(str, index, 8)) - 1 Then
                'CODE ENTETE
                codeentetezonesupplementaires = Mid(str, index, 8)
                index += 8
                'Lecture du nombre d'occurences
                index += 8 + (CLng("&H" & Mid(str, index, 8)) * 8) + 8

                'Lecture code journal
                lonprefixeetnumerojournal = CLng("&H" & Mid(str, index, 8)) * 2
                index += 8
                numerojournal = ""
                ' Each pair of hex digits becomes one character through Chr; a length field of
                ' "00000003" gives 6 digits and a 3-character code.
                For i = 1 To Len(Mid(str, index, lonprefixeetnumerojournal)) Step 2
                    numerojournal &= Chr(CLng("&H" & Mid(Mid(str, index, lonprefixeetnumerojournal), i, 2)))
                Next
                index += lonprefixeetnumerojournal
                classe.CodeJournal = numerojournal

                'Lecture libellé journal
                lonlibelle = CLng("&H" & Mid(str, index, 8)) * 2
                index += 8
                ' The label goes through hex2xor rather than the plain Chr conversion used for the
                ' code; numerojournal is reused to hold it.
                numerojournal = hex2xor(Mid(str, index, lonlibelle))
                classe.Libelle = numerojournal
                index += lonlibelle


                index += 16 'Longueur et ajustement

                'Lecture Type journal
                Dim type_journal As String
                ' Known 8-digit type values are mapped to short journal codes; any other value is
                ' kept as its raw 8 hex digits.
                type_journal = Mid(str, index, 8)
                Select Case type_journal
                    Case "00000054"
                        numerojournal = "BQ"
                    Case "0000004F"
                        numerojournal = "OD"
                    Case "00000041"
                        numerojournal = "AC"
                    Case "00000056"
                        numerojournal = "VT"
                    Case "0000004E"
                        numerojournal = "AN"
                    Case "00000050"
                        numerojournal = "SIT"
                    Case Else
                        numerojournal = Mid(str, index, 8)
                End Select
                classe.Type = numerojournal
                ' Fixed-width fields after the type, 66 digits in all, are skipped without being
                ' read.
                index += 8
                index += 8
                index += 32
                index += 8
                index += 2
                index += 8

                'Lecture Contrepartie
                index += 16
                ' An all-zero length means no counterpart account, stored as an empty string.
                If Mid(str, index, 8) <> "00000000" Then
                    lonprefixeetnumerocompte = CLng("&H" & Mid(str, index, 8)) * 2
                    index += 8
                    prefixeetnumerocompte = hex2xor(Mid(str, index, lonprefixeetnumerocompte))
                    classe.Contrepartie = prefixeetnumerocompte
                Else
                    classe.Contrepartie = ""
                End If

                'Parcours des zones supplémentaires (annalytiques etc)
                If codeentetezonesupplementaires <> "00000000" Then
                    ' Zone definitions are found by searching for the header code followed by
                    ' "0000000E". The search runs to the end of the string, not only to the next
                    ' journal key. When none is found, index stays put for the next key search.
                    Dim position_zones As Integer = str.IndexOf(codeentetezonesupplementaires & "0000000E", index)
                    If position_zones <> -1 Then
                        'Trouvée du début d'un compte
                        index = position_zones + 1
                        ' The +1 converts the 0-based match to a Mid position and the 16 step over
                        ' the header code and the "0000000E" marker, so the cursor lands on the
                        ' zone count.
                        index += 16
                        numeroperformat = CLng("&H" & Mid(str, index, 8))
                        index += 8
                        ' Each zone is a length-prefixed axis code followed by an 8-digit
                        ' selector: 1 reads one 8-digit value, 2 reads a 16-digit amount, 3 reads
                        ' a section reference, and any other selector skips 16 digits.
                        For i = 1 To numeroperformat 'ok dans l'impot nb d'enregistrement ex:4
                            lonprefixeetnumeroaxe = CLng("&H" & Mid(str, index, 8)) * 2 'Controller le nombre de caractère ex:5
                            index += 8

                            prefixeetnumeroaxe = hex2xor(Mid(str, index, lonprefixeetnumeroaxe)) 'lecture code des axe
                            index += lonprefixeetnumeroaxe

                            ' index sits on the selector after the axis code; each branch must
                            ' leave index on the next zone's length field, or later zones are read
                            ' from the wrong place.
                            Select Case Mid(str, index, 8)
                                Case "00000001" 'Lecture code compte analytique
                                    index += 8
                                    prefixeetnumerocompte = Mid(str, index, 8)
                                    index += 8
                                Case "00000002" 'Lecture montant analytique
                                    index += 8
                                    ' The amount is 16 digits read as two 8-digit halves; the
                                    ' index += 8 after the conversion moves past the second half.
                                    prefixeetnumerocompte = Mid(str, index, 8)
                                    index += 8
                                    prefixeetnumerocompte += Mid(str, index, 8)

                                    prefixeetnumerocompte = Replace(prefixeetnumerocompte, "'", "''")
                                    prefixeetnumerocompte = controle_valeur(prefixeetnumerocompte)
                                    ' The 16-digit amount goes through the same controle_valeur
                                    ' and PriremexMontant2 steps as entry amounts, with the same
                                    ' param2.
                                    prefixeetnumerocompte = PriremexMontant2(prefixeetnumerocompte, param2)
                                    index += 8
                                Case "00000003" 'Lecture code section analytique
                                    'Recherche a partir de zéadir, compte section financier
                                    index += 8
                                    ' A sub-selector of "00000000" introduces an 8-digit reference
                                    ' resolved elsewhere in str; "00000001" introduces an inline
                                    ' length-prefixed value.
                                    Select Case Mid(str, index, 8)
                                        Case "00000000"
                                            index += 8
                                            prefixeetcontrepartie = Mid(str, index, 8)
                                            index += 8
                                            If prefixeetcontrepartie <> "00000000" Then
                                                ' The section record is found by searching for the
                                                ' reference followed by "0000000D" from the cursor;
                                                ' this lookup walks its own cursor posfincompte, so
                                                ' index only moves past the sub-selector and the
                                                ' reference.
                                                posfincompte = str.IndexOf(prefixeetcontrepartie & "0000000D", index)
                                                If posfincompte <> -1 Then
                                                    '1 SECTION ANAL 0000000D FFFF800000000001
                                                    posfincompte += 1
                                                    posfincompte += 16
                                                    ' The 8 digits after the matched 16 choose the
                                                    ' layout of the section record.
                                                    Select Case Mid(str, posfincompte, 8)
                                                        Case "00000003" 'Longueur en octet
                                                            '0 SECTION ANAL 0000000D FFFF800000000003 00000001 00000003  50524F00525333   00001 FFFF8000 0000000396
                                                            'Lecture code section analytique
                                                            posfincompte += 8
                                                            numeroperformat = CLng("&H" & Mid(str, posfincompte, 8))
                                                            posfincompte += 8
                                                            ' Each of the numeroperformat items is an 8-digit
                                                            ' code followed either by an 8-digit marker
                                                            ' ("00000000" or "FFFF8000") or by a length-prefixed
                                                            ' value read through hex2xor.
                                                            For n = 1 To numeroperformat
                                                                prefixeetnumerocompte = Mid(str, posfincompte, 8)
                                                                posfincompte += 8
                                                                Select Case Mid(str, posfincompte, 8)
                                                                    Case "00000000" '1
                                                                        prefixeetnumerocompte = "00000000"
                                                                        posfincompte += 8
                                                                    Case "FFFF8000" '0
                                                                        prefixeetnumerocompte = "FFFF8000"
                                                                        posfincompte += 8
                                                                    Case Else
                                                                        lonprefixeetnumerocompte = CLng("&H" & Mid(str, posfincompte, 8)) * 2
                                                                        posfincompte += 8
                                                                        prefixeetnumerocompte = hex2xor(Mid(str, posfincompte, lonprefixeetnumerocompte))
                                                                        posfincompte += lonprefixeetnumerocompte
                                                                End Select
                                                            Next
                                                        Case "00000001" 'Longueur en nibble
                                                            '0 SECTION ANAL 0000000D FFFF800000000001 00000001 00000001  00003 FFFF800089
                                                            posfincompte += 8
                                                            numeroperformat = CLng("&H" & Mid(str, posfincompte, 8))
                                                            ' Steps past the count and 16 more digits. The loop
                                                            ' below runs count - 1 times, each pass consuming 16
                                                            ' digits and reading the second 8 as a number unless
                                                            ' they are "FFFF8000"; a count of 3 gives two
                                                            ' passes.
                                                            posfincompte += 24
                                                            While numeroperformat > 1
                                                                posfincompte += 8
                                                                If Mid(str, posfincompte, 8) = "FFFF8000" Then
                                                                    prefixeetnumerocompte = "FFFF8000"
                                                                Else
                                                                    prefixeetnumerocompte = CLng("&H" & Mid(str, posfincompte, 8)).ToString
                                                                End If
                                                                numeroperformat -= 1
                                                                posfincompte += 8
                                                            End While
                                                        Case "00000006" 'ZONE 3-0-6
                                                            '0 STRUCTURE 0000000D FFFF800000000006  04 ZONE 3-0-6 : 000000003402B42E0100FE1001AC34C201 03 ZONE 3-0-6 : 000000001402040100E71001A030C2041200000032822E00000003402B42E0100FE1001AC34C201
                                                            posfincompte += 8
                                                            ' libellejournal is not assigned before this, and VB
                                                            ' string concatenation treats an unassigned string
                                                            ' as empty, so the first append starts from nothing.
                                                            libellejournal &= prefixeetnumeroaxe & vbTab & "ZONE 3-0-6 : " & vbTab
                                                            numeroperformat = CLng("&H" & Mid(str, posfincompte, 8))
                                                            posfincompte += 8
                                                            ' Unlike the nibble layout, this loop runs count
                                                            ' times; each pass takes an 8-digit axis code and an
                                                            ' 8-digit value, converted to a number unless it is
                                                            ' "FFFF8000".
                                                            While numeroperformat > 0
                                                                code_axe = Mid(str, posfincompte, 8)
                                                                posfincompte += 8
                                                                If Mid(str, posfincompte, 8) = "FFFF8000" Then
                                                                    prefixeetnumerocompte = "FFFF8000"
                                                                Else
                                                                    prefixeetnumerocompte = CLng("&H" & Mid(str, posfincompte, 8)).ToString
                                                                End If
                                                                numeroperformat -= 1
                                                                posfincompte += 8
                                                            End While
                                                        Case "00000004"
                                                            '0 STRUCTURE 0000000D FFFF800000000001 04 STRUCTURE 00000003 00000022 FFFF800050524F00  0000001B 01524E333030323031383130303638 FFFF8000
                                                            posfincompte += 8
                                                            ' Same walk of 16 digits per item as the 3-0-6
                                                            ' layout.
                                                            numeroperformat = CLng("&H" & Mid(str, posfincompte, 8))
                                                            posfincompte += 8
                                                            While numeroperformat > 0
                                                                code_axe = Mid(str, posfincompte, 8)
                                                                posfincompte += 8
                                                                If Mid(str, posfincompte, 8) = "FFFF8000" Then
                                                                    prefixeetnumerocompte = "FFFF8000"
                                                                Else
                                                                    prefixeetnumerocompte = CLng("&H" & Mid(str, posfincompte, 8)).ToString
                                                                End If
                                                                numeroperformat -= 1
                                                                posfincompte += 8
                                                            End While
                                                    End Select
                                                End If
                                            End If
                                        Case "00000001"
                                            index += 8
                                            ' Inline value: length in bytes, doubled to digits,
                                            ' decoded through hex2xor; index moves past it so the
                                            ' next zone is read correctly.
                                            longueur_champs = CLng("&H" & Mid(str, index, 8)) * 2
                                            index += 8
                                            prefixeetcontrepartie2 = hex2xor(Mid(str, index, longueur_champs))
                                            index += longueur_champs
                                        Case Else
                                            ' Unknown sub-selector: the tag "case 00000003" plus
                                            ' the raw digits is recorded and index stays on the
                                            ' sub-selector.
                                            prefixeetcontrepartie2 = "case 00000003" & Mid(str, index, 8)
                                    End Select
                                Case Else
                                    ' Unknown zone selector: 16 digits are skipped and the next 8
                                    ' are recorded with a tag.
                                    index += 8
                                    index += 8
                                    prefixeetcontrepartie2 = "case 0000000X" & Mid(str, index, 8)
                            End Select
                        Next
                    End If
                End If
            End If

            ' Added whether or not the record check passed, so the collection holds one item per
            ' key occurrence.
            collection.Add(classe)

            'Consultation du livre suivant
            index = str.IndexOf(cle, index)
        End While
        traitement_journaux = collection
    End Function

    ''' <summary>
    ''' Returns an ArrayList of semicolon-separated strings, one per account reference listed in
    ''' each journal record found after position by its own key. A full line holds journal code;
    ''' date; account number; amount; direction; lettering code; label; document number.
    ''' </summary>
    Private Shared Function traitement_ecritures(ByVal str As String, ByVal position As Integer, ByVal param2 As String)
        'Position début de compte
        Dim index As Integer
        Dim position_deuxfindps As Integer
        Dim longueur_champs, numeroperformat, position_valeur As Integer
        Dim prefixeetcodejournalcourant As String
        Dim compte_atrouver As String
        Dim i, position_debutinstruction, position_fininstruction As Integer
        ' One instance serves every line; lines are strings built from its current fields, so a
        ' field not reassigned for a record keeps the value from an earlier one.
        Dim instance As New Champs_ecritures

        Dim cle As String
        'Déclarations de la collection
        Dim Tablo As New ArrayList

        'Position du     premier compte trouvé dans l'intervalle position_debutinstruction/position_fininstruction

        position_debutinstruction = position

        '0000001C FFFF8000 00000000 0000004B 00000006 4E4F5500 1100 44E91C00 41300000 02E6DDF0 00000000 00000000 000001DA 00000044 00000001 00000001 AF009C00 03210111 0000001A 00000022 
        '0000001C FFFF8000 00000000 0000004B 00000006 4E4F5500 1200 63000400 003F303020 20202020 00010000 00000000 00000000 00000011 30303030353032323030313130 FFFF8000 000001DA FFFF8000 FFFF8000 00000104 FFFF8000 401AEA6000020371024000035200012002080000000020000000000000000000000000FFFF00000000000100000000000000000000140000000F9EE0000000000000000000801E74F7CB01F2B05B4D60435A4C49414E54204B55474F70616E204B55474F505054494F4E434401DA6A537C2B3417312B0000000000000005 00011374 000A4B554700000000 00000001 00000000 00000022 00000000

        cle = "0000001DFFFF8000"
        ' Same key search, +1 Mid conversion and header check as traitement_journaux, with a
        ' different key.
        index = str.IndexOf(cle, position_debutinstruction)

        '.........................................................................
        While index <> -1

            index += 1
            'Lecture du préfixe du champs code journal
            index += 16
            If CLng("&H" & Mid(str, index - 16 - 8, 8)) = CLng("&H" & Mid(str, index, 8)) - 1 Then

                ' Here the value kept is the 8 digits before the key; an accepted entry record
                ' must carry this same value further on.
                Dim codeentetezonesupplementaires = Mid(str, index - 16 - 8, 8)
                Dim position_compteentete As String
                position_compteentete = Mid(str, index, 8)
                index += 8
                'Lecture du nombre d'occurences
                index += 8 + (CLng("&H" & Mid(str, index, 8)) * 8) + 8

                'Lecture code journal
                longueur_champs = CLng("&H" & Mid(str, index, 8)) * 2
                index += 8

                prefixeetcodejournalcourant = ""
                ' Journal code decoded pair by pair with Chr, as in traitement_journaux.
                For i = 1 To Len(Mid(str, index, longueur_champs)) Step 2
                    prefixeetcodejournalcourant &= Chr(CLng("&H" & Mid(Mid(str, index, longueur_champs), i, 2)))
                Next
                index += longueur_champs
                instance.code_journal = prefixeetcodejournalcourant

                'Lecture libellé journal
                longueur_champs = CLng("&H" & Mid(str, index, 8)) * 2
                index += 8
                ' Decoded through hex2xor; the cursor then moves past it onto the count of account
                ' references.
                prefixeetcodejournalcourant = hex2xor(Mid(str, index, longueur_champs))
                index += longueur_champs

                'Position comptage des écritures jour
                numeroperformat = CLng("&H" & Mid(str, index, 8))
                index += 8
                While numeroperformat > 0
                    compte_atrouver = Mid(str, index, 8)
                    position_valeur = index
                    ' The search always restarts from the start position given to the function,
                    ' not from the journal record, so an entry anywhere after position can match.
                    position_valeur = position_debutinstruction
                    '00000020 000000901402000101021049AC1A01 00000000 00000000 00000022 0000000800000000 01401A0000000400 FFFF80000000 FFFF8000 00000000 00000000 00000000 00000004 00000195 00000022 10 0000001A 00000022 
                    'Recherche du compte comptable contrepartie
Recherche_ecriture:
                    ' Candidate entry records are the account reference followed by "00000020".
                    ' Each rejected candidate re-enters this label with position_valeur 17 past
                    ' its match, so every candidate is tried once and the retries end when IndexOf
                    ' returns -1.
                    position_deuxfindps = str.IndexOf(compte_atrouver & "00000020", position_valeur)
                    If position_deuxfindps <> -1 Then
                        'Trouver l'indicateur de fin buté après le pointeur de lecture
                        position_fininstruction = position_deuxfindps + 1
                        'je suis positionner sur les 8 derniers byte
                        position_fininstruction += 16
                        'Positionner sur la longueur de l'enregistrement
                        position_fininstruction += 8
                        'Positionner sur le libellé du compte
                        position_fininstruction += 8

                        If Mid(str, position_fininstruction, 8) <> "0000000" Then
                            ' A length field whose first two digits are not "00" is treated as a
                            ' false match and the search continues after it.
                            If Mid(str, position_fininstruction, 2) <> "00" Then
                                'Fabrication quadruple parenthèse à l'envers alors on bascule sur le prochain compte
                                position_valeur = position_deuxfindps + 1 + 16
                                GoTo Recherche_ecriture
                            End If
                            ' Skips the length field and its content.
                            longueur_champs = CLng("&H" & Mid(str, position_fininstruction, 8)) * 2 'Controller le nombre de caractère ex:5
                            position_fininstruction += 8
                            position_fininstruction += longueur_champs
                        Else
                            position_fininstruction += 8
                        End If

                        ' Same check on the second length-prefixed field.
                        If Mid(str, position_fininstruction, 2) <> "00" Then
                            'Fabrication quadruple parenthèse à l'envers alors on bascule sur le prochain compte
                            position_valeur = position_deuxfindps + 1 + 16
                            GoTo Recherche_ecriture
                        End If

                        longueur_champs = CLng("&H" & Mid(str, position_fininstruction, 8)) * 2 'Controller le nombre de caractère ex:5
                        position_fininstruction += 8

                        position_fininstruction += longueur_champs
                        ' Skips 32 more fixed digits to reach the field that must equal the
                        ' journal's header value.
                        position_fininstruction += 16 'Indicateur du type d'écriture
                        position_fininstruction += 8 '00000401
                        position_fininstruction += 8 'Numéro de compte

                        ' A candidate whose field here differs from the journal's header value
                        ' does not belong to this journal, so the search moves on.
                        If Mid(str, position_fininstruction, 8) <> codeentetezonesupplementaires Then
                            position_valeur = position_deuxfindps + 1 + 16
                            GoTo Recherche_ecriture
                        End If

                        'Lecture de la date de l'écriture comptable
                        position_deuxfindps += 1
                        position_deuxfindps += 16
                        prefixeetcodejournalcourant = date_priremex(CLng("&H" & Mid(str, position_deuxfindps, 8)))
                        instance.Date_ecriture = prefixeetcodejournalcourant
                        position_deuxfindps += 8
                        ' The account number is kept as its raw 8 hex digits.
                        instance.numero_compte = Mid(str, position_deuxfindps, 8)
                        position_deuxfindps += 8

                        'Lecture du numéro de pièce
                        If Mid(str, position_deuxfindps, 8) <> "0000000" Then
                            ' Piece number is length-prefixed and decoded pair by pair with Chr;
                            ' spaces are removed afterwards.
                            prefixeetcodejournalcourant = ""
                            longueur_champs = CLng("&H" & Mid(str, position_deuxfindps, 8)) * 2
                            position_deuxfindps += 8
                            For i = 1 To Len(Mid(str, position_deuxfindps, longueur_champs)) Step 2
                                prefixeetcodejournalcourant &= Chr(CLng("&H" & Mid(Mid(str, position_deuxfindps, longueur_champs), i, 2)))
                            Next
                            position_deuxfindps += longueur_champs
                            instance.Numero_piece = Replace(prefixeetcodejournalcourant, " ", "")
                        Else
                            position_deuxfindps += 8
                        End If

                        'Lecture du libellé de l'écriture
                        longueur_champs = CLng("&H" & Mid(str, position_deuxfindps, 8)) * 2
                        position_deuxfindps += 8
                        prefixeetcodejournalcourant = hex2xor(Mid(str, position_deuxfindps, longueur_champs))
                        instance.Libelle = prefixeetcodejournalcourant
                        position_deuxfindps += longueur_champs

                        'Lecture du montant de l'écriture comptable
                        prefixeetcodejournalcourant = Mid(str, position_deuxfindps, 16)
                        prefixeetcodejournalcourant = Replace(prefixeetcodejournalcourant, "'", "''")
                        prefixeetcodejournalcourant = controle_valeur(prefixeetcodejournalcourant)
                        prefixeetcodejournalcourant = PriremexMontant2(prefixeetcodejournalcourant, param2)
                        instance.Montant = prefixeetcodejournalcourant
                        position_deuxfindps += 16

                        'Lecture du type d'écriture comptable
                        Select Case Mid(str, position_deuxfindps, 8)
                            Case "00000000"
                                prefixeetcodejournalcourant = "D"
                            Case "00000001"
                                prefixeetcodejournalcourant = "C"
                            Case Else
                                prefixeetcodejournalcourant = "?"
                        End Select
                        instance.Sens = prefixeetcodejournalcourant
                        position_deuxfindps += 8

                        'Lecture du code lettrage
                        prefixeetcodejournalcourant = ""
                        ' The lettering code is 4 characters from the next 8 digits, one per digit
                        ' pair; spaces are removed, so an all-space code becomes empty.
                        For i = 1 To 8 Step 2
                            prefixeetcodejournalcourant &= Chr(CLng("&H" & Mid(Mid(str, position_deuxfindps, 8), i, 2)))
                        Next

                        instance.Code_lettrage = Replace(prefixeetcodejournalcourant, " ", "")

                        Tablo.Add(instance.code_journal & ";" & instance.Date_ecriture & ";" & instance.numero_compte & ";" & instance.Montant & ";" & instance.Sens & ";" & instance.Code_lettrage & ";" & instance.Libelle & ";" & instance.Numero_piece)
                    Else
                        ' No entry record accepted for the reference: a placeholder line with only
                        ' the journal code and the raw reference, followed by three empty fields.
                        Tablo.Add(instance.code_journal & ";" & compte_atrouver & ";" & ";" & ";")
                    End If
                    ' Moves to the next account reference; the entry search used its own cursors,
                    ' so index still points at the list.
                    index += 8
                    numeroperformat -= 1
                End While
                '.........................................................................
            End If


            'Consultation du livre suivant
            index = str.IndexOf(cle, index)
        End While
        traitement_ecritures = Tablo
    End Function

    ''' <summary>
    ''' Builds a 64-character string of 0 and 1 from the absolute value of Nombre, most significant
    ''' bit first; 5 gives 61 zeros then "101". Long.MinValue makes Math.Abs throw
    ''' OverflowException.
    ''' </summary>
    Private Shared Function ToBinary64String(ByVal Nombre As Long, param2 As String) As String
        'convertit un entier long en chaine binaire de 64 digits
        Dim resultat(63) As Char, i As Integer
        Nombre = Math.Abs(Nombre)

        'initialisation en zéros
        For i = 0 To 63
            resultat(i) = "0"
        Next i

        'Transformet et décale
        For i = 63 To 0 Step -1
            ' ChrW(48 + bit) gives the character "0" or "1".
            resultat(i) = ChrW(48 + (Nombre And 1))
            Nombre = Nombre >> 1
            If Nombre = 0 Then Exit For
        Next i

        Return New String(resultat)
    End Function

    ''' <summary>
    ''' Left-pads S with zeros to 64 characters; "101" becomes 61 zeros then "101". A string longer
    ''' than 64 is first replaced by an empty string, so it comes back as 64 zeros.
    ''' </summary>
    Private Shared Function PadTo64(S As String) As String
        If Len(S) > 64 Then
            PadTo64 = ""
        Else
            PadTo64 = S
        End If
        While Len(PadTo64) < 64 : PadTo64 = "0" & PadTo64 : End While
    End Function

End Class
