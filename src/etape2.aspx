<%@ Page Title="Formation" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site.Master" CodeBehind="etape2.aspx.vb" Inherits="DrataVik.Prospect.etape2" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%= RenderStep(2) %>
    <%= GetMessageLocked() %>
    <div class="row">
        <div class="span3 sidebar"><%= GetSideBar() %></div>
        <div class="span9">
            <form id="Form1" runat="server">
                <fieldset>
                    <legend>Formation</legend>
                    <% If Not IsFormations Then %><p>Aucune formation n'est proposée dans cette demande.</p><% End If %>
                    <asp:DropDownList ID="Fmt" runat="server" onchange="DI.options(this.value)" />
                    <%= ListeOptions.ToString() %>
                </fieldset>
                <a class="btn" href="etape1.aspx?v=<%= ReturnLink %>">Etape précédente</a>
                <% If Statut.EtaVer Then %>
                <a class="btn btn-primary" href="etape3.aspx?v=<%= ReadOnlyLink %>">Etape suivante</a>
                <% Else %>
                <button type="submit" class="btn btn-primary">Valider</button>
                <% End If %>
            </form>
        </div>
    </div>
</asp:Content>
