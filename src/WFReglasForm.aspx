<%@ Page AutoEventWireup="false" Inherits="WFReglasForm" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style type="text/css">
        .WFReglasTabla { width: 100%; }
        .WFReglasTabla > tbody > tr > td { vertical-align: top; }
        #DivControlesReglas { margin: 8px 0; }
    </style>
</head>
<body id="MyBody" runat="server">
    <div id="content" runat="server" class="container-fluid">
        <form id="form1" runat="server">
            <noscript id="errnoscript" runat="server">JavaScript</noscript>
            <span id="ScriptsCabecera" runat="server"></span>
            <asp:ScriptManager ID="MyScriptManager" runat="server" />

            <%-- Layers: opaque layer, modal layer, reload layer --%>
            <div id="DivCapaOpaca" runat="server" class="PWCapaOpaca" style="display:none"></div>
            <div id="DivCapaModal" runat="server" class="PWCapaModal" style="display:none"></div>
            <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>

            <h4 id="WFReglasForm_Cabecera" runat="server" class="PWTituloContenido"></h4>

            <%-- The rule table: the code fills the header row and the body on every request --%>
            <div id="DivTablaReglas" runat="server" class="table-responsive">
                <table class="table table-condensed WFReglasTabla">
                    <thead id="WFReglasForm_TheadReglas" runat="server"><tr id="WFReglasForm_ThReglas" runat="server"></tr></thead>
                    <tbody id="TBodyReglas" runat="server"></tbody>
                </table>
            </div>

            <div id="DivControlesReglas" runat="server">
                <span id="Button_NuevaReglaSpan" runat="server" class="btn btn-default PWButton" role="button" onclick="NuevaRegla();"><span id="Button_NuevaReglaTxt" runat="server"></span></span>
            </div>

            <%-- Renumbering: an order input's change puts its id here and presses the button --%>
            <asp:Button ID="BTRenumerar" runat="server" Text="R" style="display:none" />
            <input type="hidden" id="HDRenumerar" runat="server" />
        </form>
    </div>
</body>
</html>
