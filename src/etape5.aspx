<%@ Page Title="Validation" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site.Master" CodeBehind="etape5.aspx.vb" Inherits="DrataVik.Prospect.etape5" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%= RenderStep(5) %>
    <%= GetMessageLocked() %>
    <div class="row">
        <div class="span3 sidebar"><%= GetSideBar() %></div>
        <div class="span9">
            <form id="Form1" runat="server">
                <% If Prospect IsNot Nothing AndAlso Prospect.EtaVal = 1 Then %>
                <p class="confirmation">Votre demande d'inscription N° <%= Prospect.ProConEns %> a bien été envoyée. Votre conseiller va l'étudier et reviendra vers vous.</p>
                <% Else %>
                <p>Votre demande d'inscription n'a pas encore été envoyée.</p>
                <% End If %>
                <% If Not String.IsNullOrEmpty(LinkPaiement) Then %><p><a class="btn btn-primary" href="<%= LinkPaiement %>">Payer en ligne</a></p><% End If %>
                <a class="btn" href="etape4.aspx?v=<%= ReturnLink %>">Etape précédente</a>
            </form>
        </div>
    </div>
</asp:Content>
