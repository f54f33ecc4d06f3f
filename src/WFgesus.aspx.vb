' Serves a page that searches a directory over LDAP and lets the user take one of the found
' entries into the application. On the first request, InicializarConexionConLDAP reads its
' settings from the options table into a cWFgesusAux_ object. Page_Unload stores that object in
' the session under "WFgesus", and Page_Load takes it back on each postback. Each load rebuilds
' the search form, the property lists and the results table. ButtonBuscar_Click fills the results
' table from a directory query, and a click on a result row triggers ButtonSeleccionar_Click,
' which runs a configured SQL action for that entry.
Imports System.Web.UI
Imports _Apunte
Imports _Comunes.cUtilCadena
Imports System.Web.UI.WebControls
Imports _UtilLDAP

Public Class WFgesus
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Per-page state that lives in the session between postbacks, so every field must stay
    ''' serializable; the page's own private fields are rebuilt on every request instead.
    ''' </summary>
    <Serializable()> Protected Class cWFgesusAux_
        Inherits cAuxPage_

        Public LdapCnx As cLDAPHandler  'conexión a ldap
        Public NBFormularioBusqueda As String = String.Empty
        Public FormularioBusqueda As cCatalogFormulario = Nothing  'serializable
        ''' <summary>
        ''' InicializarConexionConLDAP replaces this default with the configured value, or with 100
        ''' when that value is not numeric.
        ''' </summary>
        Public LimiteResultados As Integer = 1000 'Numero de resultados que se van a mostrar como máximo

        Public SQLCadenaBusquedaEnLDAP As String = String.Empty
        Public Propiedades As String = String.Empty       'Propiedades que se quieren obtener del directorio. 
        ''' <summary>
        ''' Passed to BuscarEnLDap together with the property list; the keys of
        ''' ResultadoUltimaBusqueda are what a row click sends back to ButtonSeleccionar_Click.
        ''' </summary>
        Public PropiedadClave As String = "sAmAccountName" 'Propiedad utilizada para localizar el resultado en el ldap
        Public AccionAlSeleccionarAltaDeUsuario As String = String.Empty
        ''' <summary>
        ''' Keys identify entries and values are cResultItem objects; Nothing means no search has
        ''' been made yet, while an empty Hashtable means the form was cleared.
        ''' </summary>
        Public ResultadoUltimaBusqueda As Hashtable = Nothing     'Resultado de la última búsqueda
    End Class

    Protected WithEvents MiXUACOMPATIBLE As System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents errnoscript As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DynamicStyles As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ScriptsCabecera As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents modalista As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents MyScriptManager As System.Web.UI.ScriptManager
    Protected WithEvents Hidden_IndicativoModal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivCapaOpaca As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaModal As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImgCapaRecarga As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents DivCapaRecarga As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    Protected WithEvents DivFormularioBusqueda As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ButtonBuscar As System.Web.UI.WebControls.Button
    Protected WithEvents ButtonLimpiar As System.Web.UI.WebControls.Button
    Protected WithEvents DivResultados As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivBuscador As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents vista As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ElementoSeleccionado As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HiddenCurrentValueFormXPage As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ButtonSeleccionar As System.Web.UI.WebControls.Button
    Protected WithEvents HiddenDIV_FormularioOculto As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents content As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyBody As System.Web.UI.HtmlControls.HtmlGenericControl

    Public Const LDAPUSER_CONEXION As String = ""   'deberá encontrarse almacenada en la tabla de opciones si se emplea la conexión a ldap
    Public Const LDAPUSER_FORMULARIO_BUSQUEDA As String = ""
    Public Const LDAPUSER_CADENA_BUQUEDA As String = ""
    Public Const LDAPUSER_FORMULARIO_RESULTADO As String = ""

    Private pAux As cWFgesusAux_ = New cWFgesusAux_
    Private Mensaje As String = String.Empty
    Private pRep As cRepositorio = Nothing  'repositorio mostrado
    Private pCForm As cControlFormulario = Nothing 'componente que crea el documento
    Private parametros As String() = New String() {}
    Private nombres As String() = New String() {}
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Property MiCom() As cComunArea
        Get
            If pAux Is Nothing Then Return Nothing
            Return pAux.pb_Com
        End Get
        Set(ByVal value As cComunArea)
            If pAux Is Nothing Then Return
            pAux.pb_Com = value
        End Set
    End Property
    Protected ReadOnly Property BaseDatos() As _Comunes.cbasedatos
        Get
            If MiCom Is Nothing Then Return Nothing
            Return MiCom.BaseDatos
        End Get
    End Property

    ''' <summary>
    ''' The handler is kept inside pAux so that it reaches later postbacks through the session
    ''' together with the rest of the state.
    ''' </summary>
    Protected Property MiLDAP() As _UtilLDAP.cLDAPHandler
        Get
            Return pAux.LdapCnx
        End Get
        Set(ByVal value As _UtilLDAP.cLDAPHandler)
            pAux.LdapCnx = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            pAux.vSesionName = "WFgesus"
            ' On a first visit, state left from an earlier visit is discarded so that a fresh pAux
            ' is used.
            If Not IsPostBack Then
                Session(pAux.vSesionName) = Nothing
                Me.ViewState.Clear()
            End If

            MyBody.Attributes("onload") = ""
            pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/paginas/JSCalendario.js", True, False, True, 0, True)
            cUtilMisc.AplicarconfiguracionPagina(MiCom, Me)

            Dim Cadena_de_Id As String
            Cadena_de_Id = Me.Request.QueryString("id")

            ' When the query string has no id, pRep stays Nothing and the check below redirects.
            If Not (IsNull(Cadena_de_Id)) Then pRep = MiCom.RepositorioXId(Cadena_de_Id, Nothing)

            If Not Es_Una_Estructura_Valida(Cadena_de_Id, pRep) Then
                form1.Controls.Clear()
                cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing), _
                                      Response, Session, "WFInicioform.aspx", True, 0, False)
            End If

            '-----------------
            If Me.IsPostBack Then
                ' Replaces the fresh pAux with the object Page_Unload saved, so settings and the
                ' last search results survive the postback.
                pAux = Me.Session("WFgesus")
                MiCom.BaseDatos.ReAbrir() 'Reabrimos la conexión
            Else
                ' Directory settings are read only on the first request; postbacks rely on the
                ' copy restored from the session.
                If Not InicializarConexionConLDAP(Mensaje) Then
                    MensajeError(Mensaje)
                End If
            End If

            '-----------------
            If pAux.FormularioBusqueda Is Nothing Then
                pAux.FormularioBusqueda = New cCatalogFormulario(MiCom)
                If Not pAux.FormularioBusqueda.LoadXNombre(pAux.NBFormularioBusqueda, Nothing, True, True, MiCom.MiContratoId.ToString, String.Empty, True) Then
                    pAux.FormularioBusqueda = Nothing
                End If
            End If
            CargarControlformulario()

            ' The property lists are private fields and are not kept in the session, so they are
            ' parsed again on each load; ButtonBuscar_Click and ButtonSeleccionar_Click depend on
            ' them.
            parametros = Nothing
            nombres = Nothing
            LeerParametros(pAux.Propiedades, parametros, nombres)
            CrearTablaConResultados(pAux.ResultadoUltimaBusqueda)

            CargarCabeceraInfo()
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, String.Empty, Me.Page, "MyBody")
        End Try

    End Sub

    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        ' Runs after view state is saved and hands the modal layers the controls pAux lists for
        ' that purpose. The session name is then written into a hidden field on the page.
        cUtilModal.GestionDeCamposModales(DivCapaModal, DivCapaOpaca, Hidden_IndicativoModal, Me, pAux.pControlesOcultosParaVisualizarCapaModal, pCForm)
        HiddenCurrentValueFormXPage.Value = pAux.vSesionName

    End Sub


    ''' <summary>
    ''' Unload comes after rendering, so the state saved here includes whatever the click handlers
    ''' changed during this request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Me.Session.Item("WFgesus") = pAux
        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub
    ''' <summary>
    ''' Only repositories of type Estructura are accepted; a missing repository gives False.
    ''' </summary>
    Protected Function Es_Una_Estructura_Valida(ByVal aIdRep As String,
                                    ByVal aRep As cRepositorio) _
                                    As Boolean
        If aRep Is Nothing Then Return False
        Return (aRep.Tipo = cRepositorio.eTipo.Estructura)
    End Function


    Protected Sub CargarCabeceraInfo()
        BarraPrincipal.InicializarCabecera(MiCom, True)
        BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.TabSeleccionado = IIf(IsNull(pRep.Id), "Inicio", "Repositorio" & pRep.Id)
        BarraPrincipal.PintarTabs_(False, String.Empty)
        '-----------
        Header.Title = cUtilMisc.CalcularTituloDePagina(MiCom, pRep)
        Dim Titulo_Pagina As String = String.Empty
        If Not (pRep Is Nothing) Then
            Titulo_Pagina = pRep.TituloExtendido
            ' When there is no extended title, the repository's plain name is used instead.
            If IsNull(Titulo_Pagina) Then Titulo_Pagina = pRep.Nombre
        End If
        BarraPrincipal.TituloContenido = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(MiCom, Titulo_Pagina)
        BarraPrincipal.AniadirTitulo()
        '-----------
    End Sub


    ''' <summary>
    ''' Returns False with a reason in Mensaje when the connection parameters cannot be loaded or
    ''' any step throws. In the first case, the settings after the connection string are left at
    ''' their defaults. For example, a limit option of "250" sets LimiteResultados to 250, and "abc"
    ''' sets it to 100.
    ''' </summary>
    Protected Function InicializarConexionConLDAP(ByRef Mensaje As String) As Boolean
        Try
            'leemos los parámetros definidos en las opciones
            MiLDAP = New cLDAPHandler
            Dim cadenaconexion As String = MiCom.GetOpcionValue("LDAPPLAN_CONEXION")
            If Not MiLDAP.LoadParametros(cadenaconexion, Mensaje) Then
                Return False
            End If

            pAux.NBFormularioBusqueda = MiCom.GetOpcionValue("LDAPPLAN_FORMULARIO_BUSQUEDA")
            cadenaconexion = MiCom.GetOpcionValue("LDAPPLAN_LIMITE_RESULTADOS")
            If IsNumeric(cadenaconexion) Then
                pAux.LimiteResultados = CInt(Val(cadenaconexion))
            Else
                pAux.LimiteResultados = 100
            End If

            pAux.SQLCadenaBusquedaEnLDAP = MiCom.GetOpcionValue("LDAPPLAN_SQL_PARA_BUSQUEDA")
            pAux.Propiedades = MiCom.GetOpcionValue("LDAPPLAN_LISTA_PROPIEDADES")

            pAux.PropiedadClave = MiCom.GetOpcionValue("LDAPPLAN_PROPIEDAD_CLAVE")
            If IsNull(pAux.PropiedadClave) Then pAux.PropiedadClave = "sAmAccountName"

            pAux.AccionAlSeleccionarAltaDeUsuario = MiCom.GetOpcionValue("LDAPPLAN_ACCION_ALTAUSUARIO")
            Return True
        Catch ex As Exception
            Mensaje = "InicializarConexionConLDAP: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses a list such as "sn=Apellido|mail" into directory properties {"sn","mail"} and column
    ''' titles {"Apellido","mail"}. When an item has no "=", its property name doubles as its title.
    ''' An empty string gives one empty entry in each array, and Nothing throws.
    ''' </summary>
    Private Sub LeerParametros(ByVal cadenaconfiguracion As String,
                               ByRef parametros() As String,
                               ByRef nombres() As String)
        Dim list As String() = cadenaconfiguracion.Split("|")

        ReDim parametros(0 To list.Length - 1)
        ReDim nombres(0 To list.Length - 1)

        For i As Integer = 0 To list.Length - 1
            Dim cadena As String = list(i)
            Dim aux As String() = cadena.Split("="c)
            parametros(i) = aux(0).Trim
            If aux.Length > 1 Then
                nombres(i) = aux(1).Trim
            Else
                nombres(i) = parametros(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a header row with an empty 30px column for the select icon, then one translated title
    ''' per name. Rows follow the Hashtable's enumeration order, which is unordered, and stop once
    ''' LimiteResultados rows have been added.
    ''' </summary>
    Protected Sub CrearTablaConResultados(ByVal Resultado As Hashtable)
        Dim Contador As Integer

        Try
            '------------------------------------------------
            'Creamos la tabla donde se van a mostrar los resultados...
            Dim ResultTable As Table = New Table
            ResultTable.Style.Item("margin") = "auto"
            ResultTable.Style.Item("padding-top") = "10px"
            ResultTable.Style.Item("width") = "95%"

            ResultTable.CssClass = " table table-condensed PWTable"
            '------------------------------------------------
            'Añadimos las propiedades
            Dim row As TableHeaderRow
            row = New TableHeaderRow
            ResultTable.Rows.Add(row)
            row.Attributes("class") = " PWTableHeader "
            row.Cells.Add(cUtilMisc.NewHCell("", "30px", " PWTableCellHeader "))
            For Each NCampo As String In nombres
                row.Cells.Add(cUtilMisc.NewHCell(MiCom.GetWord(NCampo, Nothing), "", " PWTableCellHeader "))
            Next
            '---EN pResultado tenemos la lista de resultados ordenados..
            Contador = 0
            ' When no search has been made yet, the method returns before DivResultados is
            ' touched, so the header-only table is never shown.
            If pAux.ResultadoUltimaBusqueda Is Nothing Then Exit Sub
            Dim aClave As String ' clave del resultado seleccionado
            Dim aResultado As cResultItem  'Resultado seleccionado
            For Each aClave In Resultado.Keys
                aResultado = Resultado.Item(aClave)

                If Contador >= pAux.LimiteResultados Then Exit For
                Contador += 1
                Dim rowperfil As New TableRow
                ' The first row gets PWTableRow2, the second PWTableRow1, and so on alternately.
                rowperfil.Attributes("class") = IIf(Contador Mod 2 = 0, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ")

                ResultTable.Rows.Add(rowperfil)
                Dim perfilcell As TableCell = cUtilMisc.NewCell("", "", " PWTableCell ")
                rowperfil.Cells.Add(perfilcell)
                perfilcell.Style("cursor") = "pointer"
                cUtilMisc.faux_set_tooltip(Me, perfilcell, MiCom.GetWord("¬Incorporar Usuario", Nothing), cUtilMisc.TooltipPosition.Right, "")

                '-- Seleccionar para editar el id cuyo resultado se ha mostrado....
                perfilcell.Attributes("onclick") = "javascript:" & _
                            "document.getElementById('ElementoSeleccionado').value='" & HttpUtility.JavaScriptStringEncode(aClave) & "'; " & _
                            "document.getElementById('ButtonSeleccionar').click();"

                Dim imgDoc As New HtmlControls.HtmlImage
                perfilcell.Controls.Add(imgDoc)
                imgDoc.Attributes("class") = " PWicono PWicono_app_celda_tabla "
                imgDoc.Src = cAppIco.UrlIcoXNombre("aniadir_usuario.gif", MiCom)
                For Each Nparam As String In parametros
                    ' A property the entry lacks still gets an empty cell, which keeps every row
                    ' aligned with the header columns.
                    If aResultado.Propiedades.Contains(Nparam) Then
                        rowperfil.Cells.Add(cUtilMisc.NewCell(aResultado.Propiedades(Nparam), "", " PWTableCell "))
                    Else
                        rowperfil.Cells.Add(cUtilMisc.NewCell(String.Empty, "", " PWTableCell "))
                    End If

                Next
            Next
            '------------------------------------------------
            DivResultados.Controls.Clear()
            DivResultados.Controls.Add(ResultTable)

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, String.Empty, Me.Page, "MyBody")
        End Try
    End Sub

    Protected Sub MensajeError(ByVal Mensaje As String)
        cUtilMisc.LogErrorYAlert(Me, Mensaje, MiCom, "WFgesus", Me.Page, "MyBody")
    End Sub


    ''' <summary>
    ''' Dynamic controls have to be created again on every request so that Web2Form can read the
    ''' posted values back into the form.
    ''' </summary>
    Protected Sub CargarControlformulario()
        Try
            If pAux.FormularioBusqueda Is Nothing Then Exit Sub

            pCForm = cUtilForm.CrearControlFormulario_(pAux.FormularioBusqueda, DivFormularioBusqueda, Me, False, MiCom.MiContratoId.ToString, Nothing, False, False, False, False, Nothing, Nothing)

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, String.Empty, Me.Page, "MyBody")
        End Try
    End Sub

    Protected Sub ButtonBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBuscar.Click
        Try
            ' Copies the posted field values into the form object first, so the variable
            ' substitution below sees what the user typed.
            pCForm.Web2Form()

            Dim CadenaBusqueda As String = cUtilSustituirVariables.SustituirVariables(MiCom, pAux.SQLCadenaBusquedaEnLDAP, Nothing, Nothing, Nothing, pAux.FormularioBusqueda, cDatoProceso.eModoSqlValue.Normal, True, True, True, 0)
            Dim csql As New _Comunes.cSelect_(BaseDatos, CadenaBusqueda)
            ' The configured SQL only builds the LDAP filter, which is taken from the first column
            ' of the first row; with no rows the search is skipped and the old results stay.
            If csql.EOF Then Exit Sub

            Dim CadenaABuscar As String = csql.Campo(0).ToString
            Dim i As Integer = 0
            Dim ErrorDesc As String = String.Empty
            Dim Traza As String = String.Empty
            Dim Toptraza As String = MiCom.GetOpcionValue("LDAPPLAN_TRAZA").Trim

            '-- Buscamos
            pAux.ResultadoUltimaBusqueda = MiLDAP.BuscarEnLDap(CadenaABuscar, parametros, pAux.PropiedadClave, ErrorDesc, Traza)

            ' The results are assigned before this check, so the table below is rebuilt even when
            ' the search reports an error.
            If Not IsNull(ErrorDesc) Then
                '-- Ha habido errores
                MiCom.Log("ButtonBuscar_Click:" & ErrorDesc, "ERROR", MiCom.MiDNI.ToString, MiCom.MiEmpleadoObject.Nombre)
                ' Trace lines are logged and appended to the alert only when the LDAPPLAN_TRAZA
                ' option is set to something other than "0". The loop starts at index 1, which
                ' skips the text before the first "^".
                If Not IsNull(Toptraza) And Toptraza <> "0" Then
                    Dim aTraza As String() = Traza.Split("^"c)
                    For i = 1 To aTraza.Length - 1
                        MiCom.Log(aTraza(i), "TRAZA", "", "")
                        ' The literal "\n" gives line breaks inside the alert text, and vbCrLf
                        ' gives them in the log.
                        ErrorDesc &= vbCrLf & "\n------------------------\n" & vbCrLf & aTraza(i)
                    Next
                End If

                MensajeError(MiCom.GetWord("¬Error al buscar en el directorio", Nothing) & ":" & vbCrLf & ErrorDesc)
            End If

            CrearTablaConResultados(pAux.ResultadoUltimaBusqueda)
        Catch ex As Exception
            '-- Ha habido errores
            Me.MensajeError(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Nothing changes unless the form reports that its data was cleared. Then the controls are
    ''' rebuilt and an empty Hashtable yields a table with headers only.
    ''' </summary>
    Protected Sub ButtonLimpiar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLimpiar.Click
        If pAux.FormularioBusqueda Is Nothing Then Exit Sub
        If pAux.FormularioBusqueda.LimpiarDatosDelFormulario(False) Then
            pCForm.ReConstruirControl(False, True, False)

            pAux.ResultadoUltimaBusqueda = New Hashtable
            DivResultados.Controls.Clear()
            CrearTablaConResultados(pAux.ResultadoUltimaBusqueda)
        End If
    End Sub

    ''' <summary>
    ''' The action template is expanded for the user's profile before the key is checked; a key that
    ''' is not among the last results ends the handler without running anything.
    ''' </summary>
    Protected Sub ButtonSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSeleccionar.Click
        Dim AClave As String = Me.ElementoSeleccionado.Value
        Dim Cadena As String = cUtilSustituirVariables.SustituirVariables_Perfil(MiCom, pAux.AccionAlSeleccionarAltaDeUsuario)

        If Not pAux.ResultadoUltimaBusqueda.Contains(AClave) Then Exit Sub
        Dim resultado As _UtilLDAP.cResultItem = pAux.ResultadoUltimaBusqueda.Item(AClave)

        ' Each [@LDAP!prop] marker in the SQL is replaced, regardless of case, with the entry's
        ' value quoted as a SQL literal, doubling any single quotes; for example O'Neil becomes
        ' 'O''Neil'. Properties the entry lacks become null.
        For Each Nparam As String In parametros
            Dim CadCampo As String = "[@LDAP!" & Nparam & "]"
            If resultado.Propiedades.Contains(Nparam) Then
                Cadena = Replace(Cadena, CadCampo, "'" & resultado.Propiedades.Item(Nparam).Replace("'", "''") & "'", 1, -1, CompareMethod.Text)
            Else
                Cadena = Replace(Cadena, CadCampo, "null", 1, -1, CompareMethod.Text)
            End If
        Next

        ' The action query must return at least one row; those rows are passed to the result
        ' executor, which applies the functions they describe to the page and its form.
        Dim csql As New _Comunes.cSelect_(BaseDatos, Cadena)
        If csql.EOF Then Exit Sub

        Dim CalculoAccionResultados As cCalculoAccionResultados
        CalculoAccionResultados = New cCalculoAccionResultados(MiCom.BaseDatos, csql)

        Dim Ex As New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(pCForm, Me)
        Dim Gen As String = String.Empty
        Ex.EjecutarFuncionesResultado(CalculoAccionResultados, Gen)
        Exit Sub
    End Sub


End Class
