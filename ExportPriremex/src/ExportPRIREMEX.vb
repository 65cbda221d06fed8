<AttributeUsage(AttributeTargets.All)> _
Partial Public Class ExportPRIREMEX


    Private Shared dsPriremex As DataSet


    Private Shared id As Integer

    ''' <summary>
    ''' Each pair of hex digits becomes one character; with an empty input Nothing is returned.
    ''' </summary>
    Private Shared Function hex2ascii(ByVal hextext As String) As String
        '-----------------------------------------------------------------------------
        ' but : convertir une chaine hexa en caractère alphanum_rique
        ' entrée : chaine en hexa
        ' sotie : chaine ascii
        '-----------------------------------------------------------------------------
        Dim tmp As String, ascifin As String
        Dim i, [long] As Integer
        [long] = Len(hextext)
        i = 1
        While i <= [long]
            tmp = Mid$(hextext, i, 2)  'paquet de 2h <-> 1autre
            ascifin = ascifin + Chr(Val("&h" + tmp))
            i = i + 2
        End While
        Return (ascifin)
    End Function

    Private Shared Function controle_valeur(ByVal valeur As String) As String
        'controle valeur insérée
        valeur = Replace(valeur, "FFFF8000", "")
        If (valeur = "00000000") Then valeur = "0"
        If (valeur = "00000001") Then valeur = "1"
        Return (valeur)
    End Function

    Private Shared Function controle_valeurSQL(ByVal valeur As String) As String
        'controle valeur pour sql
        valeur = Replace(valeur, vbCr, vbTab) 'retourne un \T si detect \r
        ' Doubling the quote keeps the value inside an SQL string literal.
        valeur = Replace(valeur, "'", "''") 'saut une ' et met 2 ''
        Return (valeur)
    End Function

    Private Shared Function controle_valeurCodeQUADRA(ByVal valeur As String) As String
        'controle valeur code QUADRA
        valeur = Replace(valeur, vbCr, vbTab) 'retourne un \T si detect \r
        valeur = Replace(valeur, "'", "''") 'saut une ' et met 2 ''
        ' This runs after quotes are doubled, so a code keeps doubled quotes but loses spaces,
        ' dots and semicolons before upper-casing.
        valeur = Replace(valeur, " ", "")
        valeur = Replace(valeur, ".", "")
        valeur = Replace(valeur, ";", "")
        valeur = UCase(valeur)
        Return (valeur)
    End Function

    Private Shared Function date_priremex(ByVal valeurNumeric As Long) As String
        ' The offset is 367 days, so a count of 0 becomes OADate 367, which is 1 January 1901.
        valeurNumeric = valeurNumeric + 2 + 365 'addition 0h00 01/01/1900 c'est le dimanche 31 décembre 1899 0h00
        ' FromOADate cannot take values above this limit.
        If (valeurNumeric > 2958466) Then 'sup au max de vb => erreur sauf si 0
            ' Only this out-of-range value is turned into the FromOADate(0) date; every other one
            ' returns "ERR". The "d" format follows the current culture.
            If (valeurNumeric = 4294934895) Then
                Return (DateTime.FromOADate(0).ToString("d"))
            Else
                Return ("ERR")
            End If
        End If
        Return (DateTime.FromOADate(valeurNumeric).ToString("d"))
    End Function

    ''' <summary>
    ''' With an empty input the loop never runs, so Nothing is returned.
    ''' </summary>
    Private Shared Function hex2xor(ByVal hextext As String) As String
        '-----------------------------------------------------------------------------
        ' but : convertir une chaine hexa en caractère alphanum_rique
        ' entrée : chaine en hexa
        ' sotie : chaine ascii
        '-----------------------------------------------------------------------------
        Dim ascifin As String, ctr As Integer
        Dim i, [long] As Integer
        Dim bin As Long
        [long] = Len(hextext)
        i = 1
        While i <= [long]
            ' A pair that is not hexadecimal makes CLng throw, and an odd final digit is read on
            ' its own.
            bin = CLng("&H" & (Mid(hextext, i, 2)))
            ' XOR with FF inverts each byte, e.g. "BE" gives 0x41, which is "A".
            ctr = CInt(bin Xor &HFF)
            ascifin = ascifin + Chr(ctr)
            i = i + 2
        End While
        Return (ascifin)
    End Function



    Private Shared Function PriremexMontant2(ByVal S As String, ByVal Param2 As String) As String
        '-----------------------------------------------------------------------------
        ' but : récuparer valeur numerique depuis champ MONTANT PRIREMEX
        ' Entrée : 1 chaine de caractère hexa representant la valeur
        '          2 caractère identifiant type de valeur
        ' sortie : la valeur
        '-----------------------------------------------------------------------------
        Dim PosVirgule As Integer
        Dim Suite As String
        Dim Partie_Decimale As String
        Dim MontantL As Long
        Dim MontantD As Double
        Dim BType As String
        ' The second and third hex digits give both the scale as a number and the type code as
        ' text, e.g. "0A" gives 10 and "F8" gives 248.
        PosVirgule = Val("&H" & Mid(S, 2, 2) & "&")
        BType = Mid(S, 2, 2)
        ' These two exact 16-digit patterns count as zero and skip the bit decoding.
        If ((S = "0000000000000000") Or _
            (S = "C0E0000000000000")) Then
            'affecte 0
            Return ("0")
        Else

            ' Only an InvalidCastException yields "0"; any other conversion exception goes to the
            ' caller.
            Try
                MontantL = Convert.ToInt64(CDec("&H" & S))
            Catch myerror As InvalidCastException
                '       lerreur est lexception
                Return ("0")
            End Try

            'a partir  d'ici converti en binaire et arrreter partir car pas besoin pour controler les erreurs
            Suite = ToBinary64String(MontantL, Param2)
            ' For types F8 to FF the whole value is a fraction: the integer part is forced to "0",
            ' or "1" for FF, and the fraction is read from a column that depends on the type.
            Select Case BType
                Case "F8" 'inverse signe + mantisse de 60 -> NOK
                    Suite = Mid(Suite, 1, 5) + "0000" + Mid(Suite, 10, 2) + "1" + Mid(Suite, 13)
                    Partie_Decimale = Mid(Suite, 6, 64)
                    Suite = "0"
                Case "F9"
                    Suite = Mid(Suite, 1, 6) + "000" + Mid(Suite, 10)
                    Partie_Decimale = Mid(Suite, 7, 64)
                    Suite = "0"
                Case "FA"
                    Suite = Mid(Suite, 1, 7) + "00" + Mid(Suite, 10, 1) + "01" + Mid(Suite, 13)
                    Partie_Decimale = Mid(Suite, 8, 64)
                    Suite = "0"
                Case "FB"
                    Suite = Mid(Suite, 1, 8) + "0" + Mid(Suite, 10, 1) + "0" + Mid(Suite, 12)
                    Partie_Decimale = Mid(Suite, 9, 64)
                    Suite = "0"
                Case "FC"
                    Suite = Mid(Suite, 1, 9) + "0" + Mid(Suite, 11, 1) + "1" + Mid(Suite, 13)
                    Partie_Decimale = Mid(Suite, 10, 64)
                    Suite = "0"
                Case "FD"
                    Partie_Decimale = Mid(Suite, 11, 64)
                    Suite = "0"
                Case "FE"
                    Suite = Mid(Suite, 1, 11) + Mid(Suite, 13)
                    Partie_Decimale = Mid(Suite, 11, 64)
                    Suite = "0"
                Case "FF"
                    Partie_Decimale = Mid(Suite, 13, 64)
                    Suite = "1"
                ' Here the scale sets the split, e.g. with 8 the fraction starts at column 22 and
                ' the integer part is 19 bits from column 3.
                Case Else
                    Partie_Decimale = Mid(Suite, 14 + PosVirgule, 64)
                    Suite = Mid(Suite, 3, 11 + PosVirgule)
            End Select
            'traitement reste (calcul partie entiere)
            Select Case BType
                Case "00"
                    Suite = Mid(Suite, 1, 9) + "1" + Mid(Suite, 11, 1) 'on accepte 1 bit de dep
                Case "02"
                    Suite = Mid(Suite, 1, 9) + Mid(Suite, 11)
                Case "03"
                    Suite = Mid(Suite, 1, 9) + Mid(Suite, 11)
                Case "04"
                    Suite = Mid(Suite, 1, 8) + Mid(Suite, 11)
                Case "05"
                    Suite = Mid(Suite, 1, 8) + Mid(Suite, 11)
                Case "06"
                    Suite = Mid(Suite, 1, 8) + Mid(Suite, 11)
                Case "07"
                    Suite = Mid(Suite, 1, 8) + Mid(Suite, 11)
                Case "08" 'OK
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "09"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0A"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0B"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0C"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0D"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0E"
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "0F" 'OK
                    Suite = Mid(Suite, 1, 7) + Mid(Suite, 11)
                Case "10"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                    'supr par OR et decal a droite les zero en tete de mantize <- enleve le 1 et met 0<- (code vba) et supr
                Case "11" 'OK
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                    'supr par OR et decal a droite les zero en tete de mantize <- enleve le 1 et met 0<- (code vba) et supr
                Case "12"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "13"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "14"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "15"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "16"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "17"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "18"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "19"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1A" 'OK
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1B"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1C"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1D"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1E"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "1F"
                    Suite = Mid(Suite, 1, 6) + Mid(Suite, 11)
                Case "20"
            End Select

            ' Scales of 240 and over, which include the F8 to FF types, keep the single "0" or "1"
            ' set above.
            If PosVirgule < 240 Then 'la partie des 0 de calage de l'exposant 
                Suite = Mid(Suite, 3, 10 + PosVirgule)
            End If
            ' The bit string must hold only 0 and 1 and at most 64 digits.
            MontantL = Convert.ToInt64(Suite, 2) 'converion binaire en nombre base 10 (long)
            MontantD = FromBinD(Partie_Decimale)
            ' CStr formats with the current culture, so the decimal separator follows the machine
            ' settings.
            PriremexMontant2 = CStr(MontantL + MontantD)
        End If
    End Function

    Private Shared Function FromBinD(ByVal Number As String) As Double
        'convertir une partie décimale binaire en valeur décimale
        Dim i As Double = 1
        Dim Longueur As Double = Len(Number)
        Dim Resultat As Double
        Dim Bit As Integer
        For i = 1 To Longueur
            Bit = Convert.ToInt16(Mid(Number, CInt(i), 1), 2)
            ' Bit i weighs 2^-i, so "101" gives 0.5 + 0.125 = 0.625; an empty string gives 0 and
            ' any digit other than 0 or 1 throws.
            Resultat = Resultat + Bit * Math.Pow(2, -i)
        Next
        Return Resultat
    End Function
End Class
