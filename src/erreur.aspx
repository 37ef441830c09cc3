<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="erreur.aspx.vb" Inherits="DrataVik.Prospect.erreur" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Erreur</title>
</head>
<body>
    <h1>Une erreur est survenue</h1>
    <p>La page demandée n'a pas pu être affichée. Veuillez réessayer ou contacter votre conseiller.</p>
</body>
</html>
