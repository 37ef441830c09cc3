<%@ Page Title="Récapitulatif" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site.Master" CodeBehind="etape4.aspx.vb" Inherits="DrataVik.Prospect.etape4" %>
<script runat="server">
    Function LienPieJoi(url As String) As String
        Return If(String.IsNullOrEmpty(url), "", "<a class=""pj-lien"" href=""" & url & """>Télécharger</a>")
    End Function
</script>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%= RenderStep(4) %>
    <%= GetMessageLocked() %>
    <div class="row">
        <div class="span3 sidebar"><%= GetSideBar() %></div>
        <div class="span9">
            <asp:Literal ID="ServerAlerte" runat="server" />
            <% Using recap As New ZalriliaWeb.Commun.Modules.Prospect(CurrentManager, Prospect) %>
            <%= recap.Recapitulatif(ZalriliaWeb.Commun.Modules.Prospect.EFormatProspect.Html) %>
            <% End Using %>
            <form id="Form1" runat="server" enctype="multipart/form-data">
                <fieldset>
                    <legend>Pièces jointes</legend>
                    <div class="pj"><label><%= CurrentManager.Params("Pj1Label") %></label><input type="file" id="PieJoi1" runat="server" /><%= LienPieJoi(Prospect.PieJoi1) %></div>
                    <div class="pj"><label><%= CurrentManager.Params("Pj2Label") %></label><input type="file" id="PieJoi2" runat="server" /><%= LienPieJoi(Prospect.PieJoi2) %></div>
                    <div class="pj"><label><%= CurrentManager.Params("Pj3Label") %></label><input type="file" id="PieJoi3" runat="server" /><%= LienPieJoi(Prospect.PieJoi3) %></div>
                    <div class="pj"><label><%= CurrentManager.Params("Pj4Label") %></label><input type="file" id="PieJoi4" runat="server" /><%= LienPieJoi(Prospect.PieJoi4) %></div>
                    <div class="pj"><label><%= CurrentManager.Params("Pj5Label") %></label><input type="file" id="PieJoi5" runat="server" /><%= LienPieJoi(Prospect.PieJoi5) %></div>
                    <% If Prospect.FraFin = "O" Then %><div class="pj"><label><%= CurrentManager.Params("Pj6Label") %></label><input type="file" id="PieJoi6" runat="server" /><%= LienPieJoi(Prospect.PieJoi6) %></div><% End If %>
                    <% If Prospect.FraFin = "O" Then %><div class="pj"><label><%= CurrentManager.Params("Pj7Label") %></label><input type="file" id="PieJoi7" runat="server" /><%= LienPieJoi(Prospect.PieJoi7) %></div><% End If %>
                    <% If Prospect.FraFin = "O" Then %><div class="pj"><label><%= CurrentManager.Params("Pj8Label") %></label><input type="file" id="PieJoi8" runat="server" /><%= LienPieJoi(Prospect.PieJoi8) %></div><% End If %>
                    <% If Prospect.FraFin = "O" Then %><div class="pj"><label><%= CurrentManager.Params("Pj9Label") %></label><input type="file" id="PieJoi9" runat="server" /><%= LienPieJoi(Prospect.PieJoi9) %></div><% End If %>
                    <% If Prospect.FraFin = "O" Then %><div class="pj"><label><%= CurrentManager.Params("Pj10Label") %></label><input type="file" id="PieJoi10" runat="server" /><%= LienPieJoi(Prospect.PieJoi10) %></div><% End If %>
                    <% If Prospect.FraFin = "O" Then %><p><a href="<%= UrlFraFinFile %>">Télécharger le devis Franfinance pré-rempli</a></p><% End If %>
                </fieldset>
                <label class="checkbox"><input type="checkbox" id="AutRec" runat="server" /> J'accepte d'être recontacté(e) par l'école.</label>
                <label class="checkbox"><input type="checkbox" id="AutCer" runat="server" /> Je certifie l'exactitude des informations fournies.</label>
                <a class="btn" href="etape3.aspx?v=<%= ReturnLink %>">Etape précédente</a>
                <% If Statut.EtaVer Then %>
                <a class="btn btn-primary" href="etape5.aspx?v=<%= ReadOnlyLink %>">Etape suivante</a>
                <% Else %>
                <button type="submit" class="btn btn-primary">Envoyer ma demande</button>
                <% End If %>
            </form>
        </div>
    </div>
</asp:Content>
