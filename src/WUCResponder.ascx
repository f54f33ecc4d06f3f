<%@ Control AutoEventWireup="false" Inherits="WUCResponder" %>
<div id="DivVentana" runat="server" class="PWResponder panel panel-default" style="display:none">
    <div class="panel-heading"><span id="SpanCabecera" runat="server"></span></div>
    <div class="panel-body">
        <textarea id="TxtRespuesta" runat="server" class="form-control" rows="5"></textarea>
        <asp:Button ID="ButtonAceptarRespuesta" runat="server" />
        <span id="SpanCancelar" runat="server" onclick="$(this).next().click();"><img id="ImgCancelar" runat="server" alt="" /></span>
        <asp:Button ID="ButtonCancelarRespuesta" runat="server" style="display:none" />
    </div>
</div>
