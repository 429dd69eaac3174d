' Builds one revenue and invoice XML message from pipe-delimited text files in the folder named by
' the M14EXP environment variable, then can sign it, verify it and move it to a destination
' folder. The form's Load handler drives everything through Trfrecette. Trfrecette reads a
' two-line header file, then an invoice header file, a tiers file and an individual-invoice file.
' ToFactureIndiv rereads a file of detail lines for each individual invoice. The To* helpers each
' build one typed element from raw fields, and progress is shown by echoing each line read into
' Contenu on the UI thread.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Public Class PesRecettes
    Public certificat As X509Certificate2


    ''' <summary>
    ''' Runs the whole transfer synchronously while the form loads. startRct.Recettes is shown first
    ''' and closed only after Trfrecette returns, whether it finished or left early through one of
    ''' its Exit Sub paths. Refresh and DoEvents let the windows paint before the blocking work
    ''' starts, because no other thread is used.
    ''' </summary>
    Private Sub PesRecettes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        startRct.Recettes.Show()
        Me.Refresh()
        Application.DoEvents()
        Trfrecette()
        Application.DoEvents()
        startRct.Recettes.Close()

    End Sub
    Private Sub Trfrecette()
        Dim Nligne, NligneInd, NligneTiers As String
        Dim dsp(), ligne() As String
        Dim reponse As Boolean
        Dim dte As Date
        Dim Ofich As Integer

        ' aAller is the single message object that every step below fills in. It is serialized
        ' only after all the input files have been read, so an early exit writes nothing to disk.
        Dim aAller As New PES_Aller
        reponse = True

        Dim fill As String

        ' The value is not checked. If M14EXP is unset, fill is Nothing, which concatenates as
        ' empty text, so the file names are opened relative to the current directory.
        fill = Environment.GetEnvironmentVariable("M14EXP")
        Ofich = FreeFile()
        Try
            FileOpen(Ofich, fill & "RecetteAl", OpenMode.Input)
        Catch
            ' If RecetteAl cannot be opened, the run stops after this message, before any object
            ' or file is produced.
            MessageBox.Show("Erreur ouverture Fichier RECETTEAL")
            Exit Sub
        End Try
        '
        'Entete du message 
        '
        '
        ' EntetePES
        '
        Nligne = LectRecette("0001", Ofich)
        ' An empty first line, or end of file, closes the handle and stops the run silently.
        ' LectRecette turns read failures into an empty string, so no exception reaches this
        ' point.
        If Trim(Nligne) = "" Then
            FileClose(Ofich)
            Exit Sub
        Else
            dsp = Split(Nligne, "|")

            ' Signing later requires exactly the text VRAI after trimming. Any other value skips
            ' signing and leaves the unsigned XML in place.
            Dim Compress As String = Trim(dsp(5))    'indicateur de compression [ VRAI ; FAUX ]
            Dim SendTo As String = Trim(dsp(6))    ' emplacement d'envoi
            ' Signer role, postcode, city and signature id are stored on startRct rather than in
            ' local variables. The signature id gets the literal prefix ID in front of field 10.
            startRct.Role = Trim(dsp(7))    ' fonction du signataire 
            startRct.CodPost = Trim(dsp(8))     ' cp adresse du signataire
            startRct.Ville = Trim(dsp(9))   ' ville adresse du signataire
            startRct.IdSignature = "ID" & Trim(dsp(10)) ' idenfiant de signature
            Dim key As String = Trim(dsp(11))   ' Clef de certificat à utiliser 
            dte = Date.Now  'date en cours 
            ' Builds the file-name suffix from the current date, converted to text with the
            ' current culture. With a dd/MM/yyyy HH:mm:ss layout, characters 7-10 give the year,
            ' 4-5 the month, 1-2 the day, and 12-19 the time with its colons removed. The result
            ' is -yyyyMMdd-HHmmss. A different layout yields a different suffix without raising an
            ' error.
            Dim dtecrt As String = "-" & Mid(dte, 7, 4) & Mid(dte, 4, 2) & Strings.Left(dte, 2) & "-" & Replace(Mid(dte, 12, 8), ":", "")
            Dim Typrec As String
            'cration de l'entete de recette 
            aAller.Enveloppe = New TEnveloppe
            aAller.Enveloppe.Parametres = New TParametres
            aAller.Enveloppe.Parametres.Version = New Base_Num2

            aAller.Enveloppe.Parametres.TypFic = New Base_Texte32
            aAller.Enveloppe.Parametres.NomFic = New Base_Texte100


            ' Field 1 fills the version. The file name is RECETTES followed by trimmed field 1,
            ' trimmed field 2 and the timestamp suffix.
            aAller.Enveloppe.Parametres.Version.V = dsp(1)
            aAller.Enveloppe.Parametres.TypFic.V = "RECETTES"
            aAller.Enveloppe.Parametres.NomFic.V = "RECETTES" & Trim(dsp(1)) & Trim(dsp(2)) & dtecrt

            aAller.Enveloppe.Emetteur = New TCarteVisite
            aAller.Enveloppe.Emetteur.Sigle = New Base_Texte32
            aAller.Enveloppe.Emetteur.Adresse = New Base_Texte38
            aAller.Enveloppe.Emetteur.Sigle.V = "XYZ - Logiciels Exemple"
            aAller.Enveloppe.Emetteur.Adresse.V = dsp(12)

            ' Typrec is fixed, so every run reuses the names C:\Helios\ASAP.xml and, when signing,
            ' C:\Helios\SigneASAP.xml.
            Typrec = "ASAP"


            'lecture de la deuxieme ligne dans le fichier pes meme s'il n'y en a pas 
            Nligne = LectRecette("0002", Ofich)
            ' The second header line is also required. If it is empty, the handle is closed and
            ' the run ends quietly, before any XML is written.
            If Trim(Nligne) = "" Then
                FileClose(Ofich)
                Exit Sub
            End If


            dsp = Split(Nligne, "|")

            ' Field 4, also stored as CodBud below, is displayed in the Budget control.
            Budget.Text = dsp(4)
            'Traitement de tiers budget et recette 
            Me.Refresh()
            '

            aAller.EnTetePES = New TEnTetePES

            aAller.EnTetePES.IdPost = New Base_Texte7
            aAller.EnTetePES.IdColl = New Base_Num14
            aAller.EnTetePES.CodCol = New Base_Alphanum3
            aAller.EnTetePES.CodBud = New Base_Alphanum2
            aAller.EnTetePES.LibelleColBud = New Base_Texte38
            aAller.EnTetePES.DteStr = ToBase_Date(dsp(1))
            aAller.EnTetePES.IdPost.V = dsp(2)
            aAller.EnTetePES.IdColl.V = dsp(6)
            ' FinJur is optional: the element is created only when field 7 holds non-blank text,
            ' and otherwise the property stays unset.
            If Trim(dsp(7)) <> "" Then
                aAller.EnTetePES.FinJur = New Base_Num20
                aAller.EnTetePES.FinJur.V = dsp(7)
            End If
            aAller.EnTetePES.CodCol.V = dsp(3)
            aAller.EnTetePES.CodBud.V = dsp(4)
            aAller.EnTetePES.LibelleColBud.V = dsp(5)
            ' The header file is closed before the invoice files are opened. FreeFile then returns
            ' a free number, which may be the same one.
            FileClose(Ofich)
            Ofich = FreeFile()
            Dim Cpt As Integer = 0

            '
            Try
                ' Only the first line of RECETTEFC is read, and the file is closed at once. A
                ' missing RECETTEFC raises inside this Try, and the handler below reports it and
                ' ends the run.
                FileOpen(Ofich, fill & "RECETTEFC", OpenMode.Input)
                Try
                    Nligne = LineInput(Ofich)
                Catch
                    Nligne = ""
                End Try
                FileClose(Ofich)
                ' The invoice header line is echoed into Contenu and the window repainted before
                ' the slower loops start.
                Contenu.Text = Nligne
                Me.Refresh()
                Application.DoEvents()
                ' If the RECETTEFC line is blank, the whole invoice block is skipped and
                ' PES_Facture stays unset. The message is still serialized below with only the
                ' envelope and header.
                If Trim(Nligne) <> "" Then
                    ' Mandatory child elements are allocated up front so the assignments further
                    ' down can write into them. Optional ones, such as Prenom, the address lines
                    ' and the InfoSuppl members, are created only when their field has text.
                    aAller.PES_Facture = New TPESFacture
                    aAller.PES_Facture.IdVer = New Base_Num2
                    aAller.PES_Facture.Annee = New Base_Annee
                    aAller.PES_Facture.NumSequence = New Base_Num4
                    aAller.PES_Facture.TypeFact = New TTypeFacture
                    aAller.PES_Facture.Emetteur = New TTiersEmetteur
                    aAller.PES_Facture.Nomenclatures = New TNomenclatureFacture
                    aAller.PES_Facture.Emetteur.InfoTiers = New TInfoTiersFacture
                    aAller.PES_Facture.Emetteur.Adresse = New TAdresseFacture
                    aAller.PES_Facture.Emetteur.InfoSuppl = New TInfoSuppl
                    aAller.PES_Facture.Emetteur.Signataire = New TSignataire
                    aAller.PES_Facture.Emetteur.InfoTiers.CatTiers = New TCatTiers
                    aAller.PES_Facture.Emetteur.InfoTiers.IdTiers = New Base_Alphanum18
                    aAller.PES_Facture.Emetteur.InfoTiers.NatIdTiers = New TNatIdTiers
                    aAller.PES_Facture.Emetteur.InfoTiers.NatJur = New TNatJur
                    aAller.PES_Facture.Emetteur.InfoTiers.Nom = New Base_Texte38
                    aAller.PES_Facture.Emetteur.InfoTiers.TypTiers = New TTypTiersFacture
                    aAller.PES_Facture.Emetteur.Signataire.Personne = New TPersonneSignataire
                    aAller.PES_Facture.Emetteur.Signataire.Personne.Nom = New Base_Texte38
                    aAller.PES_Facture.Emetteur.Signataire.Personne.Prenom = New Base_Texte38
                    aAller.PES_Facture.Emetteur.Signataire.Role = New Base_Texte50

                    Cpt = 0
                    Dim Ofich1 As Integer = FreeFile()

                    ' RECETTEFCTI holds one tiers per line. The loop ends at the first blank line
                    ' or at end of file, because a failed LineInput is turned into an empty
                    ' string.
                    FileOpen(Ofich1, fill & "RECETTEFCTI", OpenMode.Input)
                    Try
                        NligneTiers = LineInput(Ofich1)
                    Catch
                        NligneTiers = ""
                    End Try
                    Do While Trim(NligneTiers) <> ""
                        If Cpt = 0 Then
                            ' The array grows by one slot per line. The first ReDim creates
                            ' Tiers(0), and each later ReDim Preserve raises the upper bound to
                            ' Cpt while keeping earlier entries. With three lines, Tiers ends with
                            ' bounds 0 to 2.
                            ReDim aAller.PES_Facture.Tiers(Cpt)
                        Else
                            ReDim Preserve aAller.PES_Facture.Tiers(Cpt)
                        End If

                        ligne = Split(NligneTiers, "|")
                        ' Each tiers line must split into at least 24 fields. Fewer raises an
                        ' index error that the outer handler reports.
                        aAller.PES_Facture.Tiers(Cpt) = ToTier(ligne(0), ligne(1), ligne(2), ligne(3), ligne(4), ligne(5), ligne(6), ligne(7), ligne(8), ligne(9), ligne(10), ligne(11), ligne(12), ligne(13), ligne(14), ligne(15), ligne(16), ligne(17), ligne(18), ligne(19), ligne(20), ligne(21), ligne(22), ligne(23))
                        Try
                            NligneTiers = LineInput(Ofich1)
                        Catch
                            NligneTiers = ""
                        End Try

                        Contenu.Text = NligneTiers
                        Me.Refresh()
                        ' Each line adds a one-second pause on the UI thread after it is
                        ' displayed, so a file of 30 tiers takes at least 30 seconds. DoEvents
                        ' keeps the window repainting during the wait.
                        Threading.Thread.Sleep(1000)
                        Application.DoEvents()
                        Cpt = Cpt + 1
                    Loop
                    FileClose(Ofich1)

                    ' Nligne still holds the single RECETTEFC line, because the tiers loop reads
                    ' into NligneTiers instead. That line must split into at least 36 fields
                    ' (index 35), or the outer handler reports an error.
                    dsp = Split(Nligne, "|")

                    ' Fields 0 to 2 give the year, the invoice type and the invoice date. The type
                    ' goes through CInt, so non-numeric text throws into the handler below.
                    ' Version and sequence number are fixed at 2 and 1.
                    aAller.PES_Facture.Annee.V = dsp(0) 'Exercice 
                    aAller.PES_Facture.TypeFact.V = CInt(dsp(1))    ' type de facture 
                    aAller.PES_Facture.Date = ToBase_Date(dsp(2))    '  date de la facture 
                    aAller.PES_Facture.IdVer.V = "2"
                    aAller.PES_Facture.NumSequence.V = "1"

                    'Tiers emetteur categorie et type 
                    Dim tcatTier As TCatTiers = New TCatTiers


                    ' Category codes 1, 20-29, 50, 60-65 and 70-74 map to the matching enum
                    ' member. Any other number leaves tcatTier as a new TCatTiers holds it, and
                    ' non-numeric text throws on the first CInt.
                    If CInt(dsp(3)) = 1 Then tcatTier.V = TCatTiersV.Item01
                    If CInt(dsp(3)) = 20 Then tcatTier.V = TCatTiersV.Item20
                    If CInt(dsp(3)) = 21 Then tcatTier.V = TCatTiersV.Item21
                    If CInt(dsp(3)) = 22 Then tcatTier.V = TCatTiersV.Item22
                    If CInt(dsp(3)) = 23 Then tcatTier.V = TCatTiersV.Item23
                    If CInt(dsp(3)) = 24 Then tcatTier.V = TCatTiersV.Item24
                    If CInt(dsp(3)) = 25 Then tcatTier.V = TCatTiersV.Item25
                    If CInt(dsp(3)) = 26 Then tcatTier.V = TCatTiersV.Item26
                    If CInt(dsp(3)) = 27 Then tcatTier.V = TCatTiersV.Item27
                    If CInt(dsp(3)) = 28 Then tcatTier.V = TCatTiersV.Item28
                    If CInt(dsp(3)) = 29 Then tcatTier.V = TCatTiersV.Item29
                    If CInt(dsp(3)) = 50 Then tcatTier.V = TCatTiersV.Item50
                    If CInt(dsp(3)) = 60 Then tcatTier.V = TCatTiersV.Item60
                    If CInt(dsp(3)) = 61 Then tcatTier.V = TCatTiersV.Item61
                    If CInt(dsp(3)) = 62 Then tcatTier.V = TCatTiersV.Item62
                    If CInt(dsp(3)) = 63 Then tcatTier.V = TCatTiersV.Item63
                    If CInt(dsp(3)) = 64 Then tcatTier.V = TCatTiersV.Item64
                    If CInt(dsp(3)) = 65 Then tcatTier.V = TCatTiersV.Item65
                    If CInt(dsp(3)) = 70 Then tcatTier.V = TCatTiersV.Item70
                    If CInt(dsp(3)) = 71 Then tcatTier.V = TCatTiersV.Item71
                    If CInt(dsp(3)) = 72 Then tcatTier.V = TCatTiersV.Item72
                    If CInt(dsp(3)) = 73 Then tcatTier.V = TCatTiersV.Item73
                    If CInt(dsp(3)) = 74 Then tcatTier.V = TCatTiersV.Item74
                    aAller.PES_Facture.Emetteur.InfoTiers.CatTiers.V = tcatTier.V


                    ' Field 5 is the emitter name and field 6 an optional first name, tested
                    ' without trimming. Field 9 is the identifier, while its nature, legal nature
                    ' and tiers type below are fixed rather than read from the line.
                    aAller.PES_Facture.Emetteur.InfoTiers.Nom.V = dsp(5)
                    If dsp(6) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoTiers.Prenom = New Base_Texte38
                        aAller.PES_Facture.Emetteur.InfoTiers.Prenom.V = dsp(6)
                    End If

                    aAller.PES_Facture.Emetteur.InfoTiers.IdTiers.V = dsp(9)
                    aAller.PES_Facture.Emetteur.InfoTiers.NatIdTiers.V = TNatIdTiersV.Item01
                    aAller.PES_Facture.Emetteur.InfoTiers.NatJur.V = TNatJurV.Item02
                    aAller.PES_Facture.Emetteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item01
                    'adresse emetteur
                    If Trim(dsp(14)) <> "" Then
                        aAller.PES_Facture.Emetteur.Adresse.Adr1 = New Base_Texte38
                        aAller.PES_Facture.Emetteur.Adresse.Adr1.V = Trim(dsp(14))
                    End If
                    If Trim(dsp(15)) <> "" Then
                        aAller.PES_Facture.Emetteur.Adresse.Adr2 = New Base_Texte38
                        aAller.PES_Facture.Emetteur.Adresse.Adr2.V = Trim(dsp(15))
                    End If
                    If Trim(dsp(16)) <> "" Then
                        aAller.PES_Facture.Emetteur.Adresse.Adr3 = New Base_Texte38
                        aAller.PES_Facture.Emetteur.Adresse.Adr3.V = Trim(dsp(16))
                    End If
                    If Trim(dsp(19)) <> "" Then
                        aAller.PES_Facture.Emetteur.Adresse.CP = New Base_Texte5
                        aAller.PES_Facture.Emetteur.Adresse.CP.V = Trim(dsp(19))
                    End If
                    If Trim(dsp(21)) <> "" Then
                        aAller.PES_Facture.Emetteur.Adresse.Ville = New Base_Texte38
                        aAller.PES_Facture.Emetteur.Adresse.Ville.V = Trim(dsp(21))
                    End If
                    aAller.PES_Facture.Emetteur.Adresse.CodPays = New Base_Num3
                    aAller.PES_Facture.Emetteur.Adresse.CodRes = New Base_Booleen
                    aAller.PES_Facture.Emetteur.Adresse.TypAdr = New TTypAdr
                    aAller.PES_Facture.Emetteur.Adresse.CodPays.V = dsp(17)
                    ' CodRes takes CInt of field 18, so that field must be numeric, or the handler
                    ' below reports the error.
                    aAller.PES_Facture.Emetteur.Adresse.CodRes.V = CInt(dsp(18))

                    ' The address type is matched on the raw, untrimmed text. Only exactly 0, 1 or
                    ' 2 selects a member; anything else, including a padded value, leaves TypAdr
                    ' as constructed.
                    Select Case dsp(20)
                        Case "0"
                            aAller.PES_Facture.Emetteur.Adresse.TypAdr.V = TTypAdrV.Item00
                        Case "1"
                            aAller.PES_Facture.Emetteur.Adresse.TypAdr.V = TTypAdrV.Item01
                        Case "2"
                            aAller.PES_Facture.Emetteur.Adresse.TypAdr.V = TTypAdrV.Item02
                    End Select

                    ' The optional contact fields 27 to 32 are compared without trimming, so a
                    ' field holding only spaces still creates its element.
                    If dsp(27) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.NumTel = New Base_Texte20
                        aAller.PES_Facture.Emetteur.InfoSuppl.NumTel.V = dsp(27)
                    End If
                    If dsp(28) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.HorairesOuv = New Base_Texte38
                        aAller.PES_Facture.Emetteur.InfoSuppl.HorairesOuv.V = dsp(28)
                    End If
                    If dsp(29) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.CodeTipi = New Base_Num7_Light
                        aAller.PES_Facture.Emetteur.InfoSuppl.CodeTipi.V = dsp(29)
                    End If

                    If dsp(30) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.AdrTipi = New Base_Texte200
                        aAller.PES_Facture.Emetteur.InfoSuppl.AdrTipi.V = dsp(30)
                    End If

                    If dsp(31) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.RefBdf = New Base_Alphanum13
                        aAller.PES_Facture.Emetteur.InfoSuppl.RefBdf.V = dsp(31)
                    End If
                    If dsp(32) <> "" Then
                        aAller.PES_Facture.Emetteur.InfoSuppl.InfoCode2D = New Base_Texte64
                        aAller.PES_Facture.Emetteur.InfoSuppl.InfoCode2D.V = dsp(32)
                    End If

                    ' Fields 33 to 35 fill the signatory's name, first name and role without any
                    ' blank check.
                    aAller.PES_Facture.Emetteur.Signataire.Personne.Nom.V = dsp(33)
                    aAller.PES_Facture.Emetteur.Signataire.Personne.Prenom.V = dsp(34)
                    aAller.PES_Facture.Emetteur.Signataire.Role.V = dsp(35)

                    ' Cpt is reset so the same counter now indexes FactureIndiv.
                    Cpt = 0

                    'Recuperation du fichier recettefcind 

                    Dim Ofich2a As Integer = FreeFile()

                    ' RECETTEFCIND holds one individual invoice per line and is read like the
                    ' tiers loop. ToFactureIndiv opens RECETTEFCINDLG while this handle is still
                    ' open; FreeFile there returns a different number because this one is in use.
                    FileOpen(Ofich2a, fill & "RECETTEFCIND", OpenMode.Input)
                    Try
                        NligneInd = LineInput(Ofich2a)
                    Catch
                        NligneInd = ""
                    End Try
                    Do While Trim(NligneInd) <> ""
                        If Cpt = 0 Then
                            ReDim aAller.PES_Facture.FactureIndiv(Cpt)
                        Else
                            ReDim Preserve aAller.PES_Facture.FactureIndiv(Cpt)
                        End If

                        ligne = Split(NligneInd, "|")
                        ' Fields 0 to 46 are passed by position, so each line needs at least 47
                        ' fields, and a shorter line throws into the handler below. Every call
                        ' rereads the whole of RECETTEFCINDLG and pauses one second per detail
                        ' line read. For example, 3 invoices over a 10-line detail file cost at
                        ' least 30 seconds of pauses, plus 3 more here.
                        aAller.PES_Facture.FactureIndiv(Cpt) = ToFactureIndiv(ligne(0), ligne(1), ligne(2), ligne(3), ligne(4), ligne(5), ligne(6), ligne(7), ligne(8), ligne(9), ligne(10), ligne(11), ligne(12), ligne(13), ligne(14), ligne(15), ligne(16), ligne(17), ligne(18), ligne(19), ligne(20), ligne(21), ligne(22), ligne(23), ligne(24), ligne(25), ligne(26), ligne(27), ligne(28), ligne(29), ligne(30), ligne(31), ligne(32), ligne(33), ligne(34), ligne(35), ligne(37), ligne(36), ligne(38), ligne(39), ligne(40), ligne(41), ligne(42), ligne(43), ligne(44), ligne(45), ligne(46))
                        Try
                            NligneInd = LineInput(Ofich2a)
                        Catch
                            NligneInd = ""
                        End Try
                        Contenu.Text = NligneInd
                        Me.Refresh()
                        Threading.Thread.Sleep(1000)
                        Application.DoEvents()
                        Cpt = Cpt + 1
                    Loop
                    FileClose(Ofich2a)

                End If
            Catch ex As Exception
                ' A line that cannot be read stops the run: nothing is written, signed or sent.
                FileClose()
                ' The bare FileClose just above releases every handle opened with FileOpen,
                ' whichever one was open when the error occurred. The exception text is then
                ' shown.
                MessageBox.Show("Erreur lecture des fichiers de factures :" & vbCrLf & ex.Message, "Hélios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try


            ' The object is serialized to C:\Helios\ASAP.xml before any signing decision, so that
            ' file exists even when signing is skipped. This call sits outside any Try.
            ModUtile.SerializeObjectUtf8AndReplace("C:\Helios\" & Typrec & ".xml", aAller)
            ' Signing runs only when compression is VRAI and a non-blank certificate key was
            ' given. Otherwise the method ends, leaving the unsigned file in C:\Helios, and
            ' nothing is moved to SendTo.
            If Compress = "VRAI" And Not Trim(key) = "" Then
                'Effectuer la signature avant la compression 

                Try
                    Contenu.Text = "SIGNATURE DU DOCUMENT"
                    Me.Refresh()
                    Application.DoEvents()

                    ' SignXmlFile writes a signed copy to SigneASAP.xml using the key. Only a True
                    ' result leads on to verification.
                    If Signature.SignXmlFile("C:\Helios\" & Typrec & ".xml", "C:\Helios\Signe" & Typrec & ".xml", key) = True Then
                        Contenu.Text = "VERIFICATION DE LA SIGNATURE"
                        ' Me.Show and Activate bring this form forward so each status text is
                        ' visible during the one-second pause that follows.
                        Me.Show()
                        Activate()
                        Me.Refresh()
                        Threading.Thread.Sleep(1000)
                        Application.DoEvents()

                        ' The signed file is verified again from disk before the move, so a file
                        ' that fails verification is never moved to SendTo. On failure it is
                        ' deleted.
                        If Signature.VerifyXmlFile("C:\Helios\Signe" & Typrec & ".xml", key) = True Then
                            Contenu.Text = "DOCUMENT SIGNE VALIDE"
                            Me.Show()
                            Activate()
                            Me.Refresh()
                            Threading.Thread.Sleep(1000)
                            Application.DoEvents()

                            ' SendTo is concatenated directly, so it must end with a path
                            ' separator. If the destination already exists, File.Move throws an
                            ' IOException, which is reported below; the earlier file is kept.
                            System.IO.File.Move("C:\Helios\Signe" & Typrec & ".xml", SendTo & Typrec & ".xml")
                            Me.Refresh()
                            Threading.Thread.Sleep(1000)
                            Application.DoEvents()
                            MessageBox.Show("Le fichier est mémorisé sur :" & vbCrLf & SendTo & Typrec, "Hélios", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("Erreur lors de la verification de la signature du document XML ", "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            System.IO.File.Delete("C:\Helios\Signe" & Typrec & ".xml")
                        End If
                    Else
                        MessageBox.Show("Erreur lors de la signature du document XML ou la clé n'est pas connectée", "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Catch ex As System.Security.Cryptography.CryptographicException
                    MessageBox.Show("Erreur lors de la signature du document XML ou la clé n'est pas connectée", "Erreur signature", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As IOException
                    MessageBox.Show("Erreur lors de l'envoi du document XML :" & vbCrLf & ex.Message, "Hélios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' The unsigned ASAP.xml is removed after any signing attempt, whatever its
                ' outcome, and errors from the delete are ignored. When signing is skipped, this
                ' block is not reached and the file stays.
                Try
                    System.IO.File.Delete("C:\Helios\" & Typrec & ".xml")
                Catch
                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Parses aDate with CDate, which follows the current culture, and wraps the result in a new
    ''' Base_Date. An empty or unparseable string throws InvalidCastException to the caller. In
    ''' Trfrecette's invoice block, that exception ends the run through the handler.
    ''' </summary>
    Public Function ToBase_Date(ByVal aDate As String) As Base_Date

        ToBase_Date = New Base_Date
        ToBase_Date.V = CDate(aDate)

    End Function
    ''' <summary>
    ''' Builds a bordereau block from string fields. The amounts go through CDec, and the ids and
    ''' piece count are assigned as given. The TVA amount is created only when it is non-zero:
    ''' BMtBordTVA "0" leaves MtBordTVA unset, while an empty string throws in CDbl.
    ''' </summary>
    Public Function ToBordereau(ByVal BExer As String, _
        ByVal BIdBord As String, _
        ByVal BDteBordEm As String, _
        ByVal BTypBord As TTypBordV, _
        ByVal BNbrPce As String, _
        ByVal BMtBordHT As String, _
        ByVal BMtBordTVA As String, _
        ByVal BMtCumulAnnuel As String) As TBordereau
        'TBordereau,BlocBordereau
        ToBordereau = New TBordereau
        ToBordereau.BlocBordereau = New TBlocBordereau
        'Exer Annee
        ToBordereau.BlocBordereau.Exer = New Base_Annee
        'Num 7
        ToBordereau.BlocBordereau.IdBord = New Base_Num7
        'typbord
        ToBordereau.BlocBordereau.TypBord = New TTypBord
        'num 5
        ToBordereau.BlocBordereau.NbrPce = New Base_Num5
        'montant
        ToBordereau.BlocBordereau.MtCumulAnnuel = New Base_Montant
        'montant
        ToBordereau.BlocBordereau.MtBordHt = New Base_Montant


        ToBordereau.BlocBordereau.Exer.V = BExer
        ToBordereau.BlocBordereau.IdBord.V = BIdBord
        ToBordereau.BlocBordereau.DteBordEm = ToBase_Date(BDteBordEm)
        ToBordereau.BlocBordereau.TypBord.V = BTypBord
        ToBordereau.BlocBordereau.NbrPce.V = BNbrPce
        ToBordereau.BlocBordereau.MtCumulAnnuel.V = CDec(BMtCumulAnnuel)
        ToBordereau.BlocBordereau.MtBordHt.V = CDec(BMtBordHT)
        If CDbl(BMtBordTVA) <> 0 Then
            ToBordereau.BlocBordereau.MtBordTVA = New Base_Montant
            ToBordereau.BlocBordereau.MtBordTVA.V = CDec(BMtBordTVA)
        End If
        Return (ToBordereau)

    End Function
    ''' <summary>
    ''' Creates a piece block. The id is trimmed, and type and nature are enum members already
    ''' chosen by the caller. IdRol is added only for a non-blank role id, and the object text is
    ''' set even when empty.
    ''' </summary>
    Public Function ToBlocPiece(ByVal IIdPce As String, _
                                ByVal ITypPce As TTypPceV, _
                                ByVal INatPce As TNatPceV, _
                                ByVal IidRol As String, _
                                ByVal Iobj As String) As TBlocPiece

        ToBlocPiece = New TBlocPiece
        ToBlocPiece.IdPce = New Base_Num13
        ToBlocPiece.TypPce = New TTypPce
        ToBlocPiece.NatPce = New TNatPce
        ToBlocPiece.IdPce.V = Trim(IIdPce)
        ToBlocPiece.TypPce.V = ITypPce
        ToBlocPiece.NatPce.V = INatPce
        If Trim(IidRol) <> "" Then
            ToBlocPiece.IdRol = New Base_Num7
            ToBlocPiece.IdRol.V = IidRol
        End If
        ToBlocPiece.ObjPce = New Base_Texte160
        ToBlocPiece.ObjPce.V = Iobj

        Return (ToBlocPiece)

    End Function
    ''' <summary>
    ''' Maps the support code by exact text: only 01, 02 or 03 set Support, and any other value
    ''' leaves it as constructed. NomPJ is omitted for a blank name.
    ''' </summary>
    Public Function ToRefPj(ByVal ISupport As String, _
                            ByVal IIDUnique As String, _
                            ByVal INomPJ As String) As TPJReference


        ToRefPj = New TPJReference
        ToRefPj.Support = New TPJReferenceSupport
        ToRefPj.IdUnique = New Base_Alphanum50
        If ISupport = "01" Then ToRefPj.Support.V = TPJReferenceSupportV.Item01
        If ISupport = "02" Then ToRefPj.Support.V = TPJReferenceSupportV.Item02
        If ISupport = "03" Then ToRefPj.Support.V = TPJReferenceSupportV.Item03
        ToRefPj.IdUnique.V = IIDUnique
        If Trim(INomPJ) <> "" Then
            ToRefPj.NomPJ = New Base_Texte100
            ToRefPj.NomPJ.V = INomPJ
        End If

        Return (ToRefPj)

    End Function
    ''' <summary>
    ''' Builds one piece line. Fonction and Operation are skipped when their text is blank, and
    ''' TxTva and MtTVA are skipped when their value is zero. So a rate of "0" yields no rate
    ''' element, while an empty rate string throws in CDbl.
    ''' </summary>
    Public Function ToInfoLignePce(ByVal LIdLigne As String, _
                                    ByVal LCodProdLoc As String, _
                                    ByVal LNature As String, _
                                    ByVal LFonction As String, _
                                    ByVal LOperation As String, _
                                    ByVal LCptAna As String, _
                                    ByVal LTxTva As String, _
                                    ByVal LMajo As Boolean, _
                                    ByVal LTVAIntraCom As Boolean, _
                                    ByVal LMtHt As String, _
                                    ByVal LMtTVA As String) As TInfoLignePiece
        ToInfoLignePce = New TInfoLignePiece
        ToInfoLignePce.IdLigne = New Base_Num6
        ToInfoLignePce.CodProdLoc = New Base_Alphanum4
        ToInfoLignePce.Nature = New Base_Num12
        ToInfoLignePce.IdLigne.V = LIdLigne
        ToInfoLignePce.CodProdLoc.V = LCodProdLoc
        ToInfoLignePce.Nature.V = LNature

        If Trim(LFonction) <> "" Then
            ToInfoLignePce.Fonction = New Base_Num10
            ToInfoLignePce.Fonction.V = LFonction
        End If

        If Trim(LOperation) <> "" Then
            ToInfoLignePce.Operation = New Base_Num10
            ToInfoLignePce.Operation.V = LOperation
        End If

        If CDbl(LTxTva) <> 0 Then
            ToInfoLignePce.TxTva = New Base_Taux
            ToInfoLignePce.TxTva.V = CDec(LTxTva)
        End If

        ToInfoLignePce.Majo = New Base_Booleen
        ' Booleans become 0 or 1 by negating CInt. CInt(True) is -1 in Visual Basic, so True gives
        ' 1 and False gives 0.
        ToInfoLignePce.Majo.V = -CInt(LMajo)

        ToInfoLignePce.TvaIntraCom = New Base_Booleen
        ToInfoLignePce.TvaIntraCom.V = -CInt(LTVAIntraCom)

        ToInfoLignePce.MtHT = New Base_Montant
        ToInfoLignePce.MtHT.V = CDec(LMtHt)
        If CDbl(LMtTVA) <> 0 Then
            ToInfoLignePce.MtTVA = New Base_Montant
            ToInfoLignePce.MtTVA.V = CDec(LMtTVA)
        End If
        Return (ToInfoLignePce)

    End Function
    ''' <summary>
    ''' Nature codes 01-02 and period codes 01-06 are matched as exact strings; others leave NatPrel
    ''' or PerPrel as constructed. The date goes through ToBase_Date and the amount through CDec, so
    ''' both must parse.
    ''' </summary>
    Public Function ToInfoPrelevement(ByVal LNatPrel As String, _
                                        ByVal LPerPrel As String, _
                                        ByVal LDtePrel As String, _
                                        ByVal TMtPrel As String) As TInfoPrelevement
        ToInfoPrelevement = New TInfoPrelevement
        ToInfoPrelevement.NatPrel = New TNatPrel
        ToInfoPrelevement.PerPrel = New TPerPrel
        ToInfoPrelevement.MtPrel = New Base_MontantPositifStrict
        If LNatPrel = "01" Then ToInfoPrelevement.NatPrel.V = TNatPrelV.Item01
        If LNatPrel = "02" Then ToInfoPrelevement.NatPrel.V = TNatPrelV.Item02

        If LPerPrel = "01" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item01
        If LPerPrel = "02" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item02
        If LPerPrel = "03" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item03
        If LPerPrel = "04" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item04
        If LPerPrel = "05" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item05
        If LPerPrel = "06" Then ToInfoPrelevement.PerPrel.V = TPerPrelV.Item06
        ToInfoPrelevement.DtePrel = ToBase_Date(LDtePrel)
        ToInfoPrelevement.MtPrel.V = CDec(TMtPrel)

        Return (ToInfoPrelevement)
    End Function
    ''' <summary>
    ''' Copies a link to an original piece. All four children are always created, and no field is
    ''' checked or trimmed.
    ''' </summary>
    Public Function ToRattachPiece(ByVal RNatPceOrig As TNatPceOrigV, _
                                    ByVal RPExerRat As String, _
                                    ByVal RPIdPceOrig As String, _
                                    ByVal RPIdLigneOrig As String) As TRattachPiece
        ToRattachPiece = New TRattachPiece
        ToRattachPiece.NatPceOrig = New TNatPceOrig
        ToRattachPiece.ExerRat = New Base_Annee
        ToRattachPiece.IdPceOrig = New Base_Num13
        ToRattachPiece.IdLigneOrig = New Base_Num6

        ToRattachPiece.NatPceOrig.V = RNatPceOrig
        ToRattachPiece.ExerRat.V = RPExerRat
        ToRattachPiece.IdPceOrig.V = RPIdPceOrig
        ToRattachPiece.IdLigneOrig.V = RPIdLigneOrig

        Return (ToRattachPiece)
    End Function
    ''' <summary>
    ''' Each identifier is optional and creates its element only when non-blank, so four blank
    ''' inputs give an empty TLiensIdent.
    ''' </summary>
    Public Function ToLiensIdent(ByVal LidMarche As String, _
                                ByVal LIdEmpruntOrdo As String, _
                                ByVal LIdActif As String, _
                                ByVal LIdRegie As String) As TLiensIdent
        ToLiensIdent = New TLiensIdent
        If Trim(LidMarche) <> "" Then
            ToLiensIdent.IdMarche = New Base_Texte30
            ToLiensIdent.IdMarche.V = LidMarche
        End If

        If Trim(LIdEmpruntOrdo) <> "" Then
            ToLiensIdent.IdEmpruntOrdo = New Base_Texte24
            ToLiensIdent.IdEmpruntOrdo.V = LIdEmpruntOrdo
        End If

        If Trim(LIdActif) <> "" Then
            ToLiensIdent.IdActif = New Base_Texte25
            ToLiensIdent.IdActif.V = LIdActif
        End If

        If Trim(LIdRegie) <> "" Then
            ToLiensIdent.IdRegie = New Base_Texte10
            ToLiensIdent.IdRegie.V = LIdRegie
        End If
        Return (ToLiensIdent)
    End Function
    ''' <summary>
    ''' IdTiers and its nature are set together, and only for a non-blank id. TypTiers is always
    ''' Item01, and reference, category and legal nature are always set.
    ''' </summary>
    Public Function ToInfoTiers(ByVal IIdTiers As String, _
                                ByVal INatIdTiers As TNatIdTiersV, _
                                ByVal IRefTiers As String, _
                                ByVal ICatTiers As TCatTiersV, _
                                ByVal INatJur As TNatJurV, _
                                ByVal ICivilité As String, _
                                ByVal INom As String, _
                                ByVal IComplNom As String) As TInfoTiersRecette

        ToInfoTiers = New TInfoTiersRecette
        If Trim(IIdTiers) <> "" Then
            ToInfoTiers.IdTiers = New Base_Texte15
            ' Strings.Left keeps at most 15 characters, so an 18-character id loses its last 3.
            ' The id is not trimmed first.
            ToInfoTiers.IdTiers.V = Strings.Left(IIdTiers, 15)
            ToInfoTiers.NatIdTiers = New TNatIdTiers
            ToInfoTiers.NatIdTiers.V = INatIdTiers
        End If
        ToInfoTiers.RefTiers = New Base_Texte30
        ToInfoTiers.RefTiers.V = Trim(IRefTiers)
        ToInfoTiers.CatTiers = New TCatTiers
        ToInfoTiers.CatTiers.V = ICatTiers
        ToInfoTiers.NatJur = New TNatJur
        ToInfoTiers.NatJur.V = INatJur
        ToInfoTiers.TypTiers = New TTypTiers
        ToInfoTiers.TypTiers.V = TTypTiersV.Item01

        If Trim(ICivilité) <> "" Then
            ToInfoTiers.Civilite = New Base_Texte10
            ToInfoTiers.Civilite.V = Trim(ICivilité)
        End If
        ToInfoTiers.Nom = New Base_Texte38
        ToInfoTiers.Nom.V = Trim(INom)

        ' The name complement is routed by civility. With a blank civility, X becomes ComplNom X;
        ' with a civility given, X becomes Prenom X. A blank complement creates neither.
        If Trim(IComplNom) <> "" And Trim(ICivilité) = "" Then
            ToInfoTiers.ComplNom = New Base_Texte38
            ToInfoTiers.ComplNom.V = Trim(IComplNom)
        ElseIf Trim(IComplNom) <> "" Then
            ToInfoTiers.Prenom = New Base_Texte38
            ToInfoTiers.Prenom.V = Trim(IComplNom)
        End If
        Return (ToInfoTiers)

    End Function
    ''' <summary>
    ''' Builds a full address. The address lines, postcode, city, country code and date are trimmed
    ''' and created only when non-blank, while the type and residence flag are always set.
    ''' </summary>
    Public Function ToAdresse(ByVal AtypAdr As TAdresseTypAdrV, _
                                ByVal AAdr1 As String, _
                                ByVal AAdr2 As String, _
                                ByVal AAdr3 As String, _
                                ByVal ACP As String, _
                                ByVal AVille As String, _
                                ByVal ACodRes As Boolean, _
                                ByVal ADteAdr As String, _
                                ByVal ACodePays As String) As TAdresse

        ToAdresse = New TAdresse
        ToAdresse.TypAdr = New TAdresseTypAdr
        ToAdresse.TypAdr.V = AtypAdr


        If Trim(AAdr1) <> "" Then
            ToAdresse.Adr1 = New Base_Texte38
            ToAdresse.Adr1.V = Trim(AAdr1)
        End If
        If Trim(AAdr2) <> "" Then
            ToAdresse.Adr2 = New Base_Texte38
            ToAdresse.Adr2.V = Trim(AAdr2)
        End If
        If Trim(AAdr3) <> "" Then
            ToAdresse.Adr3 = New Base_Texte38
            ToAdresse.Adr3.V = Trim(AAdr3)
        End If

        If Trim(ACP) <> "" Then
            ToAdresse.CP = New Base_Texte5
            ToAdresse.CP.V = Trim(ACP)
        End If

        If Trim(AVille) <> "" Then
            ToAdresse.Ville = New Base_Texte38
            ToAdresse.Ville.V = Trim(AVille)
        End If
        ToAdresse.CodRes = New Base_Booleen
        ' CodRes is 1 for True and 0 for False through the negated CInt, as in ToInfoLignePce.
        ToAdresse.CodRes.V = -CInt(ACodRes)

        If Trim(ACodePays) <> "" Then
            ToAdresse.CodPays = New Base_Num3
            ToAdresse.CodPays.V = Trim(ACodePays)
        End If
        If Trim(ADteAdr) <> "" Then


            ToAdresse.DteAdr = ToBase_Date(ADteAdr)

        End If
        Return (ToAdresse)
    End Function


    ''' <summary>
    ''' Builds an attachment element from a compressed file on disk. The MIME type comes from the
    ''' second dot-separated part of TNomPJGz and defaults to application/typ. For report.pdf, that
    ''' part is pdf, giving application/pdf. A name without a dot makes the index throw. No return
    ''' type is declared, so the element comes back as Object.
    ''' </summary>
    Public Function ToPJ(ByVal TContenu As String, _
                        ByVal TIdUnique As String, _
                        ByVal TNomPJ As String, _
                        ByVal TDescription As String, _
                        ByVal TNomPJGz As String, _
                        ByVal TTransfert As String)

        Dim sr As BinaryReader
        Dim fs As FileStream
        Dim PJ As TPES_PJsPJ = New TPES_PJsPJ
        PJ.Contenu = New TPES_PJContenu
        Dim fichier As TPES_PJContenuFichier = New TPES_PJContenuFichier
        fichier.MIMEType = "application/typ"
        Dim Ntexe() As String = Split(TNomPJGz, ".")
        If Ntexe(1) = "pdf" Or Ntexe(1) = "PDF" Then fichier.MIMEType = "application/pdf"
        If Ntexe(1) = "xls" Or Ntexe(1) = "XLS" Then fichier.MIMEType = "application/excel"
        If Ntexe(1) = "doc" Or Ntexe(1) = "docx" Then fichier.MIMEType = "application/msword"
        If Ntexe(1) = "DOC" Or Ntexe(1) = "DOCX" Then fichier.MIMEType = "application/msword"
        If Ntexe(1) = "rtf" Or Ntexe(1) = "RTF" Then fichier.MIMEType = "application/rtf"
        If Ntexe(1) = "xhl" Or Ntexe(1) = "XHL" Then fichier.MIMEType = "application/xhl"
        If Ntexe(1) = "jpe" Or Ntexe(1) = "jpeg" Or Ntexe(1) = "jpg" Then fichier.MIMEType = "application/jpeg"
        If Ntexe(1) = "JPE" Or Ntexe(1) = "JPEG" Or Ntexe(1) = "JPG" Then fichier.MIMEType = "application/jpeg"
        If Ntexe(1) = "html" Or Ntexe(1) = "HTML" Then fichier.MIMEType = "text/html"
        If Ntexe(1) = "txt" Or Ntexe(1) = "TXT" Then fichier.MIMEType = "text/plain"
        If Ntexe(1) = "xml" Or Ntexe(1) = "XML" Then fichier.MIMEType = "text/xml"
        'Ouverture du fichier compressé de la pièce jointe
        fs = New FileStream(startRct.ChemDoc & "titre\archives" & startRct.Exer & "\gz\" & TIdUnique & TNomPJGz & ".gz", _
        FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        ' The path is ChemDoc + titre\archives + Exer + \gz\ + id + name + .gz, with the first two
        ' parts taken from startRct. The file is opened read-only with ReadWrite sharing, and its
        ' full length is requested in one ReadBytes call.
        sr = New BinaryReader(fs)
        fichier.Value = sr.ReadBytes(CInt(fs.Length))
        Do While fs.Length <> fichier.Value.Length
            System.Threading.Thread.Sleep(10)
        Loop
        ' When TTransfert is O, the content is replaced by the empty array from ReadBytes(0), so
        ' the element carries no file bytes.
        If TTransfert = "O" Then fichier.Value = sr.ReadBytes(0)
        sr.Close()

        PJ.Contenu.Fichier = fichier
        PJ.IdUnique = New Base_Alphanum50
        PJ.NomPJ = New Base_Texte100
        PJ.TypePJ = New Base_Alphanum3
        PJ.Description = New Base_Texte250

        PJ.IdUnique.V = TIdUnique
        PJ.NomPJ.V = TNomPJGz
        ' TypePJ is 006 for a file named ASAP.XML in any letter case, and 002 for every other
        ' name.
        If UCase(TNomPJGz) = "ASAP.XML" Then
            PJ.TypePJ.V = "006"
        Else
            PJ.TypePJ.V = "002"
        End If
        PJ.Description.V = TDescription


        Return (PJ)

    End Function

    ''' <summary>
    ''' Builds one invoice detail line, dated from TLDateDebut. Product code, nature code, rate and
    ''' comment are created only for non-empty text, compared without trimming. Quantity, unit
    ''' price, discount, HT, TVA rate, TVA and TTC all go through CDec and must parse.
    ''' </summary>
    Public Function ToLigneFacture(ByVal TLNumFacture As String, _
                        ByVal TLDateDebut As String, _
                        ByVal TLDateFin As String, _
                        ByVal TLCodeProduit As String, _
                        ByVal TLCodeNature As String, _
                        ByVal TLLibelle As String, _
                        ByVal TLquantite As String, _
                        ByVal TLMtunitaire As String, _
                        ByVal TLMtRemise As String, _
                        ByVal TLTaux As String, _
                        ByVal TLMtHT As String, _
                        ByVal TLTauxTVA As String, _
                        ByVal TLMtTVA As String, _
                        ByVal TLMtTTC As String, _
                        ByVal TLOrdre As String, _
                        ByVal TLOrdreEdition As String, _
                                ByVal TLCommentaire As String) As TLigneFacture

        ToLigneFacture = New TLigneFacture

        ToLigneFacture.Libelle = New Base_Texte200
        ToLigneFacture.Quantite = New Base_Montant
        ToLigneFacture.MtUnitaire = New Base_Montant
        ToLigneFacture.MtRemise = New Base_Montant
        ToLigneFacture.MtHT = New Base_Montant_Light
        ToLigneFacture.TauxTVA = New Base_Taux_Light
        ToLigneFacture.MtTVA = New Base_Montant_Light
        ToLigneFacture.MtTTC = New Base_Montant
        ToLigneFacture.Ordre = New Base_Num3
        ToLigneFacture.OrdreEdition = New Base_Num3

        ToLigneFacture.Date = ToBase_Date(TLDateDebut)
        If TLCodeProduit <> "" Then
            ToLigneFacture.CodeProduit = New Base_Texte24
            ToLigneFacture.CodeProduit.V = TLCodeProduit
        End If
        If TLCodeNature <> "" Then
            ToLigneFacture.CodeNature = New Base_Texte24
            ToLigneFacture.CodeNature.V = TLCodeNature
        End If
        ToLigneFacture.Libelle.V = TLLibelle
        ToLigneFacture.Quantite.V = CDec(TLquantite)
        ToLigneFacture.MtUnitaire.V = CDec(TLMtunitaire)
        ToLigneFacture.MtRemise.V = CDec(TLMtRemise)
        If TLTaux <> "" Then
            ToLigneFacture.Taux = New Base_Taux
            ToLigneFacture.Taux.V = CDec(TLTaux)
        End If
        ToLigneFacture.MtHT.V = CDec(TLMtHT)
        ToLigneFacture.TauxTVA.V = CDec(TLTauxTVA)
        ToLigneFacture.MtTVA.V = CDec(TLMtTVA)
        ToLigneFacture.MtTTC.V = CDec(TLMtTTC)
        ToLigneFacture.Ordre.V = TLOrdre
        ToLigneFacture.OrdreEdition.V = TLOrdreEdition
        If TLCommentaire <> "" Then
            ToLigneFacture.Commentaire = New Base_Texte100
            ToLigneFacture.Commentaire.V = TLCommentaire
        End If
        Return (ToLigneFacture)
    End Function
    ''' <summary>
    ''' Builds one individual invoice from 47 positional fields, then collects its detail lines from
    ''' RECETTEFCINDLG. Mandatory elements are allocated first. Optional groups (civility, first
    ''' name, extra contact, bank account, title reference, two-line slip) appear only when their
    ''' inputs are given. Fields converted with CInt, CDec or CDate throw on bad text back to the
    ''' caller.
    ''' </summary>
    Public Function ToFactureIndiv(ByVal TNumeroFacture As String, _
                            ByVal TDateEmission As String, _
                            ByVal TDateReglement As String, _
                            ByVal TModalitesReglement As String, _
                            ByVal TModalitesContestation As String, _
                            ByVal TModeRecouvrement As String, _
                            ByVal TTexteGenerateur As String, _
                            ByVal TConditionsGen As String, _
                            ByVal TDebAdr1 As String, _
                            ByVal TDebAdr2 As String, _
                            ByVal TDebAdr3 As String, _
                            ByVal TDebCodPays As String, _
                            ByVal TDebCodRes As String, _
                            ByVal TDebCP As String, _
                            ByVal TDebTypAdr As String, _
                            ByVal TDebVille As String, _
                            ByVal TInfoTIdTiers As String, _
                            ByVal TInfoTNatIdTiers As String, _
                            ByVal TInfoTDteIdTiers As String, _
                            ByVal TInfoTRefTiers As String, _
                            ByVal TInfoTCatTiers As String, _
                            ByVal TInfoTNatJur As String, _
                            ByVal TInfoTTypTiers As String, _
                            ByVal TInfoTCivilite As String, _
                            ByVal TInfoTNom As String, _
                            ByVal TInfoTComplNom As String, _
                            ByVal TInfoTPrenom As String, _
                            ByVal TInfoSTNumTel2 As String, _
                            ByVal TInfoSTHorairesOuv2 As String, _
                            ByVal TDebCptBIC As String, _
                            ByVal TDebCptIBAN As String, _
                            ByVal TDebCptTitCpte As String, _
                            ByVal TObjet As String, _
                            ByVal TDMtBaseHT As String, _
                            ByVal TDMtTVA As String, _
                            ByVal TDTauxTVA As String, _
                            ByVal TTOMtTotalTVA As String, _
                            ByVal TTOMtTotalHT As String, _
                            ByVal TTOMtTotalTTC As String, _
                            ByVal TExercice As String, _
                            ByVal TNumBordereau As String, _
                            ByVal TNumLigne As String, _
                            ByVal TNumTitre As String, _
                            ByVal TTalonLigne1 As String, _
                            ByVal TTalonLigne2 As String, _
                            ByVal TRepCodeBudget As String, _
                                ByVal TRepMt As String) As TFacturePESIndiv
        Dim Nligne As String
        Dim Numlig, Nofich As Integer
        Dim fill As String

        Dim ligne() As String
        Dim tcatTier As TCatTiers
        ToFactureIndiv = New TFacturePESIndiv
        fill = Environment.GetEnvironmentVariable("M14EXP")

        ToFactureIndiv.DateEmission = New Base_Date
        ToFactureIndiv.DateReglement = New Base_Date
        ToFactureIndiv.NumeroFacture = New Base_Texte50
        ToFactureIndiv.Debiteur = New TTiersFacture

        ToFactureIndiv.TotalAPayer = New TTotalAPayer
        ToFactureIndiv.ModalitesReglement = New Base_Texte250
        ToFactureIndiv.ModalitesContestation = New Base_Texte420
        ToFactureIndiv.ModeRecouvrement = New Base_Booleen
        ToFactureIndiv.Debiteur.Adresse = New TAdresseFacture

        ToFactureIndiv.Debiteur.Adresse.CodPays = New Base_Num3
        ToFactureIndiv.Debiteur.Adresse.CodRes = New Base_Booleen
        ToFactureIndiv.Debiteur.Adresse.CP = New Base_Texte5
        ToFactureIndiv.Debiteur.Adresse.Ville = New Base_Texte38
        ToFactureIndiv.Debiteur.Adresse.TypAdr = New TTypAdr
        ToFactureIndiv.Debiteur.InfoTiers = New TInfoTiersFacture

        ToFactureIndiv.Debiteur.InfoTiers.CatTiers = New TCatTiers
        ToFactureIndiv.Debiteur.InfoTiers.NatJur = New TNatJur

        ToFactureIndiv.Debiteur.InfoTiers.TypTiers = New TTypTiersFacture

        ToFactureIndiv.Debiteur.InfoTiers.Nom = New Base_Texte38

        ToFactureIndiv.Objet = New Base_Texte160

        ToFactureIndiv.TotalAPayer.MtTotalHT = New Base_Montant
        ToFactureIndiv.TotalAPayer.MtTotalTVA = New Base_Montant_Light
        ToFactureIndiv.TotalAPayer.MtTotalTTC = New Base_Montant
        ' The Base_Date objects allocated above are replaced here by the ones ToBase_Date returns.
        ToFactureIndiv.DateEmission = ToBase_Date(TDateEmission)
        ToFactureIndiv.DateReglement = ToBase_Date(TDateReglement)
        ToFactureIndiv.NumeroFacture.V = TNumeroFacture
        ToFactureIndiv.ModalitesReglement.V = TModalitesReglement
        ToFactureIndiv.ModalitesContestation.V = TModalitesContestation
        ' ModeRecouvrement takes CInt of its field, so that field must be numeric. ConditionsGen
        ' falls back to the text Conditions générales when its field is empty.
        ToFactureIndiv.ModeRecouvrement.V = CInt(TModeRecouvrement)
        ToFactureIndiv.ConditionsGen = New Base_Texte250
        If TConditionsGen <> "" Then ToFactureIndiv.ConditionsGen.V = TConditionsGen Else ToFactureIndiv.ConditionsGen.V = "Conditions générales"
        If Trim(TDebAdr1) <> "" Then
            ToFactureIndiv.Debiteur.Adresse.Adr1 = New Base_Texte38
            ToFactureIndiv.Debiteur.Adresse.Adr1.V = Trim(TDebAdr1)
        End If
        If Trim(TDebAdr2) <> "" Then
            ToFactureIndiv.Debiteur.Adresse.Adr2 = New Base_Texte38
            ToFactureIndiv.Debiteur.Adresse.Adr2.V = Trim(TDebAdr2)
        End If
        If Trim(TDebAdr3) <> "" Then
            ToFactureIndiv.Debiteur.Adresse.Adr3 = New Base_Texte38
            ToFactureIndiv.Debiteur.Adresse.Adr3.V = Trim(TDebAdr3)
        End If
        ToFactureIndiv.Debiteur.Adresse.CodPays.V = TDebCodPays
        ' Debtor country, postcode and city are always set, even when blank, unlike the address
        ' lines. CodRes is converted with CInt, and TypAdr with CType to TTypAdrV.
        ToFactureIndiv.Debiteur.Adresse.CodRes.V = CInt(TDebCodRes)
        ToFactureIndiv.Debiteur.Adresse.CP.V = TDebCP
        ToFactureIndiv.Debiteur.Adresse.Ville.V = Trim(TDebVille)
        ToFactureIndiv.Debiteur.Adresse.TypAdr.V = CType(TDebTypAdr, TTypAdrV)
        If Trim(TInfoTIdTiers) <> "" Then
            ToFactureIndiv.Debiteur.InfoTiers.IdTiers = New Base_Alphanum18
            ToFactureIndiv.Debiteur.InfoTiers.IdTiers.V = TInfoTIdTiers
        End If
        tcatTier = New TCatTiers

        ' The listed debtor category codes select a member. Any other number shows a message and
        ' calls Application.Exit, which returns normally, so this method continues with tcatTier
        ' as constructed.
        Select Case CInt(TInfoTCatTiers)
            Case 1 : tcatTier.V = TCatTiersV.Item01
            Case 20 : tcatTier.V = TCatTiersV.Item20
            Case 21 : tcatTier.V = TCatTiersV.Item21
            Case 22 : tcatTier.V = TCatTiersV.Item22
            Case 23 : tcatTier.V = TCatTiersV.Item23
            Case 24 : tcatTier.V = TCatTiersV.Item24
            Case 25 : tcatTier.V = TCatTiersV.Item25
            Case 26 : tcatTier.V = TCatTiersV.Item26
            Case 27 : tcatTier.V = TCatTiersV.Item27
            Case 28 : tcatTier.V = TCatTiersV.Item28
            Case 29 : tcatTier.V = TCatTiersV.Item29
            Case 50 : tcatTier.V = TCatTiersV.Item50
            Case 60 : tcatTier.V = TCatTiersV.Item60
            Case 61 : tcatTier.V = TCatTiersV.Item61
            Case 62 : tcatTier.V = TCatTiersV.Item62
            Case 63 : tcatTier.V = TCatTiersV.Item63
            Case 64 : tcatTier.V = TCatTiersV.Item64
            Case 65 : tcatTier.V = TCatTiersV.Item65
            Case 70 : tcatTier.V = TCatTiersV.Item70
            Case 71 : tcatTier.V = TCatTiersV.Item71
            Case 72 : tcatTier.V = TCatTiersV.Item72
            Case 73 : tcatTier.V = TCatTiersV.Item73
            Case 74 : tcatTier.V = TCatTiersV.Item74
            Case Else
                MessageBox.Show("La catégorie du tiers comporte une erreur categorie :" & CInt(TInfoTCatTiers) & " non autorisée.")
                Application.Exit()
        End Select
        ToFactureIndiv.Debiteur.InfoTiers.CatTiers.V = tcatTier.V

        ToFactureIndiv.Debiteur.InfoTiers.NatJur.V = CType(TInfoTNatJur, TNatJurV)
        ' Tiers type codes 1-7, 10-15, 20-26 and 30 select a member. Any other number leaves
        ' TypTiers as constructed.
        If CInt(TInfoTTypTiers) = 1 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item01
        If CInt(TInfoTTypTiers) = 2 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item02
        If CInt(TInfoTTypTiers) = 3 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item03
        If CInt(TInfoTTypTiers) = 4 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item04
        If CInt(TInfoTTypTiers) = 5 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item05
        If CInt(TInfoTTypTiers) = 6 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item06
        If CInt(TInfoTTypTiers) = 7 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item07
        If CInt(TInfoTTypTiers) = 10 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item10
        If CInt(TInfoTTypTiers) = 11 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item11
        If CInt(TInfoTTypTiers) = 12 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item12
        If CInt(TInfoTTypTiers) = 13 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item13
        If CInt(TInfoTTypTiers) = 14 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item14
        If CInt(TInfoTTypTiers) = 15 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item15
        If CInt(TInfoTTypTiers) = 20 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item20
        If CInt(TInfoTTypTiers) = 21 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item21
        If CInt(TInfoTTypTiers) = 22 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item22
        If CInt(TInfoTTypTiers) = 23 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item23
        If CInt(TInfoTTypTiers) = 24 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item24
        If CInt(TInfoTTypTiers) = 25 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item25
        If CInt(TInfoTTypTiers) = 26 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item26
        If CInt(TInfoTTypTiers) = 30 Then ToFactureIndiv.Debiteur.InfoTiers.TypTiers.V = TTypTiersFactureV.Item30
        If Trim(TInfoTCivilite) <> "" Then
            ToFactureIndiv.Debiteur.InfoTiers.Civilite = New Base_Texte10
            ToFactureIndiv.Debiteur.InfoTiers.Civilite.V = TInfoTCivilite
        End If
        ToFactureIndiv.Debiteur.InfoTiers.Nom.V = TInfoTNom

        If TInfoTPrenom <> "" Then
            ToFactureIndiv.Debiteur.InfoTiers.Prenom = New Base_Texte38
            ToFactureIndiv.Debiteur.InfoTiers.Prenom.V = TInfoTPrenom
        End If
        ' The extra contact group needs both the phone number and the opening hours; one without
        ' the other is dropped.
        If TInfoSTNumTel2 <> "" And TInfoSTHorairesOuv2 <> "" Then
            ToFactureIndiv.Debiteur.InfoSupplTiers = New TInfoSupplTiersFacture
            ToFactureIndiv.Debiteur.InfoSupplTiers.HorairesOuv2 = New Base_Texte38
            ToFactureIndiv.Debiteur.InfoSupplTiers.HorairesOuv2.V = TInfoSTHorairesOuv2
            ToFactureIndiv.Debiteur.InfoSupplTiers.NumTel2 = New Base_Texte20
            ToFactureIndiv.Debiteur.InfoSupplTiers.NumTel2.V = TInfoSTNumTel2
        End If


        ' The bank account is added only when BIC, IBAN and account holder are all non-empty.
        If TDebCptBIC <> "" And TDebCptIBAN <> "" And TDebCptTitCpte <> "" Then


            ToFactureIndiv.Debiteur.CpteBancaire = New TBancaireFacture
            ToFactureIndiv.Debiteur.CpteBancaire.BIC = New Base_Texte11BIC
            ToFactureIndiv.Debiteur.CpteBancaire.IBAN = New Base_Texte34IBAN
            ToFactureIndiv.Debiteur.CpteBancaire.TitCpte = New Base_Texte32
            ToFactureIndiv.Debiteur.CpteBancaire.BIC.V = TDebCptBIC
            ToFactureIndiv.Debiteur.CpteBancaire.IBAN.V = TDebCptIBAN
            ToFactureIndiv.Debiteur.CpteBancaire.TitCpte.V = TDebCptTitCpte
        End If
        ToFactureIndiv.Objet.V = TObjet

        'lecture du fichier recette ligne 
        Numlig = 0
        ' The detail file is reopened from the start for every invoice, and only lines whose field
        ' 0 equals this invoice number are kept, in file order. A matching line needs at least 17
        ' fields, because fields 0 to 16 are passed to ToLigneFacture.
        Nofich = FreeFile()

        FileOpen(Nofich, fill & "RECETTEFCINDLG", OpenMode.Input)
        Try
            Nligne = LineInput(Nofich)
        Catch
            Nligne = ""
        End Try
        Do While Trim(Nligne) <> ""
            If Numlig = 0 Then
                ReDim ToFactureIndiv.LigneFacture(Numlig)
            Else
                ReDim Preserve ToFactureIndiv.LigneFacture(Numlig)
            End If

            ligne = Split(Nligne, "|")
            If TNumeroFacture = ligne(0) Then
                ToFactureIndiv.LigneFacture(Numlig) = ToLigneFacture(ligne(0), ligne(1), ligne(2), ligne(3), ligne(4), ligne(5), ligne(6), ligne(7), ligne(8), ligne(9), ligne(10), ligne(11), ligne(12), ligne(13), ligne(14), ligne(15), ligne(16))

                ' Numlig counts only the matching lines and sets the array bound for the next
                ' match. The one-second pause below runs for every line read, whether it matches
                ' or not.
                Numlig = Numlig + 1
            End If

            Try
                Nligne = LineInput(Nofich)
            Catch
                Nligne = ""
            End Try
            Contenu.Text = Nligne
            Me.Refresh()
            Threading.Thread.Sleep(1000)
            Application.DoEvents()
        Loop

        FileClose(Nofich)
        ' Bloc Total de la facture 
        ToFactureIndiv.TotalAPayer.MtTotalHT.V = CDec(TTOMtTotalHT)
        ToFactureIndiv.TotalAPayer.MtTotalTVA.V = CDec(TTOMtTotalTVA)
        ToFactureIndiv.TotalAPayer.MtTotalTTC.V = CDec(TTOMtTotalTTC)

        ' The title reference needs both the year and the bordereau number. NumTitre is then
        ' always set, and NumLigne only when it is given.
        If TExercice <> "" And TNumBordereau <> "" Then
            ToFactureIndiv.RefTitre = New TRefTitre
            ToFactureIndiv.RefTitre.Exercice = New Base_Annee
            ToFactureIndiv.RefTitre.NumBordereau = New Base_Num7
            ToFactureIndiv.RefTitre.NumTitre = New Base_Num13
            ToFactureIndiv.RefTitre.Exercice.V = TExercice
            ToFactureIndiv.RefTitre.NumBordereau.V = TNumBordereau
            ToFactureIndiv.RefTitre.NumTitre.V = TNumTitre
            If TNumLigne <> "" Then
                ToFactureIndiv.RefTitre.NumLigne = New Base_Num6
                ToFactureIndiv.RefTitre.NumLigne.V = TNumLigne
            End If
        End If
        ' The two-line optical slip is added only when both of its lines are non-empty.
        If TTalonLigne1 <> "" And TTalonLigne2 <> "" Then
            ToFactureIndiv.TalonOptique2Lignes = New TTalonOptique2Lignes
            ToFactureIndiv.TalonOptique2Lignes.Ligne1 = New Base_Num60TalonOptique
            ToFactureIndiv.TalonOptique2Lignes.Ligne2 = New Base_Num60TalonOptique
            ToFactureIndiv.TalonOptique2Lignes.Ligne1.V = TTalonLigne1
            ToFactureIndiv.TalonOptique2Lignes.Ligne2.V = TTalonLigne2
        End If


    End Function
    ''' <summary>
    ''' Builds one tiers entry from the 24 fields of a RECETTEFCTI line. The category is converted
    ''' from text with CType to TCatTiersV. Legal-nature codes 0-11 and type codes 1-7, 10-15, 20-26
    ''' and 30 select members; other numbers leave them as constructed. Non-numeric codes make the
    ''' conversions throw.
    ''' </summary>
    Public Function ToTier(ByVal TCatTiers As String, _
                            ByVal TCivilite As String, _
                            ByVal TNom As String, _
                            ByVal TPrenom As String, _
                            ByVal TComplNom As String, _
                            ByVal TDteIdTiers As String, _
                            ByVal TIdTiers As String, _
                            ByVal TNatIdTiers As String, _
                            ByVal TNatJur As String, _
                            ByVal TRefTiers As String, _
                            ByVal TTypTiers As String, _
                            ByVal TAdr1 As String, _
                            ByVal TAdr2 As String, _
                            ByVal TAdr3 As String, _
                            ByVal TCodPays As String, _
                            ByVal TCodRes As String, _
                            ByVal TCP As String, _
                            ByVal TTypAdr As String, _
                            ByVal TVille As String, _
                            ByVal TBIC As String, _
                            ByVal TIBAN As String, _
                            ByVal TTitCpte As String, _
                            ByVal TNumTel2 As String, _
                            ByVal THorairesOuv2 As String) As TTiersFacture

        ToTier = New TTiersFacture

        ToTier.InfoTiers = New TInfoTiersFacture
        ToTier.InfoTiers.CatTiers = New TCatTiers

        ToTier.InfoTiers.NatJur = New TNatJur
        ToTier.InfoTiers.TypTiers = New TTypTiersFacture
        ToTier.InfoTiers.Nom = New Base_Texte38

        ToTier.Adresse = New TAdresseFacture
        ToTier.Adresse.Ville = New Base_Texte38
        ToTier.Adresse.CodPays = New Base_Num3
        ToTier.Adresse.CodRes = New Base_Booleen
        ToTier.Adresse.TypAdr = New TTypAdr

        ' A bank account is created whenever a BIC is present. IBAN and holder are copied even if
        ' they are empty.
        If TBIC <> "" Then
            ToTier.CpteBancaire = New TBancaireFacture
            ToTier.CpteBancaire.BIC = New Base_Texte11BIC
            ToTier.CpteBancaire.IBAN = New Base_Texte34IBAN
            ToTier.CpteBancaire.TitCpte = New Base_Texte32
            ToTier.CpteBancaire.BIC.V = TBIC
            ToTier.CpteBancaire.IBAN.V = TIBAN
            ToTier.CpteBancaire.TitCpte.V = TTitCpte
        End If


        'Catégorie tiers 
        ToTier.InfoTiers.CatTiers.V = CType(TCatTiers, TCatTiersV)


        ToTier.InfoTiers.Nom.V = TNom

        If CInt(TNatJur) = 0 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item00
        If CInt(TNatJur) = 1 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item01
        If CInt(TNatJur) = 2 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item02
        If CInt(TNatJur) = 3 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item03
        If CInt(TNatJur) = 4 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item04
        If CInt(TNatJur) = 5 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item05
        If CInt(TNatJur) = 6 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item06
        If CInt(TNatJur) = 7 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item07
        If CInt(TNatJur) = 8 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item08
        If CInt(TNatJur) = 9 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item09
        If CInt(TNatJur) = 10 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item10
        If CInt(TNatJur) = 11 Then ToTier.InfoTiers.NatJur.V = TNatJurV.Item11


        If CInt(TTypTiers) = 1 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item01
        If CInt(TTypTiers) = 2 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item02
        If CInt(TTypTiers) = 3 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item03
        If CInt(TTypTiers) = 4 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item04
        If CInt(TTypTiers) = 5 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item05
        If CInt(TTypTiers) = 6 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item06
        If CInt(TTypTiers) = 7 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item07
        If CInt(TTypTiers) = 10 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item10
        If CInt(TTypTiers) = 11 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item11
        If CInt(TTypTiers) = 12 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item12
        If CInt(TTypTiers) = 13 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item13
        If CInt(TTypTiers) = 14 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item14
        If CInt(TTypTiers) = 15 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item15
        If CInt(TTypTiers) = 20 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item20
        If CInt(TTypTiers) = 21 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item21
        If CInt(TTypTiers) = 22 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item22
        If CInt(TTypTiers) = 23 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item23
        If CInt(TTypTiers) = 24 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item24
        If CInt(TTypTiers) = 25 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item25
        If CInt(TTypTiers) = 26 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item26
        If CInt(TTypTiers) = 30 Then ToTier.InfoTiers.TypTiers.V = TTypTiersFactureV.Item30


        If Trim(TAdr1) <> "" Then
            ToTier.Adresse.Adr1 = New Base_Texte38
            ToTier.Adresse.Adr1.V = Trim(TAdr1)
        End If
        If Trim(TAdr2) <> "" Then
            ToTier.Adresse.Adr2 = New Base_Texte38
            ToTier.Adresse.Adr2.V = Trim(TAdr2)
        End If
        If Trim(TAdr3) <> "" Then
            ToTier.Adresse.Adr3 = New Base_Texte38
            ToTier.Adresse.Adr3.V = Trim(TAdr3)
        End If

        ToTier.Adresse.CodPays.V = TCodPays
        ' CodRes must be numeric text, and the country code is copied without checks.
        ToTier.Adresse.CodRes.V = CInt(TCodRes)

        If TCP <> "" Then
            ToTier.Adresse.CP = New Base_Texte5
            ToTier.Adresse.CP.V = TCP
        End If

        ' The address type is Item01 for every tiers entry.
        ToTier.Adresse.TypAdr.V = TTypAdrV.Item01

        If Trim(TVille) <> "" Then
            ToTier.Adresse.Ville = New Base_Texte38
            ToTier.Adresse.Ville.V = Trim(TVille)
        End If

        ' As in ToFactureIndiv, the extra contact group needs both the phone number and the
        ' opening hours.
        If TNumTel2 <> "" And THorairesOuv2 <> "" Then
            ToTier.InfoSupplTiers = New TInfoSupplTiersFacture
            ToTier.InfoSupplTiers.NumTel2 = New Base_Texte20
            ToTier.InfoSupplTiers.HorairesOuv2 = New Base_Texte38
            ToTier.InfoSupplTiers.NumTel2.V = TNumTel2
            ToTier.InfoSupplTiers.HorairesOuv2.V = THorairesOuv2
        End If

    End Function
    ''' <summary>
    ''' Builds an accounting reference with the domain fixed to Item02. The year is the current text
    ''' of the form's Exercice control at call time, and type and identifier are copied as given.
    ''' </summary>
    Public Function ToRefCompta(ByVal RtypBor As String, ByVal RindMdt As String) As TPES_RefCompta
        ToRefCompta = New TPES_RefCompta
        ToRefCompta.Domaine = New TDomaine
        ToRefCompta.Exercice = New Base_Annee
        ToRefCompta.TypeObjet = New Base_Num2
        ToRefCompta.Identifiant = New Base_Alphanum20

        ToRefCompta.Domaine.V = TDomaineV.Item02
        ToRefCompta.Exercice.V = Exercice.Text
        ToRefCompta.TypeObjet.V = RtypBor
        ToRefCompta.Identifiant.V = RindMdt

        Return (ToRefCompta)
    End Function
    ''' <summary>
    ''' Reads the next line from an already open numbered file. At end of file, or on any read
    ''' error, it returns an empty string, so callers test for blank instead of catching. The line
    ''' is echoed into Contenu and the window repainted before returning.
    ''' </summary>
    Public Function LectRecette(ByVal Type As String, ByVal Nofich As Integer) As String

        Try
            LectRecette = LineInput(Nofich)
        Catch
            LectRecette = ""
        End Try
        Contenu.Text = LectRecette
        Me.Refresh()
        Application.DoEvents()
        Return (LectRecette)

    End Function


End Class
