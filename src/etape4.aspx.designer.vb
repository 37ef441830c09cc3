Option Strict On
Option Explicit On


Partial Public Class etape4

    '''<summary>
    '''Contrôle ServerAlerte.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ServerAlerte As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Contrôle Form1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Contrôle PieJoi1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi1 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi2.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi2 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi3.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi3 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi4.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi4 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi5.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi5 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi6.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi6 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi7.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi7 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi8.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi8 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi9.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi9 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle PieJoi10.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PieJoi10 As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Contrôle AutRec.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents AutRec As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''Contrôle AutCer.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents AutCer As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
End Class
