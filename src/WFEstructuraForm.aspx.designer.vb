Partial Public Class WFEstructuraForm

    '''<summary>
    '''MiXUACOMPATIBLE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta

    '''<summary>
    '''MyFavicon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''MyStylesheet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''errnoscript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents errnoscript As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DynamicStyles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DynamicStyles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ScriptsCabecera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptsCabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''modalista control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents modalista As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''MyScriptManager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyScriptManager As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''Hidden_IndicativoModal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Hidden_IndicativoModal As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DivCapaOpaca control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivCapaOpaca As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivCapaModal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivCapaModal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ImgCapaRecarga control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImgCapaRecarga As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''DivCapaRecarga control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivCapaRecarga As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''BarraPrincipal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BarraPrincipal As Global.WUCCabeceraPrincipal3

    '''<summary>
    '''DivCabecera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivCabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivArbol control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivArbol As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TDTreeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTreeView As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''SpanSimboloExpand control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SpanSimboloExpand As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TDBarraExpandir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDBarraExpandir As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''DivFormulario control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivFormulario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TDIframe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDIframe As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''INFO_ESTADO_TREEVIEW control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents INFO_ESTADO_TREEVIEW As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''INFO_TREEVIEW_SCROLL_MODE control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents INFO_TREEVIEW_SCROLL_MODE As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''INFO_SCROLL_POSITION control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents INFO_SCROLL_POSITION As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''INFO_Tocado control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents INFO_Tocado As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''INFO_position_scroll_info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents INFO_position_scroll_info As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenCurrentValueFormXPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenCurrentValueFormXPage As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenSelector control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenSelector As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''HiddenSelected control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenDIV_FormularioOculto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenDIV_FormularioOculto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''content control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MyBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
