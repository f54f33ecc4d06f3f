<%@ Control AutoEventWireup="false" Inherits="WUCFirma" %>
<div id="DivVentana" runat="server" class="PWFirma panel panel-default" style="display:none" enableviewstate="false">
    <div class="panel-body">
        <iframe id="IFrameFirma" runat="server" style="width:100%;height:400px;border:0"></iframe>
        <asp:Button ID="ButtonFirmado" runat="server" style="display:none" />
        <span id="SpanCancelar" runat="server" class="btn btn-default PWButton" onclick="$(this).next().click();"><img id="ImgCancelar" runat="server" alt="" /><span id="SpanTxtCancelar" runat="server"></span></span>
        <asp:Button ID="ButtonCancelar" runat="server" style="display:none" />
    </div>
</div>
