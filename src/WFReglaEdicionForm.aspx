<%@ Page AutoEventWireup="false" Inherits="WFReglaEdicionForm" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style type="text/css">
        .WFReglaEdicionBotonera { margin: 8px 0; }
        .WFReglaEdicionTabla { width: 100%; }
        .WFReglaEdicionTabla > tbody > tr > td { vertical-align: top; padding: 4px; }
        #DivControlVersiones > div { margin: 4px 0; }
        #DivControlVersiones_HdesdeDD { display: inline-block; }
        #Div1 { margin: 8px 0; }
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

            <h4 class="PWTituloContenido"><span id="WFReglaEdicionForm_Cabecera" runat="server"></span> <span id="WFReglasForm_Id" runat="server"></span></h4>

            <%-- Toolbar: back (the code sets its onclick), save, new rule (for a saved rule the code makes it navigate) --%>
            <div class="WFReglaEdicionBotonera">
                <span id="Button_VolverCont" runat="server" class="btn btn-default PWButton" role="button"><span id="Button_VolverTxt" runat="server"></span></span>
                <span class="btn btn-default PWButton" role="button" onclick="PulsarBoton('Button_Guardar', event);"><span id="Button_GuardarTxt" runat="server"></span></span>
                <asp:Button ID="Button_Guardar" runat="server" Text="G" style="display:none" />
                <span id="Button_NuevaReglaCont" runat="server" class="btn btn-default PWButton" role="button" onclick="PulsarBoton('Button_NuevaRegla', event);"><span id="Button_NuevaReglaTxt" runat="server"></span><asp:Button ID="Button_NuevaRegla" runat="server" Text="N" style="display:none" /></span>
            </div>

            <%-- The rule's data: process and data source post back inside the panel --%>
            <div id="DivFormularioRegla" runat="server">
                <asp:UpdatePanel ID="UpdatePanelRegla" runat="server">
                    <ContentTemplate>
                        <div id="DivFormularioRegla_Datos" runat="server">
                            <div class="row">
                                <div class="col-sm-12 form-group">
                                    <label id="LbReglaNombre" runat="server" for="ReglaNombre"></label>
                                    <input type="text" id="ReglaNombre" runat="server" class="form-control PWTextBox PWTextBoxObligatorio" />
                                </div>
                            </div>
                            <div class="row">
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaTipo" runat="server" for="ReglaTipo"></label>
                                    <asp:DropDownList ID="ReglaTipo" runat="server" CssClass="form-control PWTextBox" />
                                </div>
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaTipoEjec" runat="server" for="ReglaTipoEjec"></label>
                                    <asp:DropDownList ID="ReglaTipoEjec" runat="server" CssClass="form-control PWTextBox" />
                                </div>
                            </div>
                            <div class="row">
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaProceso" runat="server" for="ReglaProceso"></label>
                                    <asp:DropDownList ID="ReglaProceso" runat="server" AutoPostBack="true" CssClass="form-control PWTextBox" />
                                </div>
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaOrigenDeDatos" runat="server" for="ReglaOrigenDeDatos"></label>
                                    <asp:DropDownList ID="ReglaOrigenDeDatos" runat="server" AutoPostBack="true" CssClass="form-control PWTextBox" />
                                    <span id="TipoOrigenDatos" runat="server" class="help-block"></span>
                                </div>
                            </div>
                            <div class="row">
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaResultado" runat="server" for="ReglaResultado"></label>
                                    <asp:DropDownList ID="ReglaResultado" runat="server" CssClass="form-control PWTextBox" />
                                </div>
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaDictamen" runat="server" for="ReglaDictamen"></label>
                                    <asp:DropDownList ID="ReglaDictamen" runat="server" CssClass="form-control PWTextBox" />
                                </div>
                            </div>
                            <div class="row">
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaOrden" runat="server" for="ReglaOrden">Orden</label>
                                    <input type="text" id="ReglaOrden" runat="server" class="form-control PWTextBox" />
                                </div>
                                <div class="col-sm-6 form-group">
                                    <label id="lbReglaEstado" runat="server" for="ReglaEstado"></label>
                                    <div><input type="checkbox" id="ReglaEstado" runat="server" /></div>
                                </div>
                            </div>

                            <%-- Tabs: branches (applications) and conditions (DivCondiciones, below) --%>
                            <table class="WFReglaEdicionTabla">
                                <tr>
                                    <td id="TdTab" runat="server" colspan="2">
                                        <ul class="nav nav-tabs">
                                            <li id="LiRegla" runat="server" class="active"><a href="#" onclick="return MostrarPestania('Regla');"><span id="LiReglatxt" runat="server"></span></a></li>
                                            <li id="LiCondiciones" runat="server"><a href="#" onclick="return MostrarPestania('Condiciones');"><span id="LiCondicionesTxt" runat="server"></span></a></li>
                                        </ul>
                                    </td>
                                </tr>
                                <tr>
                                    <td id="TdAplicaciones" runat="server"><div id="DivTablaAplicaciones" runat="server"></div></td>
                                    <td id="TdDescripcion" runat="server">
                                        <label id="lbReglaDescripcion" runat="server" for="ReglaDescripcion"></label>
                                        <asp:TextBox ID="ReglaDescripcion" runat="server" TextMode="MultiLine" Rows="6" CssClass="form-control PWTextBox" />
                                    </td>
                                </tr>
                            </table>
                        </div>
                    </ContentTemplate>
                </asp:UpdatePanel>
            </div>

            <%-- Conditions of the version being edited, with the version controls --%>
            <div id="DivCondiciones" runat="server" style="display:none">
                <div id="DivControlVersiones" runat="server">
                    <div id="DivControlVersiones_seleccion" runat="server" class="form-inline">
                        <label id="DivControlVersiones_Label" runat="server" for="DivControlVersiones_DDVersion"></label>
                        <select id="DivControlVersiones_DDVersion" runat="server" class="form-control PWTextBox"></select>
                        <asp:Button ID="DivControlVersiones_CrearNuevaVersion" runat="server" CssClass="btn btn-default PWButton" />
                        <asp:Button ID="DivControlVersiones_CopiarYCrearNuevaVersion" runat="server" CssClass="btn btn-default PWButton" />
                        <span id="DivControlVersiones_BorrarVersion" runat="server" class="btn btn-default PWButton" role="button"></span>
                    </div>
                    <div id="DivControlVersiones_DatosVersion" runat="server" class="form-inline">
                        <label id="DivControlVersiones_LabelNombre" runat="server" for="DivControlVersiones_NombreVersion"></label>
                        <asp:TextBox ID="DivControlVersiones_NombreVersion" runat="server" CssClass="form-control PWTextBox" />
                        <div id="DivControlVersiones_DatosVersion2" runat="server">
                            <label id="DivControlVersiones_LabelFdesde" runat="server" for="DivControlVersiones_Fdesde"></label>
                            <input type="text" id="DivControlVersiones_Fdesde" runat="server" class="form-control PWTextBox" autocomplete="off" />
                            <div id="DivControlVersiones_HdesdeCont" runat="server" class="form-control PWTextBox" data-target="#DivControlVersiones_HdesdeDD"><input type="text" id="DivControlVersiones_Hdesde" runat="server" style="border:0; width:60px" autocomplete="off" /></div>
                            <div id="DivControlVersiones_HdesdeDD" runat="server" class="dropdown"></div>
                            <span id="DivControlVersiones_LabelFHasta" runat="server"></span>
                            <asp:Button ID="DivControlVersiones_ActivarVersion" runat="server" CssClass="btn btn-default PWButton" />
                        </div>
                    </div>
                </div>

                <div id="DivTablaCondiciones" runat="server"><table id="TablaCondiciones" runat="server"></table></div>

                <%-- Add a top-level condition: the code shows the container and sets its onclick --%>
                <div id="Div1" runat="server">
                    <span id="Button_AniadirCondicionCont" runat="server" class="btn btn-default PWButton" role="button" style="display:none"><img id="Button_AniadirCondicionImg" runat="server" alt="" /> <span id="Button_AniadirCondicionTxt" runat="server"></span><asp:Button ID="Button_AniadirCondicion" runat="server" Text="+" style="display:none" /></span>
                </div>
            </div>

            <%-- Buttons the client presses, and the state kept across postbacks --%>
            <asp:Button ID="ButtonBorrarVersion" runat="server" Text="B" style="display:none" />
            <asp:Button ID="ButtonChangeVersion" runat="server" Text="V" style="display:none" />
            <input type="hidden" id="INFO_VERSIONVISIBLE" runat="server" />
            <input type="hidden" id="INFO_TABVISIBLE" runat="server" />
            <asp:HiddenField ID="INFO_TOCADO" runat="server" />
        </form>
    </div>
</body>
</html>
