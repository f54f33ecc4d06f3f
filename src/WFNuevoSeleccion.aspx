<%@ Page AutoEventWireup="false" Inherits="WFNuevoSeleccion" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>
        <uc:Cabecera ID="BarraPrincipal" runat="server" />
        <div id="content" runat="server" class="container-fluid">
            <div id="DivCabecera" runat="server">
                <h4 id="TxtCabAgenda" runat="server"></h4>
                <div id="CListaAgenda" runat="server" class="WFNuevoSeleccionLista"></div>
                <h4 id="TxtCabProcesos" runat="server"></h4>
                <div id="CListaProcesos" runat="server" class="WFNuevoSeleccionLista"></div>
            </div>
        </div>
        <input type="hidden" id="ctrid" runat="server" />
        <asp:Button ID="ev" runat="server" style="display:none" />
    </form>
    <script type="text/javascript">
        $(document).on('click', '.WFNuevoSeleccionLink', function () {
            $('#ctrid').val(this.id);
            $('#ev').click();
        });
    </script>
</body>
</html>
