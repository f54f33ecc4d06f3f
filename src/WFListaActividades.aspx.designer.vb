Option Strict On
Option Explicit On


Partial Public Class WFListaActividades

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
    '''DynamicStyles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DynamicStyles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MyScriptManager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyScriptManager As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''ImageButtonRefrescar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButtonRefrescar As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TabButtonFiltroImg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonFiltroImg As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''TabButtonFiltro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonFiltro As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''UlBotonera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UlBotonera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TDTabButtonFiltro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonFiltro As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonSelAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonSelAll As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonSelAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonSelAll As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonUSelAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonUSelAll As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonUSelAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonUSelAll As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonPrintSelDocs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonPrintSelDocs As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonPrintSelDocs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonPrintSelDocs As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonPrintSel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonPrintSel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonPrintSel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonPrintSel As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonPrintExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonPrintExcel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonPrintExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonPrintExcel As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonMarcarComoNoLeidos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonMarcarComoNoLeidos As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonMarcarComoNoLeidos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonMarcarComoNoLeidos As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonMarcarComoLeidos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonMarcarComoLeidos As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonMarcarComoLeidos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonMarcarComoLeidos As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonMarcarSeguimiento control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonMarcarSeguimiento As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonMarcarSeguimiento control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonMarcarSeguimiento As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TabButtonDesMarcarSeguimiento control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabButtonDesMarcarSeguimiento As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TDTabButtonDesmarcarSeguimiento control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDTabButtonDesmarcarSeguimiento As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''WFListaActividades_arrowmap control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_arrowmap As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''WFListaActividades_arrowmap_up control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_arrowmap_up As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFListaActividades_arrowmap_left control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_arrowmap_left As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFListaActividades_arrowmap_right control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_arrowmap_right As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFListaActividades_arrowmap_down control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_arrowmap_down As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFListaActividades_LabelContador control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_LabelContador As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''WFListaActividades_SpanPaginacion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividades_SpanPaginacion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LabelTitulo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelTitulo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Td1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''DivCabecera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivCabecera As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''DivBotonera control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivBotonera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivListaActividades control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivListaActividades As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ButtonMarca control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ButtonMarca As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ButtonVisto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ButtonVisto As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ButtonAbrir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ButtonAbrir As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''HiddenFieldId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenFieldId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenFieldOpcion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenFieldOpcion As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''DivBotonesOcultos control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivBotonesOcultos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''WFListaActividadesModo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividadesModo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''WFListaActividadesBusqueda control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WFListaActividadesBusqueda As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenNombreIFRameContenedorDeEstaPagina control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenNombreIFRameContenedorDeEstaPagina As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenModofuncionamiento control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenModofuncionamiento As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenExportarAExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenExportarAExcel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HiddenLISTAACTIVTABLE_SELECCIONADOS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HiddenLISTAACTIVTABLE_SELECCIONADOS As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''iframeExportarAExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents iframeExportarAExcel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MyBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
