''' <summary>
''' Runs the whole program through Essai.Lance, then checks the unsigned file it returns, the
''' messages caught by the timer and what lands in the envoi folder. Each test starts from Essai's
''' default data and changes single fields by index, e.g. Al1(5) set to VRAI makes the run sign and
''' send. The signing tests need a certificate with its private key in the current user's personal
''' store, whose subject contains Signataire ASAP Test. Tests run one at a time because they share
''' startRct, the current directory, M14EXP and the fixed NonSigne and Signe paths.
''' </summary>
Public Class ExportTests

    <Fact>
    Sub Main_exporte_puis_ferme_le_programme()
        ' Lance returns Nothing when no unsigned file was produced. Once Application.Run returns,
        ' the window has closed itself and is disposed.
        Assert.NotNull(New Essai().Lance())
        Assert.True(startRct.Recettes.IsDisposed)
        Assert.Equal("2026", startRct.Recettes.Exercice.Text)
    End Sub

    <Fact>
    Sub Export_non_signe_ecrit_le_PES_Aller()
        Dim essai As New Essai
        essai.Tiers(0)(22) = "0102030405"
        essai.Tiers.Add("20||Durand||||||2||3||||100|0|||Lyon|BICFRPP|FR7600001|Durand|0607080910|9h-12h".Split("|"c))
        essai.Factures.Add(essai.Factures(0).ToArray())
        ' The second invoice gets a new number and three changed fields. Field 7 is emptied, so
        ' the default Conditions générales is expected. Field 14 is set to 2, giving address type
        ' 02. Field 39 is emptied, which leaves RefTitre on the first invoice only.
        essai.Factures(1)(0) = "F002" : essai.Factures(1)(7) = "" : essai.Factures(1)(14) = "2" : essai.Factures(1)(39) = ""
        essai.Lignes.Add("F002|02/12/2026|31/12/2026|||Garderie|1|5,00|0||5,00|0|0|5,00|1|1|".Split("|"c))
        ' This F001 line comes after the F002 one, yet lines are expected to be grouped by
        ' invoice: Repas and Gouter under F001, Garderie under F002.
        essai.Lignes.Add("F001|03/12/2026|31/12/2026|||Gouter|2|1,00|0||2,00|0|0|2,00|2|2|".Split("|"c))
        Dim doc As XDocument = essai.Lance()

        Assert.Equal("01", startRct.Recettes.Budget.Text)
        Assert.Equal({"Enveloppe", "EnTetePES", "PES_Facture"}, doc.Root.Elements().Select(Function(e) e.Name.LocalName))
        Dim tiers = doc...<Tiers>
        Assert.Equal({"01", "20"}, tiers.<InfoTiers>.<CatTiers>.Select(Function(e) e.@V))
        Assert.Equal({"Durand"}, doc...<InfoSupplTiers>.Select(Function(e) e.Parent.<InfoTiers>.<Nom>.@V))
        Assert.Equal("BICFRPP", tiers(1).<CpteBancaire>.<BIC>.@V)
        Dim factures = doc...<FactureIndiv>
        Assert.Equal({"Repas", "Gouter"}, factures(0).<LigneFacture>.<Libelle>.Select(Function(e) e.@V))
        Assert.Equal({"Garderie"}, factures(1).<LigneFacture>.<Libelle>.Select(Function(e) e.@V))
        Assert.Equal({"Conditions du contrat", "Conditions générales"}, factures.<ConditionsGen>.Select(Function(e) e.@V))
        Assert.Equal({"01", "02"}, factures.<Debiteur>.<Adresse>.<TypAdr>.Select(Function(e) e.@V))
        Assert.Equal(1, factures.<RefTitre>.Count())
        Assert.Empty(essai.Messages)
    End Sub

    <Fact>
    Sub Export_signe_envoye_et_non_signe_supprime()
        Dim essai As New Essai
        essai.Al1(5) = "VRAI"
        essai.Lance()
        Dim envoye As String = Path.Combine(essai.Dossier, "envoi", "ASAP.xml")
        Assert.Equal({"Hélios:Le fichier est mémorisé sur :" & vbCrLf & "envoi/ASAP"}, essai.Messages)
        Assert.True(Signature.VerifyXmlFile(envoye, "Signataire ASAP Test"))
        Dim doc As XDocument = XDocument.Load(envoye)
        Dim ds As XNamespace = "http://www.w3.org/2000/09/xmldsig#"
        Assert.Equal("ID123", doc.Root.Element(ds + "Signature").@Id)
        Assert.Equal("Maire", doc.Descendants(XNamespace.Get("http://uri.etsi.org/01903/v1.1.1#") + "ClaimedRole").Single().Value)
        ' After a verified send, both the unsigned and the signed working files are gone.
        Assert.False(File.Exists(Essai.NonSigne))
        Assert.False(File.Exists(Essai.Signe))
    End Sub

    <Fact>
    Sub Fichier_deja_dans_l_envoi_erreur_affichee_et_fichier_garde()
        Dim essai As New Essai
        essai.Al1(5) = "VRAI"
        Dim envoye As String = Path.Combine(essai.Dossier, "envoi", "ASAP.xml")
        ' A file already in envoi makes the send fail: its old content survives, and the signed
        ' file stays behind, still valid.
        File.WriteAllText(envoye, "envoi precedent")
        essai.Lance()
        Assert.StartsWith("Hélios:Erreur lors de l'envoi du document XML :", Assert.Single(essai.Messages))
        Assert.Equal("envoi precedent", File.ReadAllText(envoye))
        Assert.True(Signature.VerifyXmlFile(Essai.Signe, "Signataire ASAP Test"))
    End Sub

    <Fact>
    Sub Ligne_de_facture_illisible_rien_n_est_ecrit()
        Dim essai As New Essai
        essai.Al1(5) = "VRAI"
        ' Emptying field 8 of the only invoice line makes reading fail, so neither file is
        ' produced and nothing is sent.
        essai.Lignes(0)(8) = ""
        Assert.Null(essai.Lance())
        Assert.StartsWith("Hélios:Erreur lecture des fichiers de factures :", Assert.Single(essai.Messages))
        Assert.Empty(Directory.GetFiles(Path.Combine(essai.Dossier, "envoi")))
    End Sub

    <Fact>
    Sub Sans_RecetteAl_rien_n_est_ecrit()
        Dim essai As New Essai With {.AvecRecetteAl = False}
        Assert.Null(essai.Lance())
        ' The message has an empty caption, hence the leading colon.
        Assert.Equal({":Erreur ouverture Fichier RECETTEAL"}, essai.Messages)
    End Sub

    <Fact>
    Sub Deuxieme_ligne_vide_rien_n_est_ecrit()
        Dim essai As New Essai
        essai.Al2 = {""}
        Assert.Null(essai.Lance())
        Assert.Empty(essai.Messages)
    End Sub

    <Fact>
    Sub Cle_sans_certificat_rien_n_est_envoye()
        Dim essai As New Essai
        essai.Al1(5) = "VRAI"
        essai.Al1(11) = "Certificat absent"
        Assert.Null(essai.Lance())
        Assert.Equal({"Erreur signature:Erreur lors de la signature du document XML ou la clé n'est pas connectée"}, essai.Messages)
        Assert.Empty(Directory.GetFiles(Path.Combine(essai.Dossier, "envoi")))
    End Sub

    <Fact>
    Sub Signature_falsifiee_le_fichier_signe_est_supprime()
        ' Falsifie rewrites the signed file between signing and verification. The check then
        ' fails, the signed file is deleted and envoi stays empty.
        Dim essai As New Essai With {.Falsifie = True}
        essai.Al1(5) = "VRAI"
        essai.Lance()
        Assert.Equal({"Erreur signature:Erreur lors de la verification de la signature du document XML "}, essai.Messages)
        Assert.False(File.Exists(Essai.Signe))
        Assert.Empty(Directory.GetFiles(Path.Combine(essai.Dossier, "envoi")))
    End Sub
End Class
