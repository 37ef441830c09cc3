Option Strict On
Option Explicit On


Partial Public Class etape3

    '''<summary>
    '''Contrôle Form1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Contrôle ListFranFinance.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ListFranFinance As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Contrôle Formules.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Formules As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Contrôle ModRegAco.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ModRegAco As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle ModRegMen.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ModRegMen As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle JouEch.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents JouEch As Global.System.Web.UI.WebControls.DropDownList
End Class
