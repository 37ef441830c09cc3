Partial Public Class etape1

    '''<summary>
    '''Contrôle Form1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Contrôle StaEle.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents StaEle As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Contrôle Civ.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Civ As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle Nom.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Nom As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Pre.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Pre As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle DatNai.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents DatNai As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle NomJeuFil.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents NomJeuFil As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle VilNai.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents VilNai As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle PayNat.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PayNat As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle PoiRem.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents PoiRem As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle ComAdr.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ComAdr As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle NumVoi.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents NumVoi As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Voi.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Voi As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle LieDit.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents LieDit As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle CodPos.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents CodPos As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Vil.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Vil As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Pay.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Pay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle Ema.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Ema As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Tel1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Tel1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle Tel2.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Tel2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Contrôle DipNivEtu.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents DipNivEtu As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle Dip1.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents Dip1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle SitPro.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents SitPro As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle SitInd.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents SitInd As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Contrôle NomEnf.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration du champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents NomEnf As Global.System.Web.UI.HtmlControls.HtmlInputText
End Class
