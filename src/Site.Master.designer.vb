Option Strict On
Option Explicit On


Partial Public Class Site

    '''<summary>
    '''Contrôle HeadContent.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modification, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents HeadContent As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Contrôle HeaderCss.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modification, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents HeaderCss As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Contrôle head.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modification, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents head As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''Contrôle ContentPlaceHolder1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modification, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ContentPlaceHolder1 As Global.System.Web.UI.WebControls.ContentPlaceHolder
End Class
