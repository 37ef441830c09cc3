<%@ Page Title="Etat civil" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site.Master" CodeBehind="etape1.aspx.vb" Inherits="DrataVik.Prospect.etape1" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%= RenderStep(1) %>
    <%= GetMessageLocked() %>
    <div class="row">
        <div class="span3 sidebar"><%= GetSideBar() %></div>
        <div class="span9">
            <form id="Form1" runat="server">
                <input type="hidden" id="StaEle" runat="server" />
                <fieldset>
                    <legend>Etat civil</legend>
                    <label>Civilité</label><asp:DropDownList ID="Civ" runat="server" />
                    <label>Nom</label><input type="text" id="Nom" runat="server" />
                    <label>Prénom</label><input type="text" id="Pre" runat="server" />
                    <label>Date de naissance (jj/mm/aaaa)</label><input type="text" id="DatNai" runat="server" />
                    <label>Nom de jeune fille</label><input type="text" id="NomJeuFil" runat="server" />
                    <label>Ville de naissance</label><input type="text" id="VilNai" runat="server" />
                    <label>Nationalité</label><asp:DropDownList ID="PayNat" runat="server" />
                </fieldset>
                <fieldset>
                    <legend>Adresse</legend>
                    <label>Point de remise</label><input type="text" id="PoiRem" runat="server" />
                    <label>Complément d'adresse</label><input type="text" id="ComAdr" runat="server" />
                    <label>Numéro de voie</label><input type="text" id="NumVoi" runat="server" />
                    <label>Voie</label><input type="text" id="Voi" runat="server" />
                    <label>Lieu-dit</label><input type="text" id="LieDit" runat="server" />
                    <label>Code postal</label><input type="text" id="CodPos" runat="server" />
                    <label>Ville</label><input type="text" id="Vil" runat="server" />
                    <label>Pays</label><asp:DropDownList ID="Pay" runat="server" />
                    <label>Email</label><input type="text" id="Ema" runat="server" />
                    <label>Téléphone</label><input type="text" id="Tel1" runat="server" />
                    <label>Autre téléphone</label><input type="text" id="Tel2" runat="server" />
                </fieldset>
                <fieldset>
                    <legend>Situation</legend>
                    <label>Niveau d'études</label><asp:DropDownList ID="DipNivEtu" runat="server" />
                    <label>Dernier diplôme</label><asp:DropDownList ID="Dip1" runat="server" />
                    <label>Situation professionnelle</label><asp:DropDownList ID="SitPro" runat="server" />
                    <label>Situation familiale</label><asp:DropDownList ID="SitInd" runat="server" />
                    <label>Nombre d'enfants</label><input type="text" id="NomEnf" runat="server" />
                </fieldset>
                <% If Statut.EtaVer Then %>
                <a class="btn btn-primary" href="etape2.aspx?v=<%= ReadOnlyLink %>">Etape suivante</a>
                <% Else %>
                <button type="submit" class="btn btn-primary">Valider</button>
                <% End If %>
            </form>
        </div>
    </div>
</asp:Content>
