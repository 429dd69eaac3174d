' Démarrage de ASAP : documents et exercice viennent de la ligne de commande, la fenêtre
' PesRecettes exporte dans son Load puis se ferme, ce qui termine le programme.
Module startRct
    Public Role, CodPost, Ville, IdSignature As String
    Public ChemDoc, Exer As String
    Public Recettes As PesRecettes

    Public Sub Main(ByVal args() As String)
        If args.Length > 0 Then ChemDoc = args(0)
        If args.Length > 1 Then Exer = args(1)
        Recettes = New PesRecettes
        Recettes.Exercice.Text = Exer
        Application.Run(Recettes)
    End Sub
End Module
