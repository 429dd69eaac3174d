Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Un jeu d'essai : les fichiers d'export dans un dossier neuf (M14EXP et dossier courant), puis
' l'export lancé par startRct.Main. Les messages affichés sont relevés et fermés par une minuterie.
Public Class Essai
    Public Const NonSigne As String = "C:\Helios\ASAP.xml"
    Public Const Signe As String = "C:\Helios\SigneASAP.xml"
    Public ReadOnly Dossier As String = Path.Combine(Path.GetTempPath(), "asap-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of String)
    ' Falsifie le fichier signé dès qu'il paraît, avant sa vérification.
    Public Falsifie As Boolean
    Public AvecRecetteAl As Boolean = True

    Public Al1 As String() = "0|2|MAIRIE|||FAUX|envoi/|Maire|75001|Paris|123|Signataire ASAP Test|1 place de la Mairie".Split("|"c)
    Public Al2 As String() = "0|15/12/2026|0750001|001|01|Budget principal|21750001200011|".Split("|"c)
    Public Fc As String() = "2026|1|15/12/2026|21||Commune de Paris||||21750001200011|||||1 place de la Mairie|||100|1|75001|1|Paris||||||0102030405||||||Dupont|Jean|Maire".Split("|"c)
    Public Tiers As New List(Of String()) From {"1||Martin||||||1||1|3 rue Haute|||100|1|75002||Paris|||||".Split("|"c)}
    Public Factures As New List(Of String()) From {"F001|01/12/2026|31/12/2026|Paiement a 30 jours|Contestation|0||Conditions du contrat|3 rue Haute|||100|1|75002|1|Paris|||||1|1|1||Martin||||||||Cantine||||10,00|0|10,00|2026|12||5||||".Split("|"c)}
    Public Lignes As New List(Of String()) From {"F001|01/12/2026|31/12/2026|||Repas|4|2,50|0||10,00|0|0|10,00|1|1|".Split("|"c)}

    Sub New()
        Directory.CreateDirectory(Path.Combine(Dossier, "exp"))
        Directory.CreateDirectory(Path.Combine(Dossier, "envoi"))
        Environment.CurrentDirectory = Dossier
        Environment.SetEnvironmentVariable("M14EXP", Path.Combine(Dossier, "exp") & "/")
    End Sub

    Sub Ecrit()
        If AvecRecetteAl Then Fichier("RecetteAl", {Al1, Al2})
        Fichier("RECETTEFC", {Fc})
        Fichier("RECETTEFCTI", Tiers)
        Fichier("RECETTEFCIND", Factures)
        Fichier("RECETTEFCINDLG", Lignes)
    End Sub

    Private Sub Fichier(ByVal nom As String, ByVal lignes As IEnumerable(Of String()))
        File.WriteAllLines(Path.Combine(Dossier, "exp", nom), lignes.Select(Function(l) String.Join("|", l)))
    End Sub

    ' Écrit les fichiers, lance le programme (la fenêtre exporte dans son Load puis se ferme) et
    ' rend le fichier non signé, ou Nothing s'il n'y en a pas.
    Function Lance() As XDocument
        Ecrit()
        Using minuterie As New Timer With {.Interval = 50}
            AddHandler minuterie.Tick, AddressOf Releve
            minuterie.Start()
            startRct.Main({Dossier & "/", "2026"})
        End Using
        Return If(File.Exists(NonSigne), XDocument.Load(NonSigne), Nothing)
    End Function

    Private Sub Releve(ByVal sender As Object, ByVal e As EventArgs)
        If Falsifie AndAlso File.Exists(Signe) Then
            File.WriteAllText(Signe, File.ReadAllText(Signe).Replace("Commune de Paris", "Commune de Lyon"))
        End If
        For Each boite As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            Dim texte As FieldInfo = boite.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If texte Is Nothing Then Continue For
            Messages.Add(boite.Text & ":" & CStr(texte.GetValue(boite)))
            boite.Close()
        Next
    End Sub
End Class
