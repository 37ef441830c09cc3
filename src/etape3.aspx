<%@ Page Title="Modalité règlement" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site.Master" CodeBehind="etape3.aspx.vb" Inherits="DrataVik.Prospect.etape3" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%= RenderStep(3) %>
    <%= GetMessageLocked() %>
    <div class="row">
        <div class="span3 sidebar"><%= GetSideBar() %></div>
        <div class="span9">
            <form id="Form1" runat="server">
                <fieldset>
                    <legend>Financement</legend>
                    <% If Not IsFormule Then %><p>Aucune formule n'est proposée.</p><% End If %>
                    <asp:Repeater ID="Formules" runat="server">
                        <HeaderTemplate><table class="table formules"><tr><th></th><th>Formule</th><th>Mensualités</th><th>Acompte</th><th>Mensualité</th><th>Total</th><%# If(MasquerColonneTauxRemise, "", "<th>Remise</th>") %></tr></HeaderTemplate>
                        <ItemTemplate><tr><td><%# RenderFormuleActivate(Eval("Act"), Eval("KeyCry"), Eval("NomMen"), Statut.EtaVer) %></td><td><%# Eval("LibLon") %></td><td><%# Eval("NomMen") %></td><td><%# FormatCurrency(Eval("MonApp"), 2) %></td><td><%# FormatCurrency(Eval("MonMen"), 2) %></td><td><%# FormatCurrency(Eval("MonTot"), 2) %></td><%# If(MasquerColonneTauxRemise, "", "<td>" & Eval("TauRem") & " %</td>") %></tr></ItemTemplate>
                        <FooterTemplate></table></FooterTemplate>
                    </asp:Repeater>
                    <asp:Repeater ID="ListFranFinance" runat="server">
                        <HeaderTemplate><table class="table franfinance"><tr><th></th><th>Apport</th><th>Mensualités</th><th>Taux</th><th>TAEG</th><th>Mensualité</th><th>Coût du crédit</th><th>Total</th></tr></HeaderTemplate>
                        <ItemTemplate><tr><td><%# RenderChoixFranFinance(Eval("Chk"), Eval("ProFin"), Eval("Ind"), Statut.EtaVer) %></td><td><%# FormatCurrency(Eval("MonAppPer"), 2) %></td><td><%# Eval("NomMen") %></td><td><%# Eval("TauDeb") %> %</td><td><%# Eval("TEG") %> %</td><td><%# FormatCurrency(Eval("MonDevMen"), 2) %></td><td><%# FormatCurrency(Eval("CouCre"), 2) %></td><td><%# FormatCurrency(Eval("CouTot"), 2) %></td></tr></ItemTemplate>
                        <FooterTemplate></table></FooterTemplate>
                    </asp:Repeater>
                </fieldset>
                <fieldset>
                    <legend>Règlement</legend>
                    <label>Mode de règlement de l'acompte</label><asp:DropDownList ID="ModRegAco" runat="server" />
                    <label>Mode de règlement des mensualités</label><asp:DropDownList ID="ModRegMen" runat="server" />
                    <label>Jour d'échéance</label><asp:DropDownList ID="JouEch" runat="server" />
                </fieldset>
                <a class="btn" href="etape2.aspx?v=<%= ReturnLink %>">Etape précédente</a>
                <% If Statut.EtaVer Then %>
                <a class="btn btn-primary" href="etape4.aspx?v=<%= ReadOnlyLink %>">Etape suivante</a>
                <% Else %>
                <button type="submit" class="btn btn-primary">Valider</button>
                <% End If %>
            </form>
        </div>
    </div>
</asp:Content>
