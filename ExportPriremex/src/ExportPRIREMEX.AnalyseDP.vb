' Parses one record, held as a string of hexadecimal characters, and copies its named values into
' a Champs_DP object that is returned. Analyse_DP walks the string with a 1-based cursor, Place,
' checking fixed marker codes, skipping fixed-width blocks and reading 8-character length prefixes
' that are doubled into character counts before each text piece is passed to hex2xor. After the
' header it reads a field count and loops over the fields. Each field's value is either inline or
' a reference to an object elsewhere in the same string, which is read through a second cursor so
' the main cursor stays in place. Each value is then cleaned according to its field name and
' stored, and CodeQuadra is finally derived from CodeDossier, or set to ERREUR when a required
' marker is missing.
Partial Public Class ExportPRIREMEX

    ''' <summary>
    ''' No return type is declared, so the function returns Object, and that value is always the
    ''' champs_dp built below. str must begin at the record's marker, because the first check reads
    ''' from position 1.
    ''' </summary>
    Public Shared Function Analyse_DP(ByVal str As String, ByVal param2 As String)

        'Analyse des méthodes
        Dim Place As Integer = 1
        ' Tailles holds the length of the next piece in hex characters, which is twice the byte
        ' count read from its prefix.
        Dim Tailles As Integer = 0
        Dim Nom_champ As String

        Dim nb_champs As Integer = 0
        Dim nb_entrees As Integer = 0

        Dim code_objet As String
        ' mdur carries the raw value of the current field from the value-reading steps to the
        ' field-name dispatch. Inside the entry loops each entry overwrites it, so only the last
        ' entry's value reaches the dispatch.
        Dim mdur As String
        ' champs_dp is the only result. Every ERREUR exit returns it with CodeQuadra set and no
        ' field assigned by this method.
        Dim champs_dp As New Champs_DP
        Dim Dte As Double
        ' cle_entree receives each entry key while referenced objects are read. At the end it is
        ' reassigned to hold the computed CodeQuadra.
        Dim cle_entree As String = ""
        ' The record must open with this six-character marker, or the function jumps to fin at
        ' once. A string shorter than six characters also fails the test, because Mid then returns
        ' fewer characters.
        If Mid(str, Place, 6) <> "233320" Then
            champs_dp.CodeQuadra = "ERREUR"
            GoTo fin
        End If
        Place = Place + 6
        ' Each length prefix is 8 hex characters giving a byte count, and doubling turns it into a
        ' count of hex characters. Example: prefix 0000000C is 12 bytes, so Tailles = 24 and the
        ' next 24 characters are the encoded name.
        Tailles = CInt(CLng("&H" & Mid(str, Place, 8)) * 2)
        Place = Place + 8
        ' The first name follows the marker as a length-prefixed piece passed to hex2xor. Place
        ' then moves past it by Tailles characters.
        Nom_champ = hex2xor(Mid(str, Place, Tailles))

        Place += Tailles
        'Find Objet définition de formulaire avec sa Méthode
        If Mid(str, Place, 8) <> "000000C1" Then
            ' A second fixed marker must follow the first name. Without it the record is rejected
            ' in the same way as above.
            champs_dp.CodeQuadra = "ERREUR"
            GoTo fin
        End If
        ' This steps past the marker, and the three 8-character blocks after it are skipped
        ' without being read. The cursor therefore lands on the next length prefix 32 characters
        ' after the marker's start.
        Place += 8

        ' On passe l'index
        Place += 8

        'On passe l'id du formulaire
        Place += 8

        'on passe l'id
        Place += 8

        'Find lenght Nom de Methode
        Tailles = CInt(CLng("&H" & Mid(str, Place, 8)) * 2)
        ' The same length-prefix pattern is used twice more, for a name and then a value. Each
        ' piece moves Place forward by 8 plus its own length.
        Place = Place + 8
        Nom_champ = hex2xor(Mid(str, Place, Tailles))
        Place += Tailles
        'Find lenght value
        Tailles = CInt(CLng("&H" & Mid(str, Place, 8)) * 2)
        Place = Place + 8
        Nom_champ = hex2xor(Mid(str, Place, Tailles))
        Place += Tailles
        'Find nb DossiersFRom UsedFormsAGA
        While True
            ' IndexOf is 0-based while Place is 1-based, so Place - 1 starts the search at the
            ' cursor itself. The result replaces Place, which holds a 0-based index of the pattern
            ' until the conversion after the loop.
            Place = str.IndexOf("0000000300000008", Place - 1)
            ' If the pattern does not occur after the cursor, the field list cannot be located and
            ' the record is rejected with ERREUR.
            If Place = -1 Then
                champs_dp.CodeQuadra = "ERREUR"
                GoTo fin
            End If
            ' With Place 0-based, Mid(str, Place - 7, 8) takes the eight characters just before
            ' the match. Example: a match at index 40 reads 1-based positions 33 to 40, which are
            ' indexes 32 to 39. A match preceded by 0000000E is skipped, and any other match ends
            ' the search.
            If Mid(str, Place - 7, 8) <> "0000000E" Then Exit While
            ' Adding 2 makes the next IndexOf, which starts at Place - 1, begin one index after
            ' the rejected match, so the same occurrence is not found again.
            Place = Place + 2

        End While
        ' Adding 1 converts the 0-based match index back to a 1-based Mid position. Adding 16 then
        ' skips the 16-character pattern and leaves Place on the 8-character field count.
        Place += 1
        Place = Place + 16
        ' The field count is read as plain hex, without doubling. For example, 00000003 gives
        ' three passes of the loop below, and a count of zero skips the loop and leaves every
        ' field unset.
        nb_champs = CInt(CLng("&H" & Mid(str, Place, 8)))
        Place = Place + 8

        ' Each pass reads one field: a length-prefixed name, then an 8-character type code that
        ' decides how the value is laid out. The value is then stored according to the name.
        While nb_champs > 0
            ' A field whose value is not read below has none, not the previous field's value.
            mdur = Nothing
            Tailles = CInt(CLng("&H" & Mid(str, Place, 8)) * 2)
            Place = Place + 8
            Nom_champ = hex2xor(Mid(str, Place, Tailles))

            Place += Tailles
            ' Type 00000001 holds an 8-character value inline. Type 00000002 has an 8-character
            ' block before its value, and that block is skipped. Type 00000003 introduces a
            ' sub-type that is either a reference or an inline length-prefixed string.
            Select Case (Mid(str, Place, 8))
                Case "00000001"
                    Place = Place + 8
                    ' The value is kept as 8 raw hex characters and is not decoded. Cases such as
                    ' dateEntreeClient and dteCloture convert it with &H, and other cases use it
                    ' as text.
                    mdur = Mid(str, Place, 8)
                    Place = Place + 8
                Case "00000002"
                    Place = Place + 8
                    Place = Place + 8
                    mdur = Mid(str, Place, 8)
                    Place = Place + 8
                ' The sub-type code follows directly after the type code. A sub-type other than
                ' 00000000 or 00000001 reads nothing, so mdur stays Nothing for this field.
                Case "00000003"
                    Place = Place + 8
                    Select Case (Mid(str, Place, 8))
                        ' With sub-type 00000000, the next 8 characters are the code of another
                        ' object in the same string, and the value is read from that object. A
                        ' code of 00000000 refers to no object, so the field gets no value.
                        Case "00000000"
                            Place = Place + 8
                            code_objet = Mid(str, Place, 8)
                            ' Only Place moves past the reference. The referenced object is
                            ' read through position_objet, so the main cursor never jumps into it and
                            ' the field loop continues right after the reference.
                            Place = Place + 8
                            Dim position_objet As Integer
                            If code_objet <> "00000000" Then
                                'Place de la premiére occurence du code objet (si exist)
                                If Place < str.Length Then
                                    ' The object is found as its code followed by 0000000E,
                                    ' searching first from the cursor onward. The length test
                                    ' keeps the start index inside the string, because IndexOf
                                    ' rejects a start index beyond the string's length.
                                    position_objet = str.IndexOf(code_objet & "0000000E", Place)
                                Else
                                    position_objet = -1
                                End If
                                ' Place de la 1ére occurence de l'enregistrement à partir du début (si exist)
                                If position_objet = -1 Then
                                    'On cherche à partir du début de la feuille (si Place = "")
                                    position_objet = str.IndexOf(code_objet & "0000000E", 1)
                                End If
                                'Place du Nombre de méthodes 
                                position_objet += 1
                                'Place du Nombre de méthodes 
                                position_objet += 16
                                ' The two increments above turn the 0-based index into a 1-based
                                ' position just after the 16-character search key. When neither
                                ' search finds the key, -1 + 1 + 16 = 16, so 16 means not found.
                                ' Exit Select then leaves the sub-type Select with mdur still
                                ' Nothing.
                                If position_objet = 16 Then
                                    Exit Select
                                Else
                                    ' The 8 characters after the key give the object's layout.
                                    ' Each layout starts with an entry count and then loops over
                                    ' the entries, leaving in mdur only the last entry's value.
                                    Select Case (Mid(str, position_objet, 8))
                                        ' In layout 00000003, each entry is an 8-character key
                                        ' followed by either a sentinel, 00000000 or FFFF8000,
                                        ' kept as text, or by a length-prefixed string passed to
                                        ' hex2xor.
                                        Case "00000003"
                                            position_objet = position_objet + 8
                                            nb_entrees = CInt(CLng("&H" & Mid(str, position_objet, 8)))
                                            position_objet = position_objet + 8
                                            While nb_entrees > 0

                                                cle_entree = Mid(str, position_objet, 8)
                                                position_objet = position_objet + 8
                                                Select Case Mid(str, position_objet, 8)

                                                    Case "00000000"
                                                        mdur = "00000000"
                                                        position_objet = position_objet + 8
                                                    Case "FFFF8000"
                                                        mdur = "FFFF8000"
                                                        position_objet = position_objet + 8
                                                    Case Else
                                                        ' Any other value here is a byte length, doubled to
                                                        ' count hex characters, followed by that many
                                                        ' characters passed to hex2xor.
                                                        Tailles = CInt(CLng("&H" & Mid(str, position_objet, 8)) * 2)
                                                        position_objet = position_objet + 8
                                                        mdur = hex2xor(Mid(str, position_objet, Tailles))
                                                        position_objet += Tailles
                                                End Select
                                                nb_entrees -= 1
                                            End While


                                        ' In layout 00000001, the cursor skips the count and 16
                                        ' more characters, and then count - 1 entries are read.
                                        ' Each entry is an 8-character block that is skipped,
                                        ' followed by an 8-character value. Example: a count of 3
                                        ' gives two passes, and mdur ends with the second value.
                                        Case "00000001"
                                            position_objet = position_objet + 8
                                            nb_entrees = CInt(CLng("&H" & Mid(str, position_objet, 8)))
                                            position_objet = position_objet + 24
                                            While nb_entrees > 1
                                                position_objet = position_objet + 8

                                                If Mid(str, position_objet, 8) = "FFFF8000" Then
                                                    mdur = "FFFF8000"

                                                Else
                                                    ' Values other than FFFF8000 are converted from hex
                                                    ' to decimal text, so 0000000A becomes 10. The date
                                                    ' cases below parse this decimal text with CDbl, not
                                                    ' with &H.
                                                    mdur = CLng("&H" & Mid(str, position_objet, 8)).ToString
                                                End If
                                                nb_entrees = nb_entrees - 1
                                                position_objet = position_objet + 8
                                            End While

                                        ' Layouts 00000006 and 00000004 are read the same way: a
                                        ' key, then an 8-character value. The value is kept as
                                        ' FFFF8000 or converted from hex to decimal text.
                                        Case "00000006"

                                            position_objet = position_objet + 8

                                            nb_entrees = CInt(CLng("&H" & Mid(str, position_objet, 8)))
                                            position_objet = position_objet + 8
                                            While nb_entrees > 0

                                                cle_entree = Mid(str, position_objet, 8)
                                                position_objet = position_objet + 8
                                                If Mid(str, position_objet, 8) = "FFFF8000" Then
                                                    mdur = "FFFF8000"
                                                Else
                                                    mdur = CLng("&H" & Mid(str, position_objet, 8)).ToString
                                                End If
                                                nb_entrees = nb_entrees - 1
                                                position_objet = position_objet + 8
                                            End While
                                        Case "00000004"
                                            position_objet = position_objet + 8
                                            nb_entrees = CInt(CLng("&H" & Mid(str, position_objet, 8)))
                                            position_objet = position_objet + 8
                                            While nb_entrees > 0
                                                cle_entree = Mid(str, position_objet, 8)
                                                position_objet = position_objet + 8
                                                If Mid(str, position_objet, 8) = "FFFF8000" Then
                                                    mdur = "FFFF8000"
                                                Else
                                                    mdur = CLng("&H" & Mid(str, position_objet, 8)).ToString
                                                End If
                                                nb_entrees = nb_entrees - 1
                                                position_objet = position_objet + 8
                                            End While
                                        ' In layout 00000005, each entry is a key followed by a
                                        ' 16-character value kept as raw hex text. The cursor
                                        ' therefore advances by 16, not 8, after each value.
                                        Case "00000005"
                                            position_objet = position_objet + 8
                                            nb_entrees = CInt(CLng("&H" & Mid(str, position_objet, 8)))

                                            position_objet = position_objet + 8
                                            While nb_entrees > 0

                                                cle_entree = Mid(str, position_objet, 8)
                                                position_objet = position_objet + 8
                                                mdur = Mid(str, position_objet, 16)
                                                nb_entrees = nb_entrees - 1
                                                position_objet += 16
                                            End While
                                        ' For an unknown layout, mdur receives tab-separated text:
                                        ' the field name, the layout code followed by -0000000X,
                                        ' and the object code. Nom_champ becomes ERREUR, which no
                                        ' case below matches, so nothing is stored for this field.
                                        Case Else
                                            mdur = Nom_champ & vbTab & Mid(str, position_objet, 8) & "-0000000X" & vbTab & code_objet
                                            Nom_champ = "ERREUR"
                                    End Select
                                End If
                            End If

                        ' With sub-type 00000001, the value is an inline length-prefixed string
                        ' that is read and passed to hex2xor the same way as a field name.
                        Case "00000001"
                            Place = Place + 8
                            Tailles = CInt(CLng("&H" & Mid(str, Place, 8)) * 2)
                            Place = Place + 8
                            mdur = hex2xor(Mid(str, Place, Tailles))
                            Place += Tailles

                    End Select
            End Select

            ' Most text cases double single quotes, pass the value through controle_valeur and
            ' store it. Identifier-like cases also remove spaces, and address cases first replace
            ' carriage returns with tabs. A name with no case is dropped.
            Select Case Nom_champ
                Case "NumAdhesAGA"
                    ' In this case spaces are removed before controle_valeur. In mm, NumCDI and
                    ' NumeroRCS the space removal comes after it instead.
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.Numadhesaga = mdur
                Case "NomAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Nomaga = (mdur)
                Case "AdresAGA1"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adresaga1 = (mdur)
                Case "AdresAGA2"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adresaga2 = (mdur)
                Case "CPAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.cpaga = (mdur)
                Case "VilleAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.villeaga = (mdur)
                Case "elaga"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.elaga = (mdur)
                Case "FaxAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.faxaga = (mdur)
                Case "NumAgremAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.numagremaga = (mdur)
                Case "siretAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.siretaga = (mdur)
                Case "AdhesAGA"
                    ' AdhesAGA expects the decimal text produced by a referenced entry. The
                    ' FFFF8000 sentinel becomes 0 before CDbl, so that sentinel passes 0 to
                    ' date_priremex.
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CDbl(mdur)
                    champs_dp.adhesaga = date_priremex(Dte)
                Case "nomDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.nomDossier = (mdur)
                Case "Activite"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Activite = (mdur)
                Case "Adr1Greffe"
                    ' Carriage returns are replaced by tabs before the quotes are doubled, so the
                    ' stored address contains no vbCr.
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adr1Greffe = (mdur)
                Case "Adr2Greffe"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adr2Greffe = (mdur)
                Case "AdrCaisCadres"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrCaisCadres = (mdur)
                Case "AdrCaisRetCompNonC"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrCaisRetCompNonC = (mdur)
                Case "AdrCdi1"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrCdi1 = (mdur)
                Case "AdrCdi2"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrCdi2 = (mdur)
                Case "Adresse1"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adresse1 = (mdur)
                Case "Adresse2"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adresse2 = (mdur)
                Case "Adresse3"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adresse3 = (mdur)
                Case "AdresseAssedic"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdresseAssedic = (mdur)
                Case "AdresseSiegeSocial"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdresseSiegeSocial = (mdur)
                Case "AdresseUrssaf"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdresseUrssaf = (mdur)
                Case "adressPrincipalEtablisst"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.adressPrincipalEtablisst = (mdur)
                Case "AdrPrevCadres"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrPrevCadres = (mdur)
                Case "AdrRec1"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrRec1 = (mdur)
                Case "AdrRec2"
                    mdur = Replace(mdur, vbCr, vbTab)
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrRec2 = (mdur)
                Case "Ape"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Ape = (mdur)
                Case "Assedic"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Assedic = (mdur)
                Case "AssedicCh"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AssedicCh = (mdur)
                Case "BaseTVA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.BaseTVA = (mdur)
                Case "bureaudistribCP"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.bureaudistribCP = (mdur)
                Case "bureaudistribVille"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.bureaudistribVille = (mdur)
                Case "capital"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    ' param2 is used only here and in the other amount fields, and is passed
                    ' straight to PriremexMontant2.
                    mdur = PriremexMontant2(mdur, param2)
                    ' PriremexMontant2 turns the text into an amount, which is divided by 6.55957
                    ' and rounded to two decimals. Example: 655.957 gives 100, and 1000 gives
                    ' 152.45.
                    champs_dp.capital = Math.Round(CDbl(mdur) / 6.55957, 2).ToString

                Case "capitalEuros"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    mdur = PriremexMontant2(mdur, param2)
                    champs_dp.capitalEuros = Math.Round(CDbl(mdur) / 6.55957, 2).ToString
                Case "CleRecette"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CleRecette = (mdur)
                Case "CodeActivite"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodeActivite = (mdur)
                Case "CodeComptable"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodeComptable = (mdur)
                Case "CodeDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodeDossier = (mdur)
                Case "CodeInseeCommune"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodeInseeCommune = (mdur)
                Case "CodeOptionTDS"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodeOptionTDS = (mdur)
                Case "CodePostal"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodePostal = mdur
                Case "codeRecup"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.codeRecup = mdur
                Case "CPCdi"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CPCdi = mdur
                Case "CPGreffe"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CPGreffe = mdur
                Case "CPRec"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.CPRec = mdur

                Case "dateEntreeClient"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, "FFFF8000", "0")
                    ' Unlike AdhesAGA, this value is parsed as hex, so it expects the raw 8
                    ' characters of an inline value. For example, 0000000A gives 10, and the
                    ' FFFF8000 sentinel has already become 0, which &H0 turns into 0.
                    Dte = CLng("&H" & (mdur))
                    champs_dp.dateEntreeClient = date_priremex(Dte)
                Case "DateDeCreation"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CLng("&H" & (mdur))
                Case "dteCloture"
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CLng("&H" & (mdur))
                    ' dteCloture uses the same hex parsing as dateEntreeClient but skips the quote
                    ' doubling, which would not change hex digits anyway.
                    champs_dp.dteCloture = date_priremex(Dte)
                Case "Email"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Email = mdur
                Case "EmpCaisCadres"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.EmpCaisCadres = mdur
                Case "EmpCotRetCompNonC"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.EmpCotRetCompNonC = mdur
                Case "EmpMedTrav"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.EmpMedTrav = mdur
                Case "EmpPrevCadres"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.EmpPrevCadres = mdur
                Case "expertComptableSignataireAvecNom"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.expertComptableSignataireAvecNom = mdur
                Case "Fax"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Fax = mdur
                Case "formeJuridique"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.formeJuridique = mdur
                Case "Greffe"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Greffe = mdur

                Case "Insp"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Insp = mdur
                Case "MissionsEntiteDeFacturation"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.MissionsEntiteDeFacturation = mdur
                Case "MissionsForfait"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.MissionsForfait = mdur
                Case "MissionsGroupeDeFacturation"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.MissionsGroupeDeFacturation = mdur
                Case "MissionsTP"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.MissionsTP = mdur
                Case "mm"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    mdur = Replace(mdur, " ", "")
                    champs_dp.mm = mdur
                Case "nbTitres"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.nbTitres = mdur
                Case "Ndoss"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Ndoss = mdur
                Case "nomEtablissement"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.nomEtablissement = mdur
                Case "NumCDI"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    mdur = Replace(mdur, " ", "")
                    champs_dp.NumCDI = mdur
                Case "NumeroRCS"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    mdur = Replace(mdur, " ", "")
                    champs_dp.NumeroRCS = mdur
                Case "rcs"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Rcs = mdur
                Case "NumRecette"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.NumRecette = mdur
                Case "NumTVAIntra"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.NumTVAIntra = mdur
                Case "NuméroFrp"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.NuméroFrp = mdur
                Case "RaisonSociale"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.RaisonSociale = mdur
                Case "RegimeFiscal"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.RegimeFiscal = mdur
                Case "RegimeTVA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.RegimeTVA = mdur
                Case "RepresentantLegal"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.RepresentantLegal = mdur
                Case "responsableDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.responsableDossier = mdur
                ' responsableDossier and ResponsableDossier differ only in the case of the first
                ' letter. They are stored in separate fields, responsableDossier and
                ' ResponsableDossierM.
                Case "ResponsableDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.ResponsableDossierM = mdur
                Case "responsableDossierAvecNom"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.responsableDossierAvecNom = mdur
                ' ResponsableEntreprise, TelCdi and TypeEmployeur only have their quotes doubled
                ' and are stored without going through controle_valeur.
                Case "ResponsableEntreprise"
                    mdur = Replace(mdur, "'", "''")
                    champs_dp.ResponsableEntreprise = mdur
                Case "RespPaye"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.RespPaye = mdur
                Case "RetraiteCh"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.RetraiteCh = mdur
                Case "sGuid"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.sGuid = mdur
                Case "Siren"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, " ", "")
                    mdur = controle_valeur(mdur)
                    champs_dp.Siren = mdur
                Case "Siret"
                    mdur = Replace(mdur, " ", "")
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Siret = mdur
                Case "Specifique_au_SA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Specifique_au_SA = mdur


                Case "Specifique_aux_SARL_SNC"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Specifique_aux_SARL_SNC = mdur
                Case "Specifique_SARL_SNC"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Specifique_SARL_SNC = mdur
                Case "StatutFiscal"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.StatutFiscal = mdur
                Case "TelCdi"
                    mdur = Replace(mdur, "'", "''")
                    champs_dp.TelCdi = mdur
                Case "Telephone"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Telephone = mdur
                Case "TelMedTrav"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelMedTrav = mdur
                Case "TelPrevCadres"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelPrevCadres = mdur
                Case "TelUrssaf"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelUrssaf = mdur
                Case "TypeEmployeur"
                    mdur = Replace(mdur, "'", "''")
                    champs_dp.TypeEmployeur = mdur
                Case "TélCaisCadres"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelCaisCadres = mdur
                Case "TélEmpCotRetCompNonC"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelEmpCotRetCompNonC = mdur
                Case "Urssaf"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Urssaf = mdur
                Case "UrssafCh"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.UrssafCh = mdur
                Case "ValNomTitresEuro"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    mdur = PriremexMontant2(mdur, param2)
                    ' This uses the same conversion as capital: an amount from PriremexMontant2,
                    ' divided by 6.55957 and rounded to two places.
                    champs_dp.ValNomTitresEuro = Math.Round(CDbl(mdur) / 6.55957, 2).ToString
                Case "Ville"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Ville = mdur
                Case "VilleCdi"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.VilleCdi = mdur
                Case "VilleGreffe"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.VilleGreffe = mdur
                Case "VilleRec"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.VilleRec = mdur
                Case "VilleUrssaf"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.VilleUrssaf = mdur

                Case "AdresseBanqueDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdresseBanqueDossier = mdur
                Case "CGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.CGA = mdur
                Case "CodMedTrav"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.CodMedTrav = mdur
                Case "CPCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.CPCGA = mdur
                Case "EmpCaisPrevNonC"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.EmpCaisPrevNonC = mdur
                Case "FaxCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.FaxCGA = mdur
                Case "NomBanqueDossier"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.NomBanqueDossier = mdur
                Case "siretCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.siretCGA = mdur
                Case "TelAssedic"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelAssedic = mdur
                Case "TelCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.telCGA = mdur
                Case "Telephone2"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Telephone2 = mdur
                Case "TelRec"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelRec = mdur
                Case "VilleCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.VilleCGA = mdur
                Case "OrgAlloc"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.OrgAlloc = mdur
                Case "adralloc"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.Adralloc = mdur
                Case "telalloc"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.telalloc = mdur
                Case "adrmedtrav"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.adrmedtrav = mdur
                Case "adrcaisprevnonc"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.adrcaisprevnonc = mdur

                Case "TelAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.TelAGA = mdur
                Case "DateAdhesion"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CDbl(mdur)
                    ' DateAdhesion and the two radiation dates follow AdhesAGA: decimal text, the
                    ' sentinel replaced by 0, CDbl, then date_priremex.
                    champs_dp.DateAdhesion = date_priremex(Dte)
                Case "DateRadiationAGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CDbl(mdur)
                    champs_dp.DateRadiationAGA = date_priremex(Dte)
                Case "DateRadiationCGA"
                    mdur = Replace(mdur, "'", "''")
                    mdur = Replace(mdur, "FFFF8000", "0")
                    Dte = CDbl(mdur)
                    champs_dp.DateRadiationCGA = date_priremex(Dte)
                Case "NCentre"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.NCentre = mdur
                Case "NomDuCentre"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.NomDuCentre = mdur
                Case "AdrC1"
                    mdur = Replace(mdur, "'", "''")
                    mdur = controle_valeur(mdur)
                    champs_dp.AdrC1 = mdur


            End Select

            ' Parsing stops when the field count reaches zero, not at the end of the string, so
            ' characters after the last counted field are not read by this loop.
            nb_champs -= 1
        End While
        ' CodeQuadra comes from the first six characters of the controle_valeurCodeQUADRA result
        ' for CodeDossier. If those characters are numeric they are left-padded with zeros to six,
        ' so 123 becomes 000123. Otherwise they are kept as they are and may be shorter than six.
        If IsNumeric(Left(controle_valeurCodeQUADRA(champs_dp.CodeDossier), 6)) = True Then
            cle_entree = Left(controle_valeurCodeQUADRA(champs_dp.CodeDossier), 6)
            cle_entree = cle_entree.PadLeft(6, "0"c)
        Else
            cle_entree = Left(controle_valeurCodeQUADRA(champs_dp.CodeDossier), 6)
        End If
        champs_dp.CodeQuadra = cle_entree
fin:
        ' The normal path and every ERREUR exit through fin return the same champs_dp object.
        Return champs_dp
    End Function

End Class
