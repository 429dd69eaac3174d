''' <summary>
''' Checks what the PesRecettes builder methods produce once serialized, one builder at a time. Each
''' result goes through SerializeObjectUtf8AndReplace into a temporary file and is reloaded as XML,
''' so the assertions see the exact element and V attribute text the export writes. The constructor
''' points startRct.ChemDoc at a fresh Essai folder and sets Exer and the window's Exercice box to
''' 2026, the value later expected for the year. Attachments are written beforehand as .gz files
''' under that folder.
''' </summary>
Public Class BuilderTests
    Private ReadOnly fenetre As New PesRecettes
    Private ReadOnly essai As New Essai

    Sub New()
        startRct.ChemDoc = essai.Dossier & "/"
        startRct.Exer = "2026"
        fenetre.Exercice.Text = "2026"
    End Sub

    ' Pièce jointe compressée comme ToPJ la cherche, pour l'identifiant "P".
    Private Shared Sub PieceJointe(ByVal nom As String, ByVal octets() As Byte)
        File.WriteAllBytes(startRct.ChemDoc & "titre\archives2026\gz\P" & nom & ".gz", octets)
    End Sub

    Private Shared Function Xml(ByVal objet As Object) As XElement
        Dim fichier As String = Path.GetTempFileName()
        ModUtile.SerializeObjectUtf8AndReplace(fichier, objet)
        Return XElement.Load(fichier)
    End Function

    <Fact>
    Sub Les_blocs_publics_se_serialisent()
        PieceJointe("facture.pdf", {1, 2, 3})
        ' The inputs use a comma decimal and a dd/MM/yyyy date, while the serialized form uses a
        ' point and year-first order: 1250,50 becomes 1250.50 and 15/12/2026 becomes 2026-12-15.
        Dim bordereau = Xml(fenetre.ToBordereau("2026", "12", "15/12/2026", TTypBordV.Item01, "3", "1250,50", "0", "9000")).<BlocBordereau>
        Assert.Equal({"1250.50", "2026-12-15"}, {bordereau.<MtBordHt>.@V, bordereau.<DteBordEm>.@V})
        Assert.Equal("Loyer", Xml(fenetre.ToBlocPiece("7", TTypPceV.Item01, TNatPceV.Item01, "", "Loyer")).<ObjPce>.@V)
        Assert.Equal("02", Xml(fenetre.ToRefPj("02", "PJ1", "facture.pdf")).<Support>.@V)
        Assert.Equal("7067", Xml(fenetre.ToInfoLignePce("1", "A1", "7067", "", "", "", "0", True, False, "10", "0")).<Nature>.@V)
        Assert.Equal("06", Xml(fenetre.ToInfoPrelevement("01", "06", "05/01/2027", "30")).<PerPrel>.@V)
        Assert.Equal("2025", Xml(fenetre.ToRattachPiece(TNatPceOrigV.Item01, "2025", "4", "1")).<ExerRat>.@V)
        Assert.Equal("M-12", Xml(fenetre.ToLiensIdent("M-12", "", "", "")).<IdMarche>.@V)
        Assert.Equal("20", Xml(fenetre.ToInfoTiers("", TNatIdTiersV.Item01, "R1", TCatTiersV.Item20, TNatJurV.Item01, "", "Martin", "")).<CatTiers>.@V)
        Assert.Equal("2027-01-01", Xml(fenetre.ToAdresse(TAdresseTypAdrV.Item01, "1 rue", "", "", "75001", "Paris", True, "01/01/2027", "100")).<DteAdr>.@V)
        Dim refCompta As XElement = Xml(fenetre.ToRefCompta("01", "T7"))
        ' Neither value comes from the arguments: Domaine has only code 02, and the year is the
        ' 2026 set by the constructor.
        Assert.Equal({"02", "2026"}, {refCompta.<Domaine>.@V, refCompta.<Exercice>.@V})
        Dim pj As XElement = Xml(fenetre.ToPJ("", "P", "facture", "Facture", "facture.pdf", "N"))
        Assert.Equal("application/pdf", pj.<Contenu>.<Fichier>.@MIMEType)
        ' The three bytes written by PieceJointe come back base64-encoded: 1, 2, 3 gives AQID.
        Assert.Equal("AQID", pj.<Contenu>.<Fichier>.Value)
    End Sub

    <Fact>
    Sub Civilite_fait_du_complement_le_prenom()
        Dim avec As XElement = Xml(fenetre.ToInfoTiers("123456789012345678", TNatIdTiersV.Item01, "R1", TCatTiersV.Item01, TNatJurV.Item01, "M.", "Martin", "Paul"))
        Dim sans As XElement = Xml(fenetre.ToInfoTiers("", TNatIdTiersV.Item01, "R1", TCatTiersV.Item01, TNatJurV.Item01, "", "Martin", "Paul"))
        ' With a civility, the identifier is cut to its first 15 characters and the first name
        ' goes to Prenom. Without one, the empty identifier and its nature are omitted and the
        ' first name moves to ComplNom.
        Assert.Equal({"123456789012345", "01", "Paul", Nothing}, {avec.<IdTiers>.@V, avec.<NatIdTiers>.@V, avec.<Prenom>.@V, avec.<ComplNom>.@V})
        Assert.Equal({Nothing, Nothing, Nothing, "Paul"}, {sans.<IdTiers>.@V, sans.<NatIdTiers>.@V, sans.<Prenom>.@V, sans.<ComplNom>.@V})
    End Sub

    <Fact>
    Sub Montants_nuls_et_champs_vides_sont_omis()
        Dim ligne As XElement = Xml(fenetre.ToInfoLignePce("1", "A1", "7067", "", "", "", "0", False, True, "10", "0"))
        Assert.Equal({"0", "1"}, {ligne.<Majo>.@V, ligne.<TvaIntraCom>.@V})
        Assert.Empty(ligne.<TxTva>.Concat(ligne.<MtTVA>).Concat(ligne.<Fonction>).Concat(ligne.<Operation>))
        Assert.Empty(Xml(fenetre.ToBordereau("2026", "12", "15/12/2026", TTypBordV.Item01, "3", "1", "0", "1")).<BlocBordereau>.<MtBordTVA>)
        Assert.Equal("5.5", Xml(fenetre.ToBordereau("2026", "12", "15/12/2026", TTypBordV.Item01, "3", "1", "5,5", "1")).<BlocBordereau>.<MtBordTVA>.@V)
    End Sub

    <Fact>
    Sub Piece_jointe_type_MIME_type_et_transfert()
        For Each nom As String In {"a.PDF", "b.Pdf", "asap.xml"}
            PieceJointe(nom, {7})
        Next
        Dim pdf As XElement = Xml(fenetre.ToPJ("", "P", "", "", "a.PDF", "O"))
        ' With O as the last argument, the content is expected to be empty and TypePJ to be 002.
        ' The all-capital PDF extension maps to application/pdf, while the mixed-case Pdf below
        ' does not.
        Assert.Equal({"application/pdf", "", "002"}, {pdf.<Contenu>.<Fichier>.@MIMEType, pdf.<Contenu>.<Fichier>.Value, pdf.<TypePJ>.@V})
        Assert.Equal("application/typ", Xml(fenetre.ToPJ("", "P", "", "", "b.Pdf", "N")).<Contenu>.<Fichier>.@MIMEType)
        Assert.Equal("006", Xml(fenetre.ToPJ("", "P", "", "", "asap.xml", "N")).<TypePJ>.@V)
        Assert.ThrowsAny(Of Exception)(Function() fenetre.ToPJ("", "P", "", "", "sanspoint", "N"))
    End Sub
End Class
