Partial Public Class ExportPRIREMEX
    ''' <summary>
    ''' Getter view of one journal-entry line. Every value is a String, including Montant and
    ''' Date_ecriture. Formatting and parsing of amounts and dates therefore belong to the code that
    ''' fills the record and the code that reads it.
    ''' </summary>
    Public Interface iChamps_ecritures
        ''' <summary>
        ''' Code holding only iChamps_ecritures can read a line but cannot change it, because the
        ''' interface declares getters only. Writes go through the public fields of
        ''' Champs_ecritures.
        ''' </summary>
        Function GetDate_ecriture() As String
        Function GetNumero_piece() As String
        Function GetLibelle() As String
        Function GetLibelle_suite() As String
        ''' <summary>
        ''' Getnumero_compte and Getcode_journal have a lower-case letter after Get. VB resolves
        ''' names without regard to case, so a caller writing GetNumero_compte reaches the same
        ''' member.
        ''' </summary>
        Function Getnumero_compte() As String
        Function Getcode_journal() As String
        ''' <summary>
        ''' GetMontant and GetSens are separate calls. A reader that needs a signed amount must
        ''' fetch both strings and combine them itself.
        ''' </summary>
        Function GetMontant() As String
        Function GetSens() As String
        Function GetCode_lettrage() As String
        Function GetType_ecriture() As String
        ''' <summary>
        ''' Adding a member to this interface forces Champs_ecritures, and any other implementer, to
        ''' add a method with a matching Implements clause, or the project no longer compiles.
        ''' </summary>
        Function GetName() As String

    End Interface
    ''' <summary>
    ''' Mutable carrier for one journal-entry line. A builder assigns the public fields in any order
    ''' and hands the object on as iChamps_ecritures. Nothing is validated or copied, so a field
    ''' changed after hand-off is seen by every later Get call on that same object.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_ecritures
        Implements iChamps_ecritures

        ''' <summary>
        ''' Public fields set directly by whoever builds the record. The Get methods return them
        ''' unchanged, and a field never set comes back as Nothing.
        ''' </summary>
        Public Date_ecriture As String
        ''' <summary>
        ''' Numero_piece is kept as text, so a value such as "000123" keeps its leading zeros
        ''' exactly as the builder stored them.
        ''' </summary>
        Public Numero_piece As String
        ''' <summary>
        ''' Libelle and Libelle_suite are independent fields. Nothing joins, trims or truncates
        ''' them, so a reader wanting one combined label must concatenate them itself.
        ''' </summary>
        Public Libelle As String
        Public Libelle_suite As String
        ''' <summary>
        ''' numero_compte is a plain string. The chart-of-accounts record keeps its number in
        ''' NumeroCompte, and no code in these classes compares the two values.
        ''' </summary>
        Public numero_compte As String
        ''' <summary>
        ''' code_journal is stored as text. Champs_journal keeps its own code in a field named
        ''' CodeJournal, and any pairing of a line with its journal is an exact string comparison
        ''' done by the reader.
        ''' </summary>
        Public code_journal As String
        ''' <summary>
        ''' The amount and its direction are kept in two separate String fields and exported as
        ''' given. Nothing in this class checks that they agree.
        ''' </summary>
        Public Montant As String
        ''' <summary>
        ''' Sens is independent of Montant. For example, two lines both holding Montant "150.00"
        ''' differ in direction only through the Sens string each carries.
        ''' </summary>
        Public Sens As String
        ''' <summary>
        ''' Code_lettrage is often left unset. An unset value comes back as Nothing, and a reader
        ''' calling Trim or Length on it without a check gets a NullReferenceException.
        ''' </summary>
        Public Code_lettrage As String
        ''' <summary>
        ''' Type_ecriture is free text. The class does not restrict it to any set of codes.
        ''' </summary>
        Public Type_ecriture As String
        ''' <summary>
        ''' Name is an ordinary field of this record, not a type or reflection name. GetName returns
        ''' whatever string was stored in it.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Each getter returns its field directly. Two calls with no assignment in between give the
        ''' same value, and a call made after an assignment gives the new one.
        ''' </summary>
        Public Function GetDate_ecriture() As String Implements iChamps_ecritures.GetDate_ecriture
            Return Date_ecriture
        End Function

        Public Function GetNumero_piece() As String Implements iChamps_ecritures.GetNumero_piece
            Return Numero_piece
        End Function

        Public Function GetLibelle() As String Implements iChamps_ecritures.GetLibelle
            Return Libelle
        End Function

        Public Function GetLibelle_suite() As String Implements iChamps_ecritures.GetLibelle_suite
            Return Libelle_suite
        End Function

        Public Function Getnumero_compte() As String Implements iChamps_ecritures.Getnumero_compte
            Return numero_compte
        End Function

        Public Function Getcode_journal() As String Implements iChamps_ecritures.Getcode_journal
            Return code_journal
        End Function

        ''' <summary>
        ''' Returned verbatim, with no culture-aware formatting. "1234,50" and "1234.50" come back
        ''' exactly as stored, so the reader must know which decimal separator the builder used.
        ''' </summary>
        Public Function GetMontant() As String Implements iChamps_ecritures.GetMontant
            Return Montant
        End Function

        Public Function GetSens() As String Implements iChamps_ecritures.GetSens
            Return Sens
        End Function

        Public Function GetCode_lettrage() As String Implements iChamps_ecritures.GetCode_lettrage
            Return Code_lettrage
        End Function

        Public Function GetType_ecriture() As String Implements iChamps_ecritures.GetType_ecriture
            Return Type_ecriture
        End Function

        Public Function GetName() As String Implements iChamps_ecritures.GetName
            Return Name
        End Function

        ''' <summary>
        ''' Explicit empty constructor. Every field starts as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class
    ''' <summary>
    ''' Journal record. GetCode_journal and GetTypejournal read fields named CodeJournal and Type,
    ''' so a rename must follow the Implements clauses, not the getter names.
    ''' </summary>
    Public Interface iChamps_journal
        ''' <summary>
        ''' GetCode_journal shares its name, apart from case, with Getcode_journal on
        ''' iChamps_ecritures. The two belong to different interfaces and read different fields.
        ''' </summary>
        Function GetCode_journal() As String
        Function GetLibelle() As String
        ''' <summary>
        ''' Renaming GetTypejournal also requires changing the Implements clause in Champs_journal,
        ''' because that clause names this member explicitly.
        ''' </summary>
        Function GetTypejournal() As String
        ''' <summary>
        ''' GetContrepartie returns its field unchanged. No code in these types checks it against
        ''' any other record.
        ''' </summary>
        Function GetContrepartie() As String
    End Interface
    ''' <summary>
    ''' Journal carrier filled through four public fields and read through iChamps_journal. It
    ''' declares no constructor, so VB supplies a public parameterless one, and all four fields
    ''' start as Nothing.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_journal
        Implements iChamps_journal

        ''' <summary>
        ''' CodeJournal is compared by exact text if a reader pairs it with code_journal on entry
        ''' lines. A trailing space or a different case would make the two strings unequal under a
        ''' plain comparison.
        ''' </summary>
        Public CodeJournal As String
        Public Libelle As String

        ''' <summary>
        ''' Type is an ordinary public field of this class. Inside the class it is read only by
        ''' GetTypejournal.
        ''' </summary>
        Public Type As String
        Public Contrepartie As String
        ''' <summary>
        ''' Returns CodeJournal. The interface spells it Code_journal and the field spells it
        ''' CodeJournal.
        ''' </summary>
        Public Function GetCode_journal() As String Implements iChamps_journal.GetCode_journal
            ' This getter reads CodeJournal. Code assigning a member spelled Code_journal on this
            ' class would not compile, since the class declares no such field.
            Return CodeJournal

        End Function

        ''' <summary>
        ''' Returns the field named Type. The getter name does not follow the field name.
        ''' </summary>
        Public Function GetTypejournal() As String Implements iChamps_journal.GetTypejournal
            Return Type
        End Function

        Public Function GetLibelle() As String Implements iChamps_journal.GetLibelle
            Return Libelle
        End Function

        Public Function GetContrepartie() As String Implements iChamps_journal.GetContrepartie
            Return Contrepartie
        End Function
    End Class
    ''' <summary>
    ''' Chart-of-accounts line. SoldeN_1, SensN_1 and collectif are Strings returned exactly as
    ''' stored, with no conversion or checking.
    ''' </summary>
    Public Interface iChamps_plan_comptable
        ''' <summary>
        ''' GetNumeroCompte is also declared on iEtiquette. A class implementing both interfaces
        ''' would need either two methods or one method whose Implements clause lists both members.
        ''' </summary>
        Function GetNumeroCompte() As String
        Function GetLibelle() As String
        ''' <summary>
        ''' SoldeN_1 and SensN_1 are separate strings. A reader that needs a signed opening balance
        ''' must combine them, because neither getter does so.
        ''' </summary>
        Function GetSoldeN_1() As String
        Function GetSensN_1() As String
        ''' <summary>
        ''' Getcollectif reads this record's collectif field. The collectif accessors of
        ''' iExportArray hand out iEtiquette objects, not this record.
        ''' </summary>
        Function Getcollectif() As String
    End Interface
    ''' <summary>
    ''' Chart-of-accounts carrier with five public String fields and no explicit constructor. Every
    ''' field is Nothing until a builder assigns it.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_plan_comptable
        Implements iChamps_plan_comptable

        ''' <summary>
        ''' Etiquette also has a field named NumeroCompte, but there it is read through
        ''' GetCollectif. On this class GetNumeroCompte reads NumeroCompte directly.
        ''' </summary>
        Public NumeroCompte As String

        Public Libelle As String
        Public SoldeN_1 As String
        Public SensN_1 As String
        ''' <summary>
        ''' collectif begins with a lower-case letter. Because VB names ignore case, adding a member
        ''' named Collectif to this class would clash with it and fail to compile.
        ''' </summary>
        Public collectif As String

        Public Function GetNumeroCompte() As String Implements iChamps_plan_comptable.GetNumeroCompte
            Return NumeroCompte
        End Function

        Public Function GetLibelle() As String Implements iChamps_plan_comptable.GetLibelle
            Return Libelle
        End Function

        Public Function GetSoldeN_1() As String Implements iChamps_plan_comptable.GetSoldeN_1
            Return SoldeN_1
        End Function

        Public Function GetSensN_1() As String Implements iChamps_plan_comptable.GetSensN_1
            Return SensN_1
        End Function

        Public Function Getcollectif() As String Implements iChamps_plan_comptable.Getcollectif
            Return collectif

        End Function

    End Class
    ''' <summary>
    ''' Accounting settings. The account lengths longueurCompte and longueurCompteAuxi are Strings,
    ''' so any conversion to a number happens in the code that reads them.
    ''' </summary>
    Public Interface iChamps_parametrage_compta
        ''' <summary>
        ''' GetANouveaux, GetavecAnalytique and GetavecExerciceN_1 return Strings. Turning them into
        ''' flags is the reader's job, using whatever text values the builder chose.
        ''' </summary>
        Function GetANouveaux() As String
        Function GetavecAnalytique() As String
        Function GetavecExerciceN_1() As String
        ''' <summary>
        ''' A reader converting this value with Integer.Parse gets an ArgumentNullException if the
        ''' field was never set, and a FormatException if the text is not numeric.
        ''' </summary>
        Function GetlongueurCompte() As String
        Function GetlongueurCompteAuxi() As String
    End Interface
    ''' <summary>
    ''' Settings carrier holding five String values exposed through iChamps_parametrage_compta and
    ''' one Boolean. A Boolean field starts as False, so ErreurFormat reads False until a builder
    ''' sets it.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_parametrage_compta
        Implements iChamps_parametrage_compta


        ''' <summary>
        ''' ANouveaux, avecAnalytique and avecExerciceN_1 start as Nothing, not as any default flag
        ''' text.
        ''' </summary>
        Public ANouveaux As String
        Public avecAnalytique As String
        Public avecExerciceN_1 As String
        ''' <summary>
        ''' ErreurFormat is the only non-String field of this record, and iChamps_parametrage_compta
        ''' has no getter for it. Code holding only the interface cannot see it.
        ''' </summary>
        Public ErreurFormat As Boolean
        ''' <summary>
        ''' longueurCompte and longueurCompteAuxi are independent. Nothing here requires one to be
        ''' shorter than, longer than or equal to the other.
        ''' </summary>
        Public longueurCompte As String
        Public longueurCompteAuxi As String

        ''' <summary>
        ''' For a stored "8" this returns the string "8". The reader must parse it to the integer 8
        ''' before using it as a length.
        ''' </summary>
        Public Function GetlongueurCompte() As String Implements iChamps_parametrage_compta.GetlongueurCompte
            Return longueurCompte
        End Function

        Public Function GetlongueurCompteAuxi() As String Implements iChamps_parametrage_compta.GetlongueurCompteAuxi
            Return longueurCompteAuxi
        End Function

        Public Function GetANouveaux() As String Implements iChamps_parametrage_compta.GetANouveaux
            Return ANouveaux

        End Function

        Public Function GetavecAnalytique() As String Implements iChamps_parametrage_compta.GetavecAnalytique
            Return avecAnalytique
        End Function

        Public Function GetavecExerciceN_1() As String Implements iChamps_parametrage_compta.GetavecExerciceN_1
            Return avecExerciceN_1
        End Function

    End Class

    ''' <summary>
    ''' Permanent-file record of the client company. Every value, dates and capital included, is a
    ''' String returned as stored.
    ''' </summary>
    Public Interface iChamps_DP
        ''' <summary>
        ''' Wide, flat list of getters, one per stored value. Each member added here needs a method
        ''' with a matching Implements clause in Champs_DP, or the class stops compiling.
        ''' </summary>
        Function GetNumadhesaga() As String
        Function GetNomaga() As String
        Function Getadresaga1() As String
        Function Getadresaga2() As String
        Function Getcpaga() As String
        Function Getvilleaga() As String
        Function Getelaga() As String
        Function Getfaxaga() As String
        Function Getnumagremaga() As String
        Function Getsiretaga() As String
        Function Getadhesaga() As String
        Function GetActivite() As String
        ''' <summary>
        ''' GetAdresse returns the first address line. On iChamps_associes the same kind of line is
        ''' GetAdresse1, so code handling both records cannot share one method name for it.
        ''' </summary>
        Function GetAdresse() As String
        Function GetCodeDossier() As String
        Function GetRaisonSociale() As String
        Function GetSiret() As String
        Function GetAdr1Greffe() As String
        Function GetAdr2Greffe() As String
        Function GetAdrCaisCadres() As String
        Function GetAdrCaisRetCompNonC() As String
        Function GetAdrCdi1() As String
        Function GetAdrCdi2() As String
        Function GetAdresse2() As String
        Function GetAdresse3() As String
        Function GetAdresseAssedic() As String
        Function GetAdresseSiegeSocial() As String
        Function GetAdresseUrssaf() As String
        Function GetadressPrincipalEtablisst() As String
        Function GetAdrPrevCadres() As String
        Function GetAdrRec1() As String
        Function GetAdrRec2() As String
        Function GetApe() As String
        Function GetAssedic() As String
        Function GetAssedicCh() As String
        Function GetBaseTVA() As String
        Function GetbureaudistribCP() As String
        Function GetbureaudistribVille() As String
        ''' <summary>
        ''' Getcapital and GetcapitalEuros are separate getters. Neither is derived from the other
        ''' inside these types.
        ''' </summary>
        Function Getcapital() As String
        Function GetcapitalEuros() As String
        Function GetCleRecette() As String
        Function GetCodeActivite() As String
        Function GetCodeComptable() As String
        Function GetCodeInseeCommune() As String
        Function GetCodeOptionTDS() As String
        Function GetCodePostal() As String
        Function GetcodeRecup() As String
        Function GetCPCdi() As String
        Function GetCPGreffe() As String
        Function GetCPRec() As String
        ''' <summary>
        ''' GetDateDeCreation, GetdateEntreeClient and GetdteCloture return date text in whatever
        ''' format the builder wrote. Parsing needs that format, for example through
        ''' Date.ParseExact.
        ''' </summary>
        Function GetDateDeCreation() As String
        Function GetdateEntreeClient() As String
        Function GetdteCloture() As String
        Function GetEmail() As String
        Function GetEmpCaisCadres() As String
        Function GetEmpCotRetCompNonC() As String
        Function GetEmpMedTrav() As String
        Function GetEmpPrevCadres() As String
        Function GetexpertComptableSignataireAvecNom() As String
        Function GetFax() As String
        Function GetformeJuridique() As String
        Function GetGreffe() As String
        Function GetInsp() As String
        Function GetMissionsEntiteDeFacturation() As String
        Function GetMissionsForfait() As String
        Function GetMissionsGroupeDeFacturation() As String
        Function GetMissionsTP() As String
        Function Getmm() As String
        Function GetnbTitres() As String
        Function GetNdoss() As String
        Function GetnomDossier() As String
        Function GetnomEtablissement() As String
        Function GetNumCDI() As String
        ''' <summary>
        ''' GetNumeroRCS and Getrcs are separate members backed by separate fields. Choosing the
        ''' wrong one still compiles and silently returns the other value.
        ''' </summary>
        Function GetNumeroRCS() As String
        Function Getrcs() As String
        Function GetNumRecette() As String
        Function GetNumTVAIntra() As String
        Function GetNumeroFrp() As String
        Function GetRegimeFiscal() As String
        Function GetRepresentantLegal() As String
        Function GetresponsableDossier() As String
        Function GetResponsableDossierM() As String
        Function GetresponsableDossierAvecNom() As String
        Function GetResponsableEntreprise() As String
        Function GetRespPaye() As String
        Function GetRetraiteCh() As String
        Function GetRegimeTVA() As String
        Function GetsGuid() As String
        ''' <summary>
        ''' GetSiren and GetSiret return independent fields. Nothing in these types relates one to
        ''' the other.
        ''' </summary>
        Function GetSiren() As String
        Function GetSpecifique_au_SA() As String
        ''' <summary>
        ''' GetSpecifique_aux_SARL_SNC and GetSpecifique_SARL_SNC differ only by "aux_" and read
        ''' different fields. Calling the wrong one compiles and returns the other value.
        ''' </summary>
        Function GetSpecifique_aux_SARL_SNC() As String
        Function GetSpecifique_SARL_SNC() As String
        Function GetStatutFiscal() As String
        Function GetTelCdi() As String
        Function GetTelephone() As String
        Function GetTelMedTrav() As String
        Function GetTelPrevCadres() As String
        Function GetTelUrssaf() As String
        Function GetTypeEmployeur() As String
        Function GetTelCaisCadres() As String
        Function GetTelEmpCotRetCompNonC() As String
        ''' <summary>
        ''' GetUrssaf and GetUrssafCh, like GetAssedic and GetAssedicCh, are paired getters that
        ''' read separate fields.
        ''' </summary>
        Function GetUrssaf() As String
        Function GetUrssafCh() As String
        Function GetValNomTitresEuro() As String
        Function GetVille() As String
        Function GetVilleCdi() As String
        Function GetVilleGreffe() As String
        Function GetVilleRec() As String
        Function GetVilleUrssaf() As String
        Function GetAdresseBanqueDossier() As String
        Function GetCGA() As String
        Function GetCodMedTrav() As String
        Function GetCPCGA() As String
        Function GetEmpCaisPrevNonC() As String
        Function GetFaxCGA() As String
        Function GetNomBanqueDossier() As String
        Function GetsiretCGA() As String
        Function GetTelAssedic() As String
        Function GettelCGA() As String
        Function GetTelephone2() As String
        Function GetTelRec() As String
        Function GetVilleCGA() As String
        Function GetOrgAlloc() As String
        Function Getadralloc() As String
        Function Gettelalloc() As String
        Function Getadrmedtrav() As String
        Function Getadrcaisprevnonc() As String
        Function GetDateAdhesion() As String
        Function GetDateRadiationAGA() As String
        Function GetDateRadiationCGA() As String
        Function GetNCentre() As String
        Function GetNomDuCentre() As String
        Function GetAdrC1() As String
        Function GetTelAGA() As String
    End Interface

    Partial Public Class Champs_DP
        Implements iChamps_DP
        ''' <summary>
        ''' Each getter in Champs_DP returns its field unchanged. An unset field comes back as
        ''' Nothing, and no default text is substituted.
        ''' </summary>
        Public Function Getcpaga() As String Implements iChamps_DP.Getcpaga
            Return cpaga
        End Function

        Public Function Getvilleaga() As String Implements iChamps_DP.Getvilleaga
            Return villeaga
        End Function

        ''' <summary>
        ''' Getelaga reads a field named elaga. The getter and the field are linked only through
        ''' this method, so renaming one means editing it here as well.
        ''' </summary>
        Public Function Getelaga() As String Implements iChamps_DP.Getelaga
            Return elaga
        End Function

        Public Function Getfaxaga() As String Implements iChamps_DP.Getfaxaga
            Return faxaga
        End Function

        Public Function Getnumagremaga() As String Implements iChamps_DP.Getnumagremaga
            Return numagremaga
        End Function

        Public Function Getsiretaga() As String Implements iChamps_DP.Getsiretaga
            Return siretaga
        End Function

        Public Function Getadhesaga() As String Implements iChamps_DP.Getadhesaga
            Return adhesaga
        End Function

        Public Function GetActivite() As String Implements iChamps_DP.GetActivite
            Return Activite
        End Function

        ''' <summary>
        ''' Returns Adresse1. The interface has no GetAdresse1, so the first address line is
        ''' exported under this name, next to GetAdresse2 and GetAdresse3.
        ''' </summary>
        Public Function GetAdresse() As String Implements iChamps_DP.GetAdresse
            Return Adresse1
        End Function

        Public Function GetCodeDossier() As String Implements iChamps_DP.GetCodeDossier
            Return CodeDossier
        End Function

        Public Function GetRaisonSociale() As String Implements iChamps_DP.GetRaisonSociale
            Return RaisonSociale
        End Function

        Public Function GetSiret() As String Implements iChamps_DP.GetSiret
            Return Siret
        End Function

        Public Function GetAdr1Greffe() As String Implements iChamps_DP.GetAdr1Greffe
            Return Adr1Greffe
        End Function

        Public Function GetAdr2Greffe() As String Implements iChamps_DP.GetAdr2Greffe
            Return Adr2Greffe
        End Function

        Public Function GetAdrCaisCadres() As String Implements iChamps_DP.GetAdrCaisCadres
            Return AdrCaisCadres
        End Function

        Public Function GetAdrCaisRetCompNonC() As String Implements iChamps_DP.GetAdrCaisRetCompNonC
            Return AdrCaisRetCompNonC
        End Function

        Public Function GetAdrCdi1() As String Implements iChamps_DP.GetAdrCdi1
            Return AdrCdi1
        End Function

        Public Function GetAdrCdi2() As String Implements iChamps_DP.GetAdrCdi2
            Return AdrCdi2
        End Function

        ''' <summary>
        ''' GetAdresse2 and GetAdresse3 read fields with matching names, while the first line is
        ''' reached through GetAdresse. All three are independent strings.
        ''' </summary>
        Public Function GetAdresse2() As String Implements iChamps_DP.GetAdresse2
            Return Adresse2
        End Function

        Public Function GetAdresse3() As String Implements iChamps_DP.GetAdresse3
            Return Adresse3
        End Function

        Public Function GetAdresseAssedic() As String Implements iChamps_DP.GetAdresseAssedic
            Return AdresseAssedic
        End Function

        Public Function GetAdresseSiegeSocial() As String Implements iChamps_DP.GetAdresseSiegeSocial
            Return AdresseSiegeSocial
        End Function

        Public Function GetAdresseUrssaf() As String Implements iChamps_DP.GetAdresseUrssaf
            Return AdresseUrssaf
        End Function

        Public Function GetadressPrincipalEtablisst() As String Implements iChamps_DP.GetadressPrincipalEtablisst
            Return adressPrincipalEtablisst
        End Function

        Public Function GetAdrPrevCadres() As String Implements iChamps_DP.GetAdrPrevCadres
            Return AdrPrevCadres
        End Function

        Public Function GetAdrRec1() As String Implements iChamps_DP.GetAdrRec1
            Return AdrRec1
        End Function

        Public Function GetAdrRec2() As String Implements iChamps_DP.GetAdrRec2
            Return AdrRec2
        End Function

        Public Function GetApe() As String Implements iChamps_DP.GetApe
            Return Ape
        End Function

        Public Function GetAssedic() As String Implements iChamps_DP.GetAssedic
            Return Assedic
        End Function

        Public Function GetAssedicCh() As String Implements iChamps_DP.GetAssedicCh
            Return AssedicCh
        End Function

        Public Function GetBaseTVA() As String Implements iChamps_DP.GetBaseTVA
            Return BaseTVA
        End Function

        Public Function GetbureaudistribCP() As String Implements iChamps_DP.GetbureaudistribCP
            Return bureaudistribCP
        End Function

        Public Function GetbureaudistribVille() As String Implements iChamps_DP.GetbureaudistribVille
            Return bureaudistribVille
        End Function

        ''' <summary>
        ''' capital and capitalEuros are stored separately. A reader should not assume either was
        ''' computed from the other.
        ''' </summary>
        Public Function Getcapital() As String Implements iChamps_DP.Getcapital
            Return capital
        End Function

        Public Function GetcapitalEuros() As String Implements iChamps_DP.GetcapitalEuros
            Return capitalEuros
        End Function

        Public Function GetCleRecette() As String Implements iChamps_DP.GetCleRecette
            Return CleRecette
        End Function

        Public Function GetCodeActivite() As String Implements iChamps_DP.GetCodeActivite
            Return CodeActivite
        End Function

        Public Function GetCodeComptable() As String Implements iChamps_DP.GetCodeComptable
            Return CodeComptable
        End Function

        Public Function GetCodeInseeCommune() As String Implements iChamps_DP.GetCodeInseeCommune
            Return CodeInseeCommune
        End Function

        Public Function GetCodeOptionTDS() As String Implements iChamps_DP.GetCodeOptionTDS
            Return CodeOptionTDS
        End Function

        Public Function GetCodePostal() As String Implements iChamps_DP.GetCodePostal
            Return CodePostal
        End Function

        Public Function GetcodeRecup() As String Implements iChamps_DP.GetcodeRecup
            Return codeRecup
        End Function

        Public Function GetCPCdi() As String Implements iChamps_DP.GetCPCdi
            Return CPCdi
        End Function

        Public Function GetCPGreffe() As String Implements iChamps_DP.GetCPGreffe
            Return CPGreffe
        End Function

        Public Function GetCPRec() As String Implements iChamps_DP.GetCPRec
            Return CPRec
        End Function

        ''' <summary>
        ''' The date is returned exactly as stored. Two records whose builders used different
        ''' formats return text that a single parse pattern may not accept for both.
        ''' </summary>
        Public Function GetDateDeCreation() As String Implements iChamps_DP.GetDateDeCreation
            Return DateDeCreation
        End Function

        Public Function GetdateEntreeClient() As String Implements iChamps_DP.GetdateEntreeClient
            Return dateEntreeClient
        End Function

        Public Function GetdteCloture() As String Implements iChamps_DP.GetdteCloture
            Return dteCloture
        End Function

        Public Function GetEmail() As String Implements iChamps_DP.GetEmail
            Return Email
        End Function

        Public Function GetEmpCaisCadres() As String Implements iChamps_DP.GetEmpCaisCadres
            Return EmpCaisCadres
        End Function

        Public Function GetEmpCotRetCompNonC() As String Implements iChamps_DP.GetEmpCotRetCompNonC
            Return EmpCotRetCompNonC
        End Function

        Public Function GetEmpMedTrav() As String Implements iChamps_DP.GetEmpMedTrav
            Return EmpMedTrav
        End Function

        Public Function GetEmpPrevCadres() As String Implements iChamps_DP.GetEmpPrevCadres
            Return EmpPrevCadres
        End Function

        Public Function GetexpertComptableSignataireAvecNom() As String Implements iChamps_DP.GetexpertComptableSignataireAvecNom
            Return expertComptableSignataireAvecNom
        End Function

        Public Function GetFax() As String Implements iChamps_DP.GetFax
            Return Fax
        End Function

        Public Function GetformeJuridique() As String Implements iChamps_DP.GetformeJuridique
            Return formeJuridique
        End Function

        Public Function GetGreffe() As String Implements iChamps_DP.GetGreffe
            Return Greffe
        End Function

        Public Function GetInsp() As String Implements iChamps_DP.GetInsp
            Return Insp
        End Function

        Public Function GetMissionsEntiteDeFacturation() As String Implements iChamps_DP.GetMissionsEntiteDeFacturation
            Return MissionsEntiteDeFacturation
        End Function

        Public Function GetMissionsForfait() As String Implements iChamps_DP.GetMissionsForfait
            Return MissionsForfait
        End Function

        Public Function GetMissionsGroupeDeFacturation() As String Implements iChamps_DP.GetMissionsGroupeDeFacturation
            Return MissionsGroupeDeFacturation
        End Function

        Public Function GetMissionsTP() As String Implements iChamps_DP.GetMissionsTP
            Return MissionsTP
        End Function

        Public Function Getmm() As String Implements iChamps_DP.Getmm
            Return mm
        End Function

        ''' <summary>
        ''' nbTitres on this record and nbTitres on Champs_associes are separate fields of separate
        ''' classes. No code here reconciles them.
        ''' </summary>
        Public Function GetnbTitres() As String Implements iChamps_DP.GetnbTitres
            Return nbTitres
        End Function

        Public Function GetNdoss() As String Implements iChamps_DP.GetNdoss
            Return Ndoss
        End Function

        Public Function GetnomDossier() As String Implements iChamps_DP.GetnomDossier
            Return nomDossier
        End Function

        Public Function GetnomEtablissement() As String Implements iChamps_DP.GetnomEtablissement
            Return nomEtablissement
        End Function

        Public Function GetNumCDI() As String Implements iChamps_DP.GetNumCDI
            Return NumCDI
        End Function

        Public Function GetNumeroRCS() As String Implements iChamps_DP.GetNumeroRCS
            Return NumeroRCS
        End Function

        ''' <summary>
        ''' Rcs and Getrcs differ only in case, which VB ignores, so Rcs and rcs name the same
        ''' member. NumeroRCS is a separate field, read by GetNumeroRCS.
        ''' </summary>
        Public Function Getrcs() As String Implements iChamps_DP.Getrcs
            Return Rcs
        End Function

        Public Function GetNumRecette() As String Implements iChamps_DP.GetNumRecette
            Return NumRecette
        End Function

        Public Function GetNumTVAIntra() As String Implements iChamps_DP.GetNumTVAIntra
            Return NumTVAIntra
        End Function

        ''' <summary>
        ''' Reads NuméroFrp, spelled with an accented é. VB ignores case in names but not accents,
        ''' so a field named NumeroFrp would be a separate member that this getter never reads.
        ''' </summary>
        Public Function GetNumeroFrp() As String Implements iChamps_DP.GetNumeroFrp
            Return NuméroFrp
        End Function

        Public Function GetRegimeFiscal() As String Implements iChamps_DP.GetRegimeFiscal
            Return RegimeFiscal
        End Function

        Public Function GetRepresentantLegal() As String Implements iChamps_DP.GetRepresentantLegal
            Return RepresentantLegal
        End Function

        Public Function GetresponsableDossier() As String Implements iChamps_DP.GetresponsableDossier
            Return responsableDossier
        End Function

        Public Function GetResponsableDossierM() As String Implements iChamps_DP.GetResponsableDossierM
            Return ResponsableDossierM
        End Function

        Public Function GetresponsableDossierAvecNom() As String Implements iChamps_DP.GetresponsableDossierAvecNom
            Return responsableDossierAvecNom
        End Function

        Public Function GetResponsableEntreprise() As String Implements iChamps_DP.GetResponsableEntreprise
            Return ResponsableEntreprise
        End Function

        Public Function GetRespPaye() As String Implements iChamps_DP.GetRespPaye
            Return RespPaye
        End Function

        Public Function GetRetraiteCh() As String Implements iChamps_DP.GetRetraiteCh
            Return RetraiteCh
        End Function

        Public Function GetRegimeTVA() As String Implements iChamps_DP.GetRegimeTVA
            Return RegimeTVA
        End Function

        ''' <summary>
        ''' sGuid is a String, and no Guid check happens here. A reader calling Guid.Parse gets an
        ''' ArgumentNullException on Nothing and a FormatException on malformed text.
        ''' </summary>
        Public Function GetsGuid() As String Implements iChamps_DP.GetsGuid
            Return sGuid
        End Function

        Public Function GetSiren() As String Implements iChamps_DP.GetSiren
            Return Siren
        End Function

        Public Function GetSpecifique_au_SA() As String Implements iChamps_DP.GetSpecifique_au_SA
            Return Specifique_au_SA
        End Function

        Public Function GetSpecifique_aux_SARL_SNC() As String Implements iChamps_DP.GetSpecifique_aux_SARL_SNC
            Return Specifique_aux_SARL_SNC
        End Function

        Public Function GetSpecifique_SARL_SNC() As String Implements iChamps_DP.GetSpecifique_SARL_SNC
            Return Specifique_SARL_SNC
        End Function

        Public Function GetStatutFiscal() As String Implements iChamps_DP.GetStatutFiscal
            Return StatutFiscal
        End Function

        Public Function GetTelCdi() As String Implements iChamps_DP.GetTelCdi
            Return TelCdi
        End Function

        Public Function GetTelephone() As String Implements iChamps_DP.GetTelephone
            Return Telephone
        End Function

        Public Function GetTelMedTrav() As String Implements iChamps_DP.GetTelMedTrav
            Return TelMedTrav
        End Function

        Public Function GetTelPrevCadres() As String Implements iChamps_DP.GetTelPrevCadres
            Return TelPrevCadres
        End Function

        Public Function GetTelUrssaf() As String Implements iChamps_DP.GetTelUrssaf
            Return TelUrssaf
        End Function

        Public Function GetTypeEmployeur() As String Implements iChamps_DP.GetTypeEmployeur
            Return TypeEmployeur
        End Function

        Public Function GetTelCaisCadres() As String Implements iChamps_DP.GetTelCaisCadres
            Return TelCaisCadres
        End Function

        Public Function GetTelEmpCotRetCompNonC() As String Implements iChamps_DP.GetTelEmpCotRetCompNonC
            Return TelEmpCotRetCompNonC
        End Function

        Public Function GetUrssaf() As String Implements iChamps_DP.GetUrssaf
            Return Urssaf
        End Function

        Public Function GetUrssafCh() As String Implements iChamps_DP.GetUrssafCh
            Return UrssafCh
        End Function

        Public Function GetValNomTitresEuro() As String Implements iChamps_DP.GetValNomTitresEuro
            Return ValNomTitresEuro
        End Function

        Public Function GetVille() As String Implements iChamps_DP.GetVille
            Return Ville
        End Function

        Public Function GetVilleCdi() As String Implements iChamps_DP.GetVilleCdi
            Return VilleCdi
        End Function

        Public Function GetVilleGreffe() As String Implements iChamps_DP.GetVilleGreffe
            Return VilleGreffe
        End Function

        Public Function GetVilleRec() As String Implements iChamps_DP.GetVilleRec
            Return VilleRec
        End Function

        Public Function GetVilleUrssaf() As String Implements iChamps_DP.GetVilleUrssaf
            Return VilleUrssaf
        End Function

        Public Function GetAdresseBanqueDossier() As String Implements iChamps_DP.GetAdresseBanqueDossier
            Return AdresseBanqueDossier
        End Function

        Public Function GetCGA() As String Implements iChamps_DP.GetCGA
            Return CGA
        End Function

        Public Function GetCodMedTrav() As String Implements iChamps_DP.GetCodMedTrav
            Return CodMedTrav
        End Function

        Public Function GetCPCGA() As String Implements iChamps_DP.GetCPCGA
            Return CPCGA
        End Function

        Public Function GetEmpCaisPrevNonC() As String Implements iChamps_DP.GetEmpCaisPrevNonC
            Return EmpCaisPrevNonC
        End Function

        Public Function GetFaxCGA() As String Implements iChamps_DP.GetFaxCGA
            Return FaxCGA
        End Function

        Public Function GetNomBanqueDossier() As String Implements iChamps_DP.GetNomBanqueDossier
            Return NomBanqueDossier
        End Function

        Public Function GetsiretCGA() As String Implements iChamps_DP.GetsiretCGA
            Return siretCGA
        End Function

        Public Function GetTelAssedic() As String Implements iChamps_DP.GetTelAssedic
            Return TelAssedic
        End Function

        Public Function GettelCGA() As String Implements iChamps_DP.GettelCGA
            Return telCGA
        End Function

        Public Function GetTelephone2() As String Implements iChamps_DP.GetTelephone2
            Return Telephone2
        End Function

        Public Function GetTelRec() As String Implements iChamps_DP.GetTelRec
            Return TelRec
        End Function

        Public Function GetVilleCGA() As String Implements iChamps_DP.GetVilleCGA
            Return VilleCGA
        End Function

        Public Function GetOrgAlloc() As String Implements iChamps_DP.GetOrgAlloc
            Return OrgAlloc
        End Function

        ''' <summary>
        ''' Getadralloc returns Adralloc. The difference in case between the getter's suffix and the
        ''' field name is irrelevant in VB.
        ''' </summary>
        Public Function Getadralloc() As String Implements iChamps_DP.Getadralloc
            Return Adralloc
        End Function

        Public Function Gettelalloc() As String Implements iChamps_DP.Gettelalloc
            Return telalloc
        End Function

        Public Function Getadrmedtrav() As String Implements iChamps_DP.Getadrmedtrav
            Return adrmedtrav
        End Function

        ''' <summary>
        ''' Getadrcaisprevnonc reads adrcaisprevnonc, which sits beside EmpCaisPrevNonC. These are
        ''' two separate fields with their own getters.
        ''' </summary>
        Public Function Getadrcaisprevnonc() As String Implements iChamps_DP.Getadrcaisprevnonc
            Return adrcaisprevnonc
        End Function
    End Class


    ''' <summary>
    ''' Shareholder record. dateNaiss, nbTitres and nbDroitsVote are Strings, so parsing them is
    ''' left to the reader.
    ''' </summary>
    Public Interface iChamps_associes
        ''' <summary>
        ''' Unlike Champs_DP's GetAdresse and Etiquette's crossed pair, the getters of
        ''' iChamps_associes follow their field names one for one.
        ''' </summary>
        Function GetadNaiss() As String
        Function GetAdresse1() As String
        Function GetAdresse2() As String
        Function GetAdresse3() As String
        Function GetCode() As String
        Function GetCodePostal() As String
        ''' <summary>
        ''' GetdateNaiss returns date text as stored. No parsing or range check happens in these
        ''' types.
        ''' </summary>
        Function GetdateNaiss() As String
        Function GetdepNaiss() As String
        Function GetTypeAss() As String
        Function GetMr() As String
        ''' <summary>
        ''' GetnbTitres is also declared on iChamps_DP. The body that runs depends on which
        ''' interface type the caller holds, not on the name.
        ''' </summary>
        Function GetnbTitres() As String
        Function GetnomP() As String
        Function GetprenomP() As String
        Function GetformJUR() As String
        ''' <summary>
        ''' PCTitres is independent of nbTitres and nbDroitsVote. A record with nbTitres "100" and
        ''' PCTitres "25" is kept as given, and nothing checks that percentages across several
        ''' shareholders add up.
        ''' </summary>
        Function GetPCTitres() As String
        Function GetVille() As String
        Function GetPays() As String
        ''' <summary>
        ''' Getnom, GetnomP and GetnomJFille read three different fields, so a reader must pick the
        ''' one it actually means.
        ''' </summary>
        Function Getnom() As String
        Function GettypeTitreAss() As String
        Function GetnomJFille() As String
        Function GetassocieId() As String
        Function GetnbDroitsVote() As String
        Function GettypeTitres() As String
        Function GetPProp() As String


    End Interface
    ''' <summary>
    ''' Shareholder carrier with 25 public String fields. Twenty-four of them are exposed through
    ''' iChamps_associes, and NumeroDossier is exposed only on the class.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_associes
        Implements iChamps_associes

        ''' <summary>
        ''' iChamps_associes has no getter for NumeroDossier, so it is readable only through the
        ''' class.
        ''' </summary>
        Public NumeroDossier As String
        ''' <summary>
        ''' adNaiss and depNaiss are stored beside dateNaiss as separate strings. Nothing here
        ''' combines them into one value.
        ''' </summary>
        Public adNaiss As String

        Public Adresse1 As String
        Public Adresse2 As String
        Public Adresse3 As String
        Public Code As String
        Public CodePostal As String
        Public dateNaiss As String
        Public depNaiss As String
        Public TypeAss As String
        Public Mr As String
        Public nbTitres As String
        Public nomP As String
        Public prenomP As String
        Public formJUR As String
        Public PCTitres As String
        Public Ville As String
        Public Pays As String
        Public nom As String
        ''' <summary>
        ''' typeTitreAss and typeTitres have similar names but are distinct fields, each read only
        ''' by its own getter.
        ''' </summary>
        Public typeTitreAss As String
        Public nomJFille As String

        ''' <summary>
        ''' associeId is the identifier offered through the interface. Its format is not checked,
        ''' and two records may carry the same value without any error here.
        ''' </summary>
        Public associeId As String
        Public nbDroitsVote As String
        Public typeTitres As String
        Public PProp As String

        ''' <summary>
        ''' Each getter below returns its field as stored, so an unset field yields Nothing.
        ''' </summary>
        Public Function GetadNaiss() As String Implements iChamps_associes.GetadNaiss
            Return adNaiss
        End Function

        Public Function GetAdresse1() As String Implements iChamps_associes.GetAdresse1
            Return Adresse1
        End Function

        Public Function GetAdresse2() As String Implements iChamps_associes.GetAdresse2
            Return Adresse2
        End Function

        Public Function GetAdresse3() As String Implements iChamps_associes.GetAdresse3
            Return Adresse3
        End Function

        Public Function GetCode() As String Implements iChamps_associes.GetCode
            Return Code
        End Function

        Public Function GetCodePostal() As String Implements iChamps_associes.GetCodePostal
            Return CodePostal
        End Function

        Public Function GetdateNaiss() As String Implements iChamps_associes.GetdateNaiss
            Return dateNaiss
        End Function

        Public Function GetdepNaiss() As String Implements iChamps_associes.GetdepNaiss
            Return depNaiss
        End Function

        Public Function GetTypeAss() As String Implements iChamps_associes.GetTypeAss
            Return TypeAss
        End Function

        Public Function GetMr() As String Implements iChamps_associes.GetMr
            Return Mr
        End Function

        Public Function GetnbTitres() As String Implements iChamps_associes.GetnbTitres
            Return nbTitres
        End Function

        Public Function GetnomP() As String Implements iChamps_associes.GetnomP
            Return nomP
        End Function

        Public Function GetprenomP() As String Implements iChamps_associes.GetprenomP
            Return prenomP
        End Function

        Public Function GetformJUR() As String Implements iChamps_associes.GetformJUR
            Return formJUR
        End Function

        Public Function GetPCTitres() As String Implements iChamps_associes.GetPCTitres
            Return PCTitres
        End Function

        Public Function GetVille() As String Implements iChamps_associes.GetVille
            Return Ville
        End Function

        Public Function GetPays() As String Implements iChamps_associes.GetPays
            Return Pays
        End Function

        Public Function Getnom() As String Implements iChamps_associes.Getnom
            Return nom
        End Function

        Public Function GettypeTitreAss() As String Implements iChamps_associes.GettypeTitreAss
            Return typeTitreAss
        End Function

        Public Function GetnomJFille() As String Implements iChamps_associes.GetnomJFille
            Return nomJFille
        End Function

        Public Function GetassocieId() As String Implements iChamps_associes.GetassocieId
            Return associeId
        End Function

        Public Function GetnbDroitsVote() As String Implements iChamps_associes.GetnbDroitsVote
            Return nbDroitsVote
        End Function

        Public Function GettypeTitres() As String Implements iChamps_associes.GettypeTitres
            Return typeTitres
        End Function

        Public Function GetPProp() As String Implements iChamps_associes.GetPProp
            Return PProp
        End Function
    End Class

    ''' <summary>
    ''' Fixed-asset header. Amounts, dates and counts such as Valeur_Entree, Date_Entree and Nb_immo
    ''' are all Strings.
    ''' </summary>
    Public Interface iChamps_IMMO
        ''' <summary>
        ''' Each fixed-asset interface shown declares GetType_champ, and each implementing class
        ''' presets a different tag. The tag tells the kinds apart only while callers leave it
        ''' unchanged.
        ''' </summary>
        Function GetType_champ() As String
        Function GetNumero_Immo() As String
        Function GetRef_compte() As String
        ''' <summary>
        ''' GetNb_immo and GetListe_id_immo are independent strings. Nothing checks that the count
        ''' matches the number of ids in the list.
        ''' </summary>
        Function GetNb_immo() As String
        ''' <summary>
        ''' Liste_id_immo is one String, not a collection. How ids are separated inside it is
        ''' decided by the builder and the reader.
        ''' </summary>
        Function GetListe_id_immo() As String
        Function GetValeur_Entree() As String
        Function GetDate_Entree() As String
        ''' <summary>
        ''' GetCompte is also declared on ichamps_IMMO_ATTRIBUTS and ichamps_IMMO_REF_PC. Each
        ''' record keeps its own copy, and nothing keeps the copies in step.
        ''' </summary>
        Function GetCompte() As String
    End Interface
    ''' <summary>
    ''' Fixed-asset header carrier. It declares no constructor, so VB adds a public parameterless
    ''' one that runs the Type_champ initializer, and every other field starts as Nothing.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_IMMO
        Implements iChamps_IMMO
        ''' <summary>
        ''' Preset tag for this record kind. Because it is a public field, nothing keeps it at IMMO
        ''' once a caller assigns it.
        ''' </summary>
        Public Type_champ As String = "IMMO"
        ''' <summary>
        ''' Numero_Immo here and Immo_numero on champs_IMMO_ATTRIBUTS are different fields in
        ''' different classes, with transposed name parts.
        ''' </summary>
        Public Numero_Immo As String
        ''' <summary>
        ''' Ref_compte shares its name with a field of champs_IMMO_REF_PC. No code in these classes
        ''' links an asset header to its account references.
        ''' </summary>
        Public Ref_compte As String
        Public Nb_immo As String
        Public Liste_id_immo As String
        ''' <summary>
        ''' Valeur_Entree and Date_Entree use underscores here, while champs_IMMO_ATTRIBUTS names
        ''' them ValeurEntree and DateEntree. Code copying values between the two must map the names
        ''' by hand.
        ''' </summary>
        Public Valeur_Entree As String
        Public Date_Entree As String
        Public Compte As String

        ''' <summary>
        ''' Returns the preset tag unless a caller has replaced it.
        ''' </summary>
        Public Function GetType_champ() As String Implements iChamps_IMMO.GetType_champ
            ' A new Champs_IMMO returns "IMMO". After the assignment h.Type_champ = Nothing, it
            ' returns Nothing.
            Return Type_champ

        End Function

        Public Function GetNumero_Immo() As String Implements iChamps_IMMO.GetNumero_Immo
            Return Numero_Immo

        End Function

        Public Function GetRef_compte() As String Implements iChamps_IMMO.GetRef_compte
            Return Ref_compte

        End Function

        Public Function GetNb_immo() As String Implements iChamps_IMMO.GetNb_immo
            Return Nb_immo

        End Function

        Public Function GetListe_id_immo() As String Implements iChamps_IMMO.GetListe_id_immo
            Return Liste_id_immo

        End Function

        Public Function GetValeur_Entree() As String Implements iChamps_IMMO.GetValeur_Entree
            Return Valeur_Entree

        End Function

        Public Function GetDate_Entree() As String Implements iChamps_IMMO.GetDate_Entree
            Return Date_Entree

        End Function

        Public Function GetCompte() As String Implements iChamps_IMMO.GetCompte
            Return Compte

        End Function

    End Class

    ''' <summary>
    ''' Depreciation plan record. Rates, durations, amounts, dates and the EstCalcule and
    ''' EstVerrouille values are all Strings, returned unchanged.
    ''' </summary>
    Public Interface iChamps_IMMO_PLAN
        ''' <summary>
        ''' The plan keeps paired figures as separate strings, such as TotalAmortiEco beside
        ''' TotalAmortiEcoDero and ValResiduelleEco beside ValResiduelleEcoDero. No getter computes
        ''' one member of a pair from the other.
        ''' </summary>
        Function GetType_champ() As String
        Function GetRef_Type_Plan() As String
        Function GetTypeP() As String
        ''' <summary>
        ''' Each aff-prefixed getter sits beside a plain counterpart, such as GetaffLineaireT beside
        ''' GetLineaireT, and reads a different field. Each pair can therefore hold two unrelated
        ''' values.
        ''' </summary>
        Function GetaffLineaireT() As String
        Function GetaffDegressifT() As String
        Function GetaffNonAmortissable() As String
        Function GetLineaireT() As String
        Function GetDegressifT() As String
        Function GetNonAmortissable() As String
        Function GetBaseAmorEco() As String
        Function GetaffDureePrevue() As String
        Function GetDureePrevue() As String
        ''' <summary>
        ''' GetTauxEco, GetTauxDegEco and GetCoef return rates as stored. None is derived here from
        ''' GetDureeAmorEco or GetDureePrevue.
        ''' </summary>
        Function GetTauxEco() As String
        Function GetDateDebutTheorique() As String
        Function GetDateFinAmortissement() As String
        Function GetDureeAmorEco() As String
        Function GetTauxDegEco() As String
        Function GetDoteco() As String
        Function GetAmEco() As String
        Function GetTotalAmortiEco() As String
        Function GetTotalAmortiEcoDero() As String
        Function GetValResiduelleEco() As String
        Function GetValResiduelleEcoDero() As String
        Function GetsoldeDeprec() As String
        ''' <summary>
        ''' GetDateDebutAmortissement, GetDateDebutTheorique and GetDateFinCalcul read three
        ''' separate date strings. No ordering between them is checked.
        ''' </summary>
        Function GetDateDebutAmortissement() As String
        ''' <summary>
        ''' ichamps_IMMO_ATTRIBUTS also declares GetEstCalcule and GetEstVerrouille. The plan and
        ''' the attributes each carry their own copy, and nothing keeps them equal.
        ''' </summary>
        Function GetEstCalcule() As String
        Function GetEstVerrouille() As String
        Function GetDateFinCalcul() As String
        Function GetCoef() As String
    End Interface
    ''' <summary>
    ''' Plan carrier with no explicit constructor. Only Type_champ has an initial value, and every
    ''' other field is Nothing until assigned.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Champs_IMMO_PLAN
        Implements iChamps_IMMO_PLAN
        ''' <summary>
        ''' Tag that marks the record kind. Each fixed-asset class presets its own tag: IMMO,
        ''' IMMO_PLAN, IMMO_ATTRIBUTS or IMMO_REF_PC. The field is public and writable, so a caller
        ''' can overwrite it, and GetType_champ then returns the new value.
        ''' </summary>
        Public Type_champ As String = "IMMO_PLAN"
        Public Ref_Type_Plan As String
        ''' <summary>
        ''' Type is read only by GetTypeP. Code assigning it has to use the field name Type, because
        ''' no field is named TypeP.
        ''' </summary>
        Public Type As String
        ''' <summary>
        ''' affLinéaireT is spelled with an accented é. An unaccented spelling in code compiles only
        ''' if a member of that name exists, and this class declares none.
        ''' </summary>
        Public affLinéaireT As String
        Public affDegressifT As String
        Public affNonAmortissable As String
        Public LinéaireT As String
        Public DegressifT As String
        Public NonAmortissable As String
        Public BaseAmorEco As String
        ''' <summary>
        ''' affDuréePrévue and DuréePrévue each carry two accented letters, and both accents must
        ''' match for code to reach these fields.
        ''' </summary>
        Public affDuréePrévue As String
        Public DuréePrévue As String
        Public TauxEco As String
        Public DateDebutTheorique As String
        Public DateFinAmortissement As String
        Public DureeAmorEco As String
        Public TauxDegEco As String
        Public Doteco As String
        Public AmEco As String
        Public TotalAmortiEco As String
        Public TotalAmortiEcoDero As String
        Public ValResiduelleEco As String
        Public ValResiduelleEcoDero As String
        Public soldeDeprec As String
        Public DateDebutAmortissement As String
        Public EstCalcule As String
        Public EstVerrouille As String
        Public DateFinCalcul As String
        Public Coef As String

        ''' <summary>
        ''' A new Champs_IMMO_PLAN returns "IMMO_PLAN". If a caller assigns "IMMO" to the field, the
        ''' record then carries the same tag as a Champs_IMMO.
        ''' </summary>
        Public Function GetType_champ() As String Implements iChamps_IMMO_PLAN.GetType_champ
            Return Type_champ

        End Function

        Public Function GetRef_Type_Plan() As String Implements iChamps_IMMO_PLAN.GetRef_Type_Plan
            Return Ref_Type_Plan

        End Function

        ''' <summary>
        ''' Returns the field named Type. Champs_journal and champs_IMMO_REF_PC also have a Type
        ''' field, read through GetTypejournal and GetTypePC, so the getter name is what tells them
        ''' apart through the interfaces.
        ''' </summary>
        Public Function GetTypeP() As String Implements iChamps_IMMO_PLAN.GetTypeP
            Return Type

        End Function

        ''' <summary>
        ''' The accented fields affLinéaireT, LinéaireT, affDuréePrévue and DuréePrévue are read by
        ''' unaccented getters. A rename must keep the field and its getter in step, because an
        ''' unaccented spelling of the field is a different member.
        ''' </summary>
        Public Function GetaffLineaireT() As String Implements iChamps_IMMO_PLAN.GetaffLineaireT
            Return affLinéaireT

        End Function

        Public Function GetaffDegressifT() As String Implements iChamps_IMMO_PLAN.GetaffDegressifT
            Return affDegressifT

        End Function

        Public Function GetaffNonAmortissable() As String Implements iChamps_IMMO_PLAN.GetaffNonAmortissable
            Return affNonAmortissable

        End Function

        Public Function GetLineaireT() As String Implements iChamps_IMMO_PLAN.GetLineaireT
            Return LinéaireT

        End Function

        Public Function GetDegressifT() As String Implements iChamps_IMMO_PLAN.GetDegressifT
            Return DegressifT

        End Function

        Public Function GetNonAmortissable() As String Implements iChamps_IMMO_PLAN.GetNonAmortissable
            Return NonAmortissable

        End Function

        Public Function GetBaseAmorEco() As String Implements iChamps_IMMO_PLAN.GetBaseAmorEco
            Return BaseAmorEco

        End Function

        Public Function GetaffDureePrevue() As String Implements iChamps_IMMO_PLAN.GetaffDureePrevue
            Return affDuréePrévue

        End Function

        Public Function GetDureePrevue() As String Implements iChamps_IMMO_PLAN.GetDureePrevue
            Return DuréePrévue

        End Function

        Public Function GetTauxEco() As String Implements iChamps_IMMO_PLAN.GetTauxEco
            Return TauxEco

        End Function

        Public Function GetDateDebutTheorique() As String Implements iChamps_IMMO_PLAN.GetDateDebutTheorique
            Return DateDebutTheorique

        End Function

        Public Function GetDateFinAmortissement() As String Implements iChamps_IMMO_PLAN.GetDateFinAmortissement
            Return DateFinAmortissement

        End Function

        Public Function GetDureeAmorEco() As String Implements iChamps_IMMO_PLAN.GetDureeAmorEco
            Return DureeAmorEco

        End Function

        Public Function GetTauxDegEco() As String Implements iChamps_IMMO_PLAN.GetTauxDegEco
            Return TauxDegEco

        End Function

        Public Function GetDoteco() As String Implements iChamps_IMMO_PLAN.GetDoteco
            Return Doteco

        End Function

        Public Function GetAmEco() As String Implements iChamps_IMMO_PLAN.GetAmEco
            Return AmEco

        End Function

        Public Function GetTotalAmortiEco() As String Implements iChamps_IMMO_PLAN.GetTotalAmortiEco
            Return TotalAmortiEco

        End Function

        Public Function GetTotalAmortiEcoDero() As String Implements iChamps_IMMO_PLAN.GetTotalAmortiEcoDero
            Return TotalAmortiEcoDero

        End Function

        Public Function GetValResiduelleEco() As String Implements iChamps_IMMO_PLAN.GetValResiduelleEco
            Return ValResiduelleEco

        End Function

        Public Function GetValResiduelleEcoDero() As String Implements iChamps_IMMO_PLAN.GetValResiduelleEcoDero
            Return ValResiduelleEcoDero

        End Function

        Public Function GetsoldeDeprec() As String Implements iChamps_IMMO_PLAN.GetsoldeDeprec
            Return soldeDeprec

        End Function

        Public Function GetDateDebutAmortissement() As String Implements iChamps_IMMO_PLAN.GetDateDebutAmortissement
            Return DateDebutAmortissement

        End Function

        Public Function GetEstCalcule() As String Implements iChamps_IMMO_PLAN.GetEstCalcule
            Return EstCalcule

        End Function

        Public Function GetEstVerrouille() As String Implements iChamps_IMMO_PLAN.GetEstVerrouille
            Return EstVerrouille

        End Function

        Public Function GetDateFinCalcul() As String Implements iChamps_IMMO_PLAN.GetDateFinCalcul
            Return DateFinCalcul

        End Function

        Public Function GetCoef() As String Implements iChamps_IMMO_PLAN.GetCoef
            Return Coef

        End Function

    End Class
    ''' <summary>
    ''' Attributes of one fixed asset. Id_Immo, Type_Plan and Ref_Type_Plan are plain String values.
    ''' The record holds no object reference to a plan or a header, so any matching is done on these
    ''' strings by the reader.
    ''' </summary>
    Public Interface ichamps_IMMO_ATTRIBUTS
        ''' <summary>
        ''' The interface name begins with a lower-case i, unlike most of the getter interfaces
        ''' here. VB ignores that case when resolving the name.
        ''' </summary>
        Function GetType_champ() As String
        ''' <summary>
        ''' GetId_Immo returns the id as text. Neither Numero_Immo on Champs_IMMO nor Immo_numero on
        ''' this record is tied to it by any code here.
        ''' </summary>
        Function GetId_Immo() As String
        Function GetType_Plan() As String
        Function GetRef_Type_Plan() As String
        Function GetNom() As String
        Function GetCompte() As String
        Function GetValeurEntree() As String
        Function GetDateEntree() As String
        Function GetFournisseur() As String
        Function GetOrigine() As String
        Function GetcodeRgpt() As String
        Function GetSection() As String
        Function GetDateMiseEnService() As String
        ''' <summary>
        ''' GettotalComposants and GettmpNbComposants read two separate fields. Nothing keeps them
        ''' equal.
        ''' </summary>
        Function GettotalComposants() As String
        Function GetTVA() As String
        Function GetValeurTTC() As String
        Function GetValeurReevaluee() As String
        Function GetMtTaxeProf() As String
        Function Getugt() As String
        Function GetaffValeurRevente() As String
        Function GetgestionValeurRevente() As String
        ''' <summary>
        ''' Sortie, DateSortie, TypeSortie and ValeurCession are four independent strings. A record
        ''' can hold a DateSortie while Sortie is unset, or the reverse, because no check ties them
        ''' together.
        ''' </summary>
        Function GetSortie() As String
        Function GetDateSortie() As String
        Function GetTypeSortie() As String
        Function GetValeurCession() As String
        Function GetEstVerrouille() As String
        Function GetEstCalcule() As String
        Function GetestCopieComposant() As String
        Function GetEtab() As String
        Function GettypeComposant() As String
        Function GettmpNbComposants() As String
        Function GetImmo_chapeau() As String
        Function GetImmo_ref_regroupement() As String
        Function GetImmo_numero() As String
        ''' <summary>
        ''' Getsectionaxe1 and GetSection read different fields, so a reader must choose which of
        ''' the two section values it wants.
        ''' </summary>
        Function Getsectionaxe1() As String
    End Interface
    ''' <summary>
    ''' Attribute carrier with 35 String fields, one for each getter of ichamps_IMMO_ATTRIBUTS. Only
    ''' Type_champ is preset, and the other fields start as Nothing.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class champs_IMMO_ATTRIBUTS
        Implements ichamps_IMMO_ATTRIBUTS

        ''' <summary>
        ''' Preset tag for this record kind. It stays as set unless a caller overwrites it.
        ''' </summary>
        Public Type_champ As String = "IMMO_ATTRIBUTS"
        Public Id_Immo As String
        ''' <summary>
        ''' Type_Plan and Ref_Type_Plan are separate strings. Champs_IMMO_PLAN also carries a
        ''' Ref_Type_Plan, but no code here compares the two.
        ''' </summary>
        Public Type_Plan As String
        Public Ref_Type_Plan As String
        Public Nom As String
        Public Compte As String
        Public ValeurEntree As String
        Public DateEntree As String
        Public Fournisseur As String
        Public Origine As String
        Public codeRgpt As String
        Public Section As String
        Public DateMiseEnService As String
        Public totalComposants As String
        ''' <summary>
        ''' TVA, ValeurTTC and ValeurEntree are stored with no arithmetic. A record with
        ''' ValeurEntree "1000", TVA "200" and ValeurTTC "1100" is kept as given, so a reader that
        ''' needs them consistent must check them.
        ''' </summary>
        Public TVA As String
        Public ValeurTTC As String
        Public ValeurReevaluee As String
        Public MtTaxeProf As String
        Public ugt As String
        Public affValeurRevente As String
        Public gestionValeurRevente As String
        Public Sortie As String
        Public DateSortie As String
        Public TypeSortie As String
        Public ValeurCession As String
        Public EstVerrouille As String
        Public EstCalcule As String
        Public estCopieComposant As String
        Public Etab As String
        Public typeComposant As String
        Public tmpNbComposants As String
        Public Immo_chapeau As String
        Public Immo_ref_regroupement As String
        Public Immo_numero As String
        Public sectionaxe1 As String

        ''' <summary>
        ''' Getsectionaxe1 comes first in the class, but method order has no effect. Each method is
        ''' bound to its interface member by its Implements clause.
        ''' </summary>
        Public Function Getsectionaxe1() As String Implements ichamps_IMMO_ATTRIBUTS.Getsectionaxe1
            Return sectionaxe1
        End Function
        ''' <summary>
        ''' A Function declared without an access modifier in a VB class is Public. These getters
        ''' are as visible as the ones marked Public.
        ''' </summary>
        Function GettypeComposant() As String Implements ichamps_IMMO_ATTRIBUTS.GettypeComposant
            Return typeComposant
        End Function

        Function GetImmo_chapeau() As String Implements ichamps_IMMO_ATTRIBUTS.GetImmo_chapeau
            Return Immo_chapeau
        End Function

        Function GetImmo_ref_regroupement() As String Implements ichamps_IMMO_ATTRIBUTS.GetImmo_ref_regroupement
            Return Immo_ref_regroupement
        End Function

        Function GetImmo_numero() As String Implements ichamps_IMMO_ATTRIBUTS.GetImmo_numero
            Return Immo_numero
        End Function

        Function GettmpNbComposants() As String Implements ichamps_IMMO_ATTRIBUTS.GettmpNbComposants
            Return tmpNbComposants
        End Function

        ''' <summary>
        ''' A new champs_IMMO_ATTRIBUTS returns "IMMO_ATTRIBUTS" here until a caller assigns another
        ''' value to Type_champ.
        ''' </summary>
        Public Function GetType_champ() As String Implements ichamps_IMMO_ATTRIBUTS.GetType_champ
            Return Type_champ
        End Function

        Public Function GetId_Immo() As String Implements ichamps_IMMO_ATTRIBUTS.GetId_Immo
            Return Id_Immo
        End Function

        Public Function GetType_Plan() As String Implements ichamps_IMMO_ATTRIBUTS.GetType_Plan
            Return Type_Plan
        End Function

        Public Function GetRef_Type_Plan() As String Implements ichamps_IMMO_ATTRIBUTS.GetRef_Type_Plan
            Return Ref_Type_Plan
        End Function

        Public Function GetNom() As String Implements ichamps_IMMO_ATTRIBUTS.GetNom
            Return Nom
        End Function

        Public Function GetCompte() As String Implements ichamps_IMMO_ATTRIBUTS.GetCompte
            Return Compte
        End Function

        Public Function GetValeurEntree() As String Implements ichamps_IMMO_ATTRIBUTS.GetValeurEntree
            Return ValeurEntree
        End Function

        Public Function GetDateEntree() As String Implements ichamps_IMMO_ATTRIBUTS.GetDateEntree
            Return DateEntree
        End Function

        Public Function GetFournisseur() As String Implements ichamps_IMMO_ATTRIBUTS.GetFournisseur
            Return Fournisseur
        End Function

        Public Function GetOrigine() As String Implements ichamps_IMMO_ATTRIBUTS.GetOrigine
            Return Origine
        End Function

        Public Function GetcodeRgpt() As String Implements ichamps_IMMO_ATTRIBUTS.GetcodeRgpt
            Return codeRgpt
        End Function

        Public Function GetSection() As String Implements ichamps_IMMO_ATTRIBUTS.GetSection
            Return Section
        End Function

        Public Function GetDateMiseEnService() As String Implements ichamps_IMMO_ATTRIBUTS.GetDateMiseEnService
            Return DateMiseEnService
        End Function

        Public Function GettotalComposants() As String Implements ichamps_IMMO_ATTRIBUTS.GettotalComposants
            Return totalComposants
        End Function

        Public Function GetTVA() As String Implements ichamps_IMMO_ATTRIBUTS.GetTVA
            Return TVA
        End Function

        Public Function GetValeurTTC() As String Implements ichamps_IMMO_ATTRIBUTS.GetValeurTTC
            Return ValeurTTC
        End Function

        Public Function GetValeurReevaluee() As String Implements ichamps_IMMO_ATTRIBUTS.GetValeurReevaluee
            Return ValeurReevaluee
        End Function

        Public Function GetMtTaxeProf() As String Implements ichamps_IMMO_ATTRIBUTS.GetMtTaxeProf
            Return MtTaxeProf
        End Function

        Public Function Getugt() As String Implements ichamps_IMMO_ATTRIBUTS.Getugt
            Return ugt
        End Function

        Public Function GetaffValeurRevente() As String Implements ichamps_IMMO_ATTRIBUTS.GetaffValeurRevente
            Return affValeurRevente
        End Function

        Public Function GetgestionValeurRevente() As String Implements ichamps_IMMO_ATTRIBUTS.GetgestionValeurRevente
            Return gestionValeurRevente
        End Function

        Public Function GetSortie() As String Implements ichamps_IMMO_ATTRIBUTS.GetSortie
            Return Sortie
        End Function

        Public Function GetDateSortie() As String Implements ichamps_IMMO_ATTRIBUTS.GetDateSortie
            Return DateSortie
        End Function

        Public Function GetTypeSortie() As String Implements ichamps_IMMO_ATTRIBUTS.GetTypeSortie
            Return TypeSortie
        End Function

        Public Function GetValeurCession() As String Implements ichamps_IMMO_ATTRIBUTS.GetValeurCession
            Return ValeurCession
        End Function

        Public Function GetEstVerrouille() As String Implements ichamps_IMMO_ATTRIBUTS.GetEstVerrouille
            Return EstVerrouille
        End Function

        Public Function GetEstCalcule() As String Implements ichamps_IMMO_ATTRIBUTS.GetEstCalcule
            Return EstCalcule
        End Function

        Public Function GetestCopieComposant() As String Implements ichamps_IMMO_ATTRIBUTS.GetestCopieComposant
            Return estCopieComposant
        End Function

        Public Function GetEtab() As String Implements ichamps_IMMO_ATTRIBUTS.GetEtab
            Return Etab
        End Function
    End Class
    ''' <summary>
    ''' Account references for a fixed asset: the asset account plus compteAmortissement and
    ''' compteDotation, all as Strings.
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class champs_IMMO_REF_PC
        Implements ichamps_IMMO_REF_PC
        ''' <summary>
        ''' Preset tag for this record kind. It stays as set unless a caller overwrites it.
        ''' </summary>
        Public Type_champ As String = "IMMO_REF_PC"
        ''' <summary>
        ''' Ref_compte shares its name with the field on Champs_IMMO. Pairing an asset header with
        ''' this record is a string comparison the reader performs.
        ''' </summary>
        Public Ref_compte As String
        Public Type As String
        ''' <summary>
        ''' compteAmortissement and compteDotation are stored as given. Nothing checks them against
        ''' the chart of accounts or against Compte.
        ''' </summary>
        Public compteAmortissement As String
        Public compteDotation As String
        ''' <summary>
        ''' libelle begins with a lower-case letter, while other records use Libelle. VB treats both
        ''' spellings alike, so code naming the field in either case reaches it.
        ''' </summary>
        Public libelle As String
        ''' <summary>
        ''' Compte and Ref_compte are separate fields. Nothing in this class says which one a reader
        ''' should match against other records.
        ''' </summary>
        Public Compte As String

        ''' <summary>
        ''' A new champs_IMMO_REF_PC returns "IMMO_REF_PC" here until a caller overwrites
        ''' Type_champ.
        ''' </summary>
        Public Function GetType_champ() As String Implements ichamps_IMMO_REF_PC.GetType_champ
            Return Type_champ
        End Function

        Public Function GetRef_compte() As String Implements ichamps_IMMO_REF_PC.GetRef_compte
            Return Ref_compte
        End Function

        ''' <summary>
        ''' Returns the field named Type.
        ''' </summary>
        Public Function GetTypePC() As String Implements ichamps_IMMO_REF_PC.GetTypePC
            Return Type
        End Function

        Public Function GetcompteAmortissement() As String Implements ichamps_IMMO_REF_PC.GetcompteAmortissement
            Return compteAmortissement
        End Function

        Public Function GetcompteDotation() As String Implements ichamps_IMMO_REF_PC.GetcompteDotation
            Return compteDotation
        End Function

        Public Function Getlibelle() As String Implements ichamps_IMMO_REF_PC.Getlibelle
            Return libelle
        End Function

        Public Function GetCompte() As String Implements ichamps_IMMO_REF_PC.GetCompte
            Return Compte
        End Function
    End Class


    ''' <summary>
    ''' Read side of the export, with one accessor pair per record kind. Each pair returns its
    ''' record through the matching getter interface. The collectif pair returns iEtiquette, not
    ''' iChamps_plan_comptable.
    ''' </summary>
    Public Interface iExportArray
        ''' <summary>
        ''' A single count for the whole array, with no argument naming a record kind.
        ''' </summary>
        Function GetCount() As Integer
        'ecritures
        Function GetItemecriture() As iChamps_ecritures
        ''' <summary>
        ''' Every accessor returns a getter interface. Code holding an iExportArray can read records
        ''' but cannot set their fields through it.
        ''' </summary>
        Function GetNextecriture() As iChamps_ecritures
        'journal
        Function GetItemjournal() As iChamps_journal
        ''' <summary>
        ''' GetNextjoural is used with this exact spelling, apart from case. Calls spelled
        ''' differently do not compile.
        ''' </summary>
        Function GetNextjoural() As iChamps_journal
        'plan comptable
        Function GetItemplc() As iChamps_plan_comptable
        Function GetNextplc() As iChamps_plan_comptable
        'param
        Function GetItemparam() As iChamps_parametrage_compta
        Function GetNextparam() As iChamps_parametrage_compta
        'dossier
        Function GetItemDP() As iChamps_DP
        Function GetNextDP() As iChamps_DP
        'collectif
        Function GetItemcol() As iEtiquette
        ''' <summary>
        ''' GetNextcol returns an iEtiquette, which offers only two getters. The wider
        ''' chart-of-accounts record is not reachable through the collectif pair.
        ''' </summary>
        Function GetNextcol() As iEtiquette
        'PlanImmo
        Function GetItemPlan() As iChamps_IMMO_PLAN
        Function GetNextPlan() As iChamps_IMMO_PLAN
        'IMMO
        Function GetItemImmo() As iChamps_IMMO
        Function GetNextImmo() As iChamps_IMMO
        'ATTRIBUT
        Function GetItemAttibut() As ichamps_IMMO_ATTRIBUTS
        ''' <summary>
        ''' GetItemAttibut and GetNextAttibut are spelled as they stand, and callers must match that
        ''' spelling.
        ''' </summary>
        Function GetNextAttibut() As ichamps_IMMO_ATTRIBUTS
        'RefPC
        Function GetItemRefPC() As ichamps_IMMO_REF_PC
        Function GetNextRefPC() As ichamps_IMMO_REF_PC
        ''' <summary>
        ''' SetIndex takes an Integer and returns an Integer. The declaration names no record kind
        ''' and does not say which accessors the index affects or what the returned value means.
        ''' </summary>
        Function SetIndex(Ind As Integer) As Integer
    End Interface


    ''' <summary>
    ''' Label handed out by the collectif accessors of iExportArray. In Etiquette each getter reads
    ''' the other-named field, so a getter name never matches the field it returns.
    ''' </summary>
    Public Interface iEtiquette
        ''' <summary>
        ''' iEtiquette declares two getters, matching the two fields of Etiquette.
        ''' </summary>
        Function GetNumeroCompte() As String
        Function GetCollectif() As String
    End Interface

    ''' <summary>
    ''' Two-field carrier with crossed getters. For an Etiquette with NumeroCompte "A1" and
    ''' NumeroAffiche "B2", GetCollectif returns "A1" and GetNumeroCompte returns "B2".
    ''' </summary>
    <System.AttributeUsage(System.AttributeTargets.Class)>
    Public Class Etiquette
        Implements iEtiquette
        ''' <summary>
        ''' Read back by GetCollectif.
        ''' </summary>
        Public NumeroCompte As String
        ''' <summary>
        ''' Read back by GetNumeroCompte.
        ''' </summary>
        Public NumeroAffiche As String

        ''' <summary>
        ''' GetCollectif returns NumeroCompte. Code that fills an Etiquette must put the collective
        ''' account in NumeroCompte, or GetCollectif hands back the wrong value.
        ''' </summary>
        Public Function GetCollectif() As String Implements iEtiquette.GetCollectif
            Return NumeroCompte
        End Function

        ''' <summary>
        ''' GetNumeroCompte returns NumeroAffiche, not NumeroCompte. NumeroCompte can be read
        ''' through the interface only by way of GetCollectif.
        ''' </summary>
        Public Function GetNumeroCompte() As String Implements iEtiquette.GetNumeroCompte
            Return NumeroAffiche
        End Function

        ''' <summary>
        ''' The empty constructor leaves both fields as Nothing, so both getters return Nothing
        ''' until a builder assigns them.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class

End Class
