Imports System.Xml.Serialization

' Classes XML du fichier PES_Aller : chaque membre est un élément de son nom, chaque valeur
' de base ou code est portée par l'attribut V.

Public Class Base_Valeur(Of T)
    ''' <summary>
    ''' Every wrapper class derives from this: the value goes into attribute V of the element named
    ''' after the field that holds the wrapper, e.g. a Base_Num2 field Version holding "1" becomes
    ''' &lt;Version V="1" /&gt;. A field left Nothing writes no element at all, which is how
    ''' optional blocks drop out. A wrapper whose V was never set still writes its element: V="0"
    ''' for numbers, and no V attribute for a Nothing string.
    ''' </summary>
    <XmlAttribute()> Public V As T
End Class

Public Class Base_Date
    ''' <summary>
    ''' Unlike a Base_Valeur(Of Date), DataType "date" makes the serializer write only the day as
    ''' yyyy-MM-dd and drop the time, e.g. 15 December 2026 at any hour gives V="2026-12-15"; an
    ''' unset V writes 0001-01-01.
    ''' </summary>
    <XmlAttribute(DataType:="date")> Public V As Date
End Class

''' <summary>
''' The wrappers from here down to Base_Annee are all Base_Valeur(Of String) with no members of
''' their own, so they serialize identically and nothing here checks or cuts V. Holding digits as
''' strings keeps leading zeros, e.g. "0750001" stays seven characters where an Integer would lose
''' the zero.
''' </summary>
Public Class Base_Texte5 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte7 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte10 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte15 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte20 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte24 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte25 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte30 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte32 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte38 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte50 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte64 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte100 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte160 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte200 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte250 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte420 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte11BIC : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Texte34IBAN : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum2 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum3 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum4 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum13 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum18 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum20 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Alphanum50 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num2 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num3 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num4 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num5 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num6 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num7 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num7_Light : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num10 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num12 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num13 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num14 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num20 : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Num60TalonOptique : Inherits Base_Valeur(Of String) : End Class
Public Class Base_Annee : Inherits Base_Valeur(Of String) : End Class
''' <summary>
''' Stored as Integer, so the value is written in digits rather than true/false; the builder tests
''' expect 0 for False and 1 for True.
''' </summary>
Public Class Base_Booleen : Inherits Base_Valeur(Of Integer) : End Class
''' <summary>
''' Amounts and rates are Decimal, which the serializer writes in invariant form: the separator is
''' always "." and the scale is kept, so 1250.50 gives "1250.50" and 5.5 gives "5.5". The _Light and
''' PositifStrict variants serialize exactly the same way, and these classes do not restrict the
''' value.
''' </summary>
Public Class Base_Montant : Inherits Base_Valeur(Of Decimal) : End Class
Public Class Base_Montant_Light : Inherits Base_Valeur(Of Decimal) : End Class
Public Class Base_MontantPositifStrict : Inherits Base_Valeur(Of Decimal) : End Class
Public Class Base_Taux : Inherits Base_Valeur(Of Decimal) : End Class
Public Class Base_Taux_Light : Inherits Base_Valeur(Of Decimal) : End Class

' Codes : le membre ItemNN s'écrit "NN" et vaut NN.
Public Enum TCatTiersV
    ''' <summary>
    ''' The serializer writes the XmlEnum text, not the number, so Item01 gives "01" with its
    ''' leading zero. The numeric values matter to code that casts integers to these enums: a number
    ''' with no member, such as 2 here, or the default 0 in an enum without Item00, makes
    ''' serialization throw an InvalidOperationException.
    ''' </summary>
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("20")> Item20 = 20
    <XmlEnum("21")> Item21 = 21
    <XmlEnum("22")> Item22 = 22
    <XmlEnum("23")> Item23 = 23
    <XmlEnum("24")> Item24 = 24
    <XmlEnum("25")> Item25 = 25
    <XmlEnum("26")> Item26 = 26
    <XmlEnum("27")> Item27 = 27
    <XmlEnum("28")> Item28 = 28
    <XmlEnum("29")> Item29 = 29
    <XmlEnum("50")> Item50 = 50
    <XmlEnum("60")> Item60 = 60
    <XmlEnum("61")> Item61 = 61
    <XmlEnum("62")> Item62 = 62
    <XmlEnum("63")> Item63 = 63
    <XmlEnum("64")> Item64 = 64
    <XmlEnum("65")> Item65 = 65
    <XmlEnum("70")> Item70 = 70
    <XmlEnum("71")> Item71 = 71
    <XmlEnum("72")> Item72 = 72
    <XmlEnum("73")> Item73 = 73
    <XmlEnum("74")> Item74 = 74
End Enum

''' <summary>
''' Item00 = 0 is the enum default, so a TNatJur whose V was never set still serializes, as "00";
''' TTypAdrV behaves the same way.
''' </summary>
Public Enum TNatJurV
    <XmlEnum("00")> Item00 = 0
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
    <XmlEnum("03")> Item03 = 3
    <XmlEnum("04")> Item04 = 4
    <XmlEnum("05")> Item05 = 5
    <XmlEnum("06")> Item06 = 6
    <XmlEnum("07")> Item07 = 7
    <XmlEnum("08")> Item08 = 8
    <XmlEnum("09")> Item09 = 9
    <XmlEnum("10")> Item10 = 10
    <XmlEnum("11")> Item11 = 11
End Enum

''' <summary>
''' Gaps such as 08, 09 and 16 to 19 have no member, so casting those numbers and serializing fails.
''' </summary>
Public Enum TTypTiersFactureV
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
    <XmlEnum("03")> Item03 = 3
    <XmlEnum("04")> Item04 = 4
    <XmlEnum("05")> Item05 = 5
    <XmlEnum("06")> Item06 = 6
    <XmlEnum("07")> Item07 = 7
    <XmlEnum("10")> Item10 = 10
    <XmlEnum("11")> Item11 = 11
    <XmlEnum("12")> Item12 = 12
    <XmlEnum("13")> Item13 = 13
    <XmlEnum("14")> Item14 = 14
    <XmlEnum("15")> Item15 = 15
    <XmlEnum("20")> Item20 = 20
    <XmlEnum("21")> Item21 = 21
    <XmlEnum("22")> Item22 = 22
    <XmlEnum("23")> Item23 = 23
    <XmlEnum("24")> Item24 = 24
    <XmlEnum("25")> Item25 = 25
    <XmlEnum("26")> Item26 = 26
    <XmlEnum("30")> Item30 = 30
End Enum

Public Enum TTypAdrV
    <XmlEnum("00")> Item00 = 0
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
End Enum

Public Enum TPerPrelV
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
    <XmlEnum("03")> Item03 = 3
    <XmlEnum("04")> Item04 = 4
    <XmlEnum("05")> Item05 = 5
    <XmlEnum("06")> Item06 = 6
End Enum

Public Enum TPJReferenceSupportV
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
    <XmlEnum("03")> Item03 = 3
End Enum

Public Enum TNatPrelV
    <XmlEnum("01")> Item01 = 1
    <XmlEnum("02")> Item02 = 2
End Enum

''' <summary>
''' This enum and the single-member enums after it accept one code only; any other cast value fails
''' at serialization. The builder test expects Domaine to come out as "02" whatever is passed to
''' ToRefCompta.
''' </summary>
Public Enum TDomaineV
    <XmlEnum("02")> Item02 = 2
End Enum

Public Enum TNatIdTiersV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TTypTiersV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TTypBordV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TTypPceV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TNatPceV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TNatPceOrigV
    <XmlEnum("01")> Item01 = 1
End Enum

Public Enum TAdresseTypAdrV
    <XmlEnum("01")> Item01 = 1
End Enum

''' <summary>
''' These wrappers put an enum in V, so the element carries the code text, e.g. a TCatTiers holding
''' Item20 gives &lt;CatTiers V="20" /&gt;.
''' </summary>
Public Class TCatTiers : Inherits Base_Valeur(Of TCatTiersV) : End Class
Public Class TNatJur : Inherits Base_Valeur(Of TNatJurV) : End Class
Public Class TTypTiersFacture : Inherits Base_Valeur(Of TTypTiersFactureV) : End Class
Public Class TTypAdr : Inherits Base_Valeur(Of TTypAdrV) : End Class
Public Class TPerPrel : Inherits Base_Valeur(Of TPerPrelV) : End Class
Public Class TPJReferenceSupport : Inherits Base_Valeur(Of TPJReferenceSupportV) : End Class
Public Class TNatPrel : Inherits Base_Valeur(Of TNatPrelV) : End Class
Public Class TDomaine : Inherits Base_Valeur(Of TDomaineV) : End Class
Public Class TNatIdTiers : Inherits Base_Valeur(Of TNatIdTiersV) : End Class
Public Class TTypTiers : Inherits Base_Valeur(Of TTypTiersV) : End Class
Public Class TTypBord : Inherits Base_Valeur(Of TTypBordV) : End Class
Public Class TTypPce : Inherits Base_Valeur(Of TTypPceV) : End Class
Public Class TNatPce : Inherits Base_Valeur(Of TNatPceV) : End Class
Public Class TNatPceOrig : Inherits Base_Valeur(Of TNatPceOrigV) : End Class
Public Class TAdresseTypAdr : Inherits Base_Valeur(Of TAdresseTypAdrV) : End Class
''' <summary>
''' Unlike the other codes, this one holds a plain Integer, written without padding: 1 gives "1",
''' not "01".
''' </summary>
Public Class TTypeFacture : Inherits Base_Valeur(Of Integer) : End Class

' Document PES_Aller
Public Class PES_Aller
    ''' <summary>
    ''' The serializer names the root element after the class, PES_Aller, and writes these three
    ''' children in field order, which is the order the export test checks.
    ''' </summary>
    Public Enveloppe As TEnveloppe
    Public EnTetePES As TEnTetePES
    Public PES_Facture As TPESFacture
End Class

Public Class TEnveloppe
    Public Parametres As TParametres
    Public Emetteur As TCarteVisite
End Class

Public Class TParametres
    Public Version As Base_Num2
    Public TypFic As Base_Texte32
    Public NomFic As Base_Texte100
End Class

Public Class TCarteVisite
    Public Sigle As Base_Texte32
    Public Adresse As Base_Texte38
End Class

Public Class TEnTetePES
    ''' <summary>
    ''' Only the day of DteStr is written, and IdColl and FinJur are digit strings that keep any
    ''' leading zero.
    ''' </summary>
    Public DteStr As Base_Date
    Public IdPost As Base_Texte7
    Public IdColl As Base_Num14
    Public CodCol As Base_Alphanum3
    Public CodBud As Base_Alphanum2
    Public LibelleColBud As Base_Texte38
    Public FinJur As Base_Num20
End Class

' Factures ASAP
Public Class TPESFacture
    ''' <summary>
    ''' Child elements follow field order: the batch header values, one Emetteur, the repeated
    ''' Tiers, Nomenclatures, then the repeated FactureIndiv.
    ''' </summary>
    Public IdVer As Base_Num2
    Public Annee As Base_Annee
    Public NumSequence As Base_Num4
    Public TypeFact As TTypeFacture
    ''' <summary>
    ''' Brackets let the reserved word Date serve as a field name; the element is still written as
    ''' &lt;Date&gt;.
    ''' </summary>
    Public [Date] As Base_Date
    Public Emetteur As TTiersEmetteur
    ''' <summary>
    ''' XmlElement on an array writes each item as a sibling &lt;Tiers&gt; directly under
    ''' PES_Facture, with no wrapping list element; Nothing or an empty array writes no Tiers at
    ''' all. FactureIndiv and LigneFacture follow the same rule.
    ''' </summary>
    <XmlElement("Tiers")> Public Tiers() As TTiersFacture
    Public Nomenclatures As TNomenclatureFacture
    <XmlElement("FactureIndiv")> Public FactureIndiv() As TFacturePESIndiv
End Class

''' <summary>
''' With no members, a non-Nothing instance is written as an empty &lt;Nomenclatures /&gt; element,
''' and Nothing omits it.
''' </summary>
Public Class TNomenclatureFacture
End Class

''' <summary>
''' The issuer reuses the identity and address classes of TTiersFacture but carries InfoSuppl and
''' Signataire in place of a bank account.
''' </summary>
Public Class TTiersEmetteur
    Public InfoTiers As TInfoTiersFacture
    Public Adresse As TAdresseFacture
    Public InfoSuppl As TInfoSuppl
    Public Signataire As TSignataire
End Class

''' <summary>
''' Shared by the issuer, each Tiers and each invoice Debiteur. Here IdTiers is Base_Alphanum18 and
''' TypTiers takes the many-code TTypTiersFacture, whereas TInfoTiersRecette uses Base_Texte15 and
''' TTypTiers and adds RefTiers and ComplNom.
''' </summary>
Public Class TInfoTiersFacture
    Public IdTiers As Base_Alphanum18
    Public NatIdTiers As TNatIdTiers
    Public CatTiers As TCatTiers
    Public NatJur As TNatJur
    Public TypTiers As TTypTiersFacture
    Public Civilite As Base_Texte10
    Public Nom As Base_Texte38
    Public Prenom As Base_Texte38
End Class

Public Class TAdresseFacture
    ''' <summary>
    ''' TTypAdr allows 00, 01 and 02, and the export test expects the two debtors to carry 01 and
    ''' 02; TAdresse uses the one-code TAdresseTypAdr instead and adds DteAdr.
    ''' </summary>
    Public TypAdr As TTypAdr
    Public Adr1 As Base_Texte38
    Public Adr2 As Base_Texte38
    Public Adr3 As Base_Texte38
    Public CodRes As Base_Booleen
    Public CP As Base_Texte5
    Public Ville As Base_Texte38
    Public CodPays As Base_Num3
End Class

Public Class TInfoSuppl
    Public NumTel As Base_Texte20
    Public HorairesOuv As Base_Texte38
    Public CodeTipi As Base_Num7_Light
    Public AdrTipi As Base_Texte200
    Public RefBdf As Base_Alphanum13
    Public InfoCode2D As Base_Texte64
End Class

Public Class TSignataire
    Public Personne As TPersonneSignataire
    Public Role As Base_Texte50
End Class

Public Class TPersonneSignataire
    Public Nom As Base_Texte38
    Public Prenom As Base_Texte38
End Class

''' <summary>
''' The same shape serves the Tiers list and each invoice Debiteur. A Nothing CpteBancaire or
''' InfoSupplTiers drops that block, so in the export test only one of the two tiers has
''' InfoSupplTiers.
''' </summary>
Public Class TTiersFacture
    Public InfoTiers As TInfoTiersFacture
    Public Adresse As TAdresseFacture
    Public CpteBancaire As TBancaireFacture
    Public InfoSupplTiers As TInfoSupplTiersFacture
End Class

Public Class TBancaireFacture
    Public BIC As Base_Texte11BIC
    Public IBAN As Base_Texte34IBAN
    Public TitCpte As Base_Texte32
End Class

Public Class TInfoSupplTiersFacture
    Public NumTel2 As Base_Texte20
    Public HorairesOuv2 As Base_Texte38
End Class

''' <summary>
''' A RefTitre left Nothing is omitted, so only the invoices that have one show it; the export test
''' expects one RefTitre for two invoices.
''' </summary>
Public Class TFacturePESIndiv
    Public NumeroFacture As Base_Texte50
    Public DateEmission As Base_Date
    Public DateReglement As Base_Date
    Public ModalitesReglement As Base_Texte250
    Public ModalitesContestation As Base_Texte420
    Public ModeRecouvrement As Base_Booleen
    Public ConditionsGen As Base_Texte250
    Public Debiteur As TTiersFacture
    Public Objet As Base_Texte160
    <XmlElement("LigneFacture")> Public LigneFacture() As TLigneFacture
    Public TotalAPayer As TTotalAPayer
    Public RefTitre As TRefTitre
    Public TalonOptique2Lignes As TTalonOptique2Lignes
End Class

Public Class TLigneFacture
    Public [Date] As Base_Date
    Public CodeProduit As Base_Texte24
    Public CodeNature As Base_Texte24
    Public Libelle As Base_Texte200
    Public Quantite As Base_Montant
    Public MtUnitaire As Base_Montant
    Public MtRemise As Base_Montant
    Public Taux As Base_Taux
    Public MtHT As Base_Montant_Light
    Public TauxTVA As Base_Taux_Light
    Public MtTVA As Base_Montant_Light
    Public MtTTC As Base_Montant
    Public Ordre As Base_Num3
    Public OrdreEdition As Base_Num3
    Public Commentaire As Base_Texte100
End Class

Public Class TTotalAPayer
    Public MtTotalHT As Base_Montant
    Public MtTotalTVA As Base_Montant_Light
    Public MtTotalTTC As Base_Montant
End Class

''' <summary>
''' All four parts are digit strings, written exactly as given.
''' </summary>
Public Class TRefTitre
    Public Exercice As Base_Annee
    Public NumBordereau As Base_Num7
    Public NumTitre As Base_Num13
    Public NumLigne As Base_Num6
End Class

Public Class TTalonOptique2Lignes
    Public Ligne1 As Base_Num60TalonOptique
    Public Ligne2 As Base_Num60TalonOptique
End Class

' Blocs des pièces de recette
Public Class TBordereau
    ''' <summary>
    ''' The block sits one level down, so the builder test reads BlocBordereau under a root element
    ''' named TBordereau.
    ''' </summary>
    Public BlocBordereau As TBlocBordereau
End Class

Public Class TBlocBordereau
    Public Exer As Base_Annee
    Public IdBord As Base_Num7
    Public DteBordEm As Base_Date
    Public TypBord As TTypBord
    Public NbrPce As Base_Num5
    ''' <summary>
    ''' The builder test expects a zero MtBordTVA to be left Nothing and so omitted, while 5,5 is
    ''' written as 5.5.
    ''' </summary>
    Public MtCumulAnnuel As Base_Montant
    Public MtBordHt As Base_Montant
    Public MtBordTVA As Base_Montant
End Class

Public Class TBlocPiece
    Public IdPce As Base_Num13
    Public TypPce As TTypPce
    Public NatPce As TNatPce
    Public IdRol As Base_Num7
    Public ObjPce As Base_Texte160
End Class

Public Class TPJReference
    Public Support As TPJReferenceSupport
    Public IdUnique As Base_Alphanum50
    Public NomPJ As Base_Texte100
End Class

''' <summary>
''' The builder tests expect TxTva, MtTVA, Fonction and Operation to be absent when zero or empty,
''' which means the builder leaves those fields Nothing; Majo and TvaIntraCom are written as 0 or 1.
''' </summary>
Public Class TInfoLignePiece
    Public IdLigne As Base_Num6
    Public CodProdLoc As Base_Alphanum4
    Public Nature As Base_Num12
    Public Fonction As Base_Num10
    Public Operation As Base_Num10
    Public TxTva As Base_Taux
    Public Majo As Base_Booleen
    Public TvaIntraCom As Base_Booleen
    Public MtHT As Base_Montant
    Public MtTVA As Base_Montant
End Class

Public Class TInfoPrelevement
    Public NatPrel As TNatPrel
    Public PerPrel As TPerPrel
    Public DtePrel As Base_Date
    Public MtPrel As Base_MontantPositifStrict
End Class

Public Class TRattachPiece
    Public NatPceOrig As TNatPceOrig
    Public ExerRat As Base_Annee
    Public IdPceOrig As Base_Num13
    Public IdLigneOrig As Base_Num6
End Class

Public Class TLiensIdent
    Public IdMarche As Base_Texte30
    Public IdEmpruntOrdo As Base_Texte24
    Public IdActif As Base_Texte25
    Public IdRegie As Base_Texte10
End Class

Public Class TInfoTiersRecette
    Public IdTiers As Base_Texte15
    Public NatIdTiers As TNatIdTiers
    Public RefTiers As Base_Texte30
    Public CatTiers As TCatTiers
    Public NatJur As TNatJur
    Public TypTiers As TTypTiers
    Public Civilite As Base_Texte10
    Public Nom As Base_Texte38
    ''' <summary>
    ''' In the builder test ComplNom and Prenom are alternatives: with a civility the first name
    ''' lands in Prenom, without one in ComplNom.
    ''' </summary>
    Public ComplNom As Base_Texte38
    Public Prenom As Base_Texte38
End Class

Public Class TAdresse
    Public TypAdr As TAdresseTypAdr
    Public Adr1 As Base_Texte38
    Public Adr2 As Base_Texte38
    Public Adr3 As Base_Texte38
    Public CodRes As Base_Booleen
    Public CP As Base_Texte5
    Public Ville As Base_Texte38
    Public CodPays As Base_Num3
    ''' <summary>
    ''' Only the day is written, so the builder test turns 01/01/2027 into 2027-01-01.
    ''' </summary>
    Public DteAdr As Base_Date
End Class

Public Class TPES_RefCompta
    Public Domaine As TDomaine
    Public Exercice As Base_Annee
    Public TypeObjet As Base_Num2
    Public Identifiant As Base_Alphanum20
End Class

' Pièces jointes
Public Class TPES_PJsPJ
    Public Contenu As TPES_PJContenu
    Public IdUnique As Base_Alphanum50
    Public NomPJ As Base_Texte100
    Public TypePJ As Base_Alphanum3
    Public Description As Base_Texte250
End Class

Public Class TPES_PJContenu
    Public Fichier As TPES_PJContenuFichier
End Class

Public Class TPES_PJContenuFichier
    ''' <summary>
    ''' MIMEType becomes an attribute of &lt;Fichier&gt; and the bytes become its text content.
    ''' </summary>
    <XmlAttribute()> Public MIMEType As String
    ''' <summary>
    ''' A Byte() marked XmlText is written as base64, e.g. bytes 1, 2, 3 become "AQID"; an empty
    ''' array gives empty text.
    ''' </summary>
    <XmlText()> Public Value As Byte()
End Class
