<%@ Control AutoEventWireup="false" Inherits="WUCCabeceraPrincipal3" %>
<div id="ContenedorBarraCero" runat="server" class="PWBarraCero navbar navbar-default"><div class="container-fluid">
    <span id="SpanAplicacion" runat="server" class="navbar-brand"></span>
    <ul id="UlMenu" runat="server" class="nav navbar-nav"></ul>
    <span id="SpanUsuario" runat="server" class="navbar-text navbar-right"></span>
</div>
</div>
<div id="ContenedorPrimeraBarra" runat="server" class="PWPrimeraBarra">
    <ul id="UlTabs" runat="server" class="nav nav-tabs"></ul>
</div>
<div id="DivTitulo" runat="server" class="PWTituloContenido">
    <span id="SpanTitulo" runat="server" class="h4"></span>
    <%-- Its buttons change from request to request (pages add them as they go): no view state. --%>
    <span id="ContenedorParaBotonesAdicionales" runat="server" class="PWBotonesAdicionales" enableviewstate="false"></span>
</div>
