Namespace _Apunte

    ''' <summary>
    ''' A form drawn on a page: a table of its fields' titles and values, read-only (text) or
    ''' editable (inputs). With a change marker (hidden field), editing a value fills it.
    ''' </summary>
    Partial Public Class cControlFormulario
        Inherits HtmlGenericControl
        Implements INamingContainer

        Public pFormulario As cCatalogFormulario
        Public SoloLectura As Boolean
        Public MostrarTitulo As Boolean
        ''' <summary>The form has its own Guardar, which stores the record.</summary>
        Public ConBotonGuardar As Boolean
        Private pTocado As HiddenField

        Public Sub New(ByVal Formulario As cCatalogFormulario, ByVal aSoloLectura As Boolean, ByVal Tocado As HiddenField, ByVal aMostrarTitulo As Boolean)
            MyBase.New("div")
            pFormulario = Formulario
            SoloLectura = aSoloLectura
            pTocado = Tocado
            MostrarTitulo = aMostrarTitulo
            EnableViewState = False
            Attributes("class") = "PWFormulario"
        End Sub

        ''' <summary>The id of a field's control.</summary>
        Private Shared Function IdCampo(ByVal Campo As cCatalogProcesoCampo) As String
            Return "Campo_" & Campo.Nombre.Replace(".", "_")
        End Function

        ''' <summary>Draws the fields with the form's current values.</summary>
        Friend Sub ConstruirCampos()
            Controls.Clear()
            Dim Com As cComunArea = pFormulario.MiCom
            If MostrarTitulo Then
                Controls.Add(New HtmlGenericControl("h4") With {.InnerText = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, pFormulario.Titulo)})
            End If
            ' Plain elements: Mono indents what HtmlTable holds, which would put tabs in a textarea's value.
            Dim T As New HtmlGenericControl("table")
            T.Attributes("class") = "table table-condensed PWTable"
            If pFormulario.Disposicion = "PA" Then
                ' Positioned layout: each field (title and value) where the designer put it.
                Dim Lienzo As New HtmlGenericControl("div")
                Lienzo.Attributes("class") = "PWFormularioPA"
                Lienzo.Style("position") = "relative"
                Dim Alto As Integer = 0
                For Each Campo As cCatalogProcesoCampo In pFormulario.CamposFormulario
                    Dim Caja As New HtmlGenericControl("div")
                    Caja.Style("position") = "absolute" : Caja.Style("left") = Campo.X & "px" : Caja.Style("top") = Campo.Y & "px"
                    Caja.Style("width") = If(Campo.Ancho > 0, Campo.Ancho, 300) & "px"
                    Caja.Controls.Add(New HtmlGenericControl("label") With {.InnerText = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, Campo.Titulo)})
                    Caja.Controls.Add(ControlDelCampo(Campo))
                    Lienzo.Controls.Add(Caja)
                    Alto = Math.Max(Alto, Campo.Y + 80)
                Next
                Lienzo.Style("height") = Alto & "px"
                Controls.Add(Lienzo)
                BotonGuardarPropio(Com)
                Exit Sub
            End If
            For Each Campo As cCatalogProcesoCampo In pFormulario.CamposFormulario
                Dim Fila As New HtmlGenericControl("tr")
                Dim Etiqueta As New HtmlGenericControl("td") With {.InnerText = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, Campo.Titulo)}
                Etiqueta.Attributes("class") = "PWLabel"
                Dim Celda As New HtmlGenericControl("td")
                Celda.Controls.Add(ControlDelCampo(Campo))
                Fila.Controls.Add(Etiqueta)
                Fila.Controls.Add(Celda)
                T.Controls.Add(Fila)
            Next
            Controls.Add(T)
            BotonGuardarPropio(Com)
        End Sub

        Private Sub BotonGuardarPropio(ByVal Com As cComunArea)
            If Not ConBotonGuardar OrElse SoloLectura Then Exit Sub
            Dim Guardar As New Button With {.ID = "BotonGuardar", .Text = Com.GetWord("¬Guardar", Nothing), .CssClass = "btn btn-default PWButton"}
            AddHandler Guardar.Click, Sub() VolcarDatosYGuardar_(String.Empty, String.Empty, True, False, False, True)
            Controls.Add(Guardar)
        End Sub

        Private Function ControlDelCampo(ByVal Campo As cCatalogProcesoCampo) As Control
            Dim AlCambiar As String = If(pTocado Is Nothing, Nothing, "document.getElementById('" & pTocado.ClientID & "').value='1';")
            If Campo.Tipo = cCatalogProcesoCampo.eTipoCampo.Casilla Then
                Dim Casilla As New CheckBox With {.ID = IdCampo(Campo), .Checked = (Campo.Valor = "1"), .Enabled = Not SoloLectura}
                If Not SoloLectura AndAlso AlCambiar IsNot Nothing Then Casilla.InputAttributes("onchange") = AlCambiar
                Return Casilla
            End If
            If SoloLectura Then
                Dim Texto As New HtmlGenericControl("span") With {.ID = IdCampo(Campo)}
                Texto.InnerHtml = HttpUtility.HtmlEncode(Campo.Valor).Replace(vbCrLf, "<br/>").Replace(vbLf, "<br/>")
                Return Texto
            End If
            Dim Caja As TextBox = If(Campo.Tipo = cCatalogProcesoCampo.eTipoCampo.TextoLargo, New cCajaTextoLargo, New TextBox)
            Caja.ID = IdCampo(Campo) : Caja.Text = Campo.Valor : Caja.CssClass = "form-control"
            If Campo.Tipo = cCatalogProcesoCampo.eTipoCampo.TextoLargo Then Caja.TextMode = TextBoxMode.MultiLine : Caja.Rows = 4
            If AlCambiar IsNot Nothing Then Caja.Attributes("onchange") = AlCambiar
            Return Caja
        End Function

        ''' <summary>
        ''' Draws the form, then its GetForm&lt;NombreControl&gt;(): the fields' values by name, as an
        ''' asynchronous button sends them (none when read-only, as Web2Form takes none).
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            Dim Valores As New List(Of String)
            If Not SoloLectura Then
                For Each Campo As cCatalogProcesoCampo In pFormulario.CamposFormulario
                    Dim C As Control = FindControl(IdCampo(Campo))
                    Valores.Add(cUtilCadena.Str2JavascriptParametro(Campo.Nombre) & ":" & If(TypeOf C Is CheckBox, "($('#" & C.ClientID & "').prop('checked')?'1':'0')", "$('#" & C.ClientID & "').val()"))
                Next
            End If
            writer.Write("<script type=""text/javascript"">function GetForm" & ID & "(){return {" & String.Join(",", Valores) & "};}</script>")
        End Sub

        ''' <summary>Takes the posted values into the form's fields (nothing to take when read-only).</summary>
        Public Function Web2Form(Optional ByRef Mensaje As String = Nothing, Optional ByVal Reservado As Boolean = False) As Boolean
            If SoloLectura Then Return True
            Dim Datos As Collections.Specialized.NameValueCollection = Page.Request.Form
            For Each Campo As cCatalogProcesoCampo In pFormulario.CamposFormulario
                Dim C As Control = FindControl(IdCampo(Campo))
                If TypeOf C Is CheckBox Then
                    Campo.Valor = If(Datos(C.UniqueID) Is Nothing, "0", "1")
                    CType(C, CheckBox).Checked = (Campo.Valor = "1")
                ElseIf TypeOf C Is TextBox AndAlso Datos(C.UniqueID) IsNot Nothing Then
                    Campo.Valor = Datos(C.UniqueID)
                    CType(C, TextBox).Text = Campo.Valor
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Takes the posted values and saves the record (IdRegistro, when given, names it). On
        ''' failure CadenaError tells why, shown to the user with MostrarErrores; on success
        ''' LimpiarTocado empties the change marker.
        ''' </summary>
        Public Function VolcarDatosYGuardar_(ByVal IdRegistro As String, ByRef CadenaError As String, ByVal MostrarErrores As Boolean, ByVal Reservado As Boolean,
                                             ByVal Reservado2 As Boolean, ByVal LimpiarTocado As Boolean) As Boolean
            If Not Web2Form(CadenaError) Then Return False
            If cUtilCadena.IsNotNull(IdRegistro) Then pFormulario.IdRegistroDatos = IdRegistro
            If pFormulario.GuardarDatosDelFormulario(CadenaError) Then
                If LimpiarTocado AndAlso pTocado IsNot Nothing Then pTocado.Value = String.Empty
                Return True
            End If
            If MostrarErrores Then LogErrorYAlert(Me, pFormulario.MiCom.GetWord("¬Error al guardar el formulario", Nothing) & ": " & CadenaError, pFormulario.MiCom, "cControlFormulario.VolcarDatosYGuardar_", Page, "MyBody")
            Return False
        End Function

        ''' <summary>
        ''' Draws the form again: with RecargarDatos the record is read again from the database
        ''' (unsaved values are lost), with RecargarEstructura the fields from the catalogue;
        ''' LimpiarTocado empties the change marker.
        ''' </summary>
        Public Sub ReConstruirControl(ByVal RecargarDatos As Boolean, ByVal RecargarEstructura As Boolean, ByVal LimpiarTocado As Boolean)
            If RecargarEstructura Then pFormulario.CargarEstructuraFormulario(True, Nothing)
            If RecargarDatos Then pFormulario.CargarDatosDelformularioXId(pFormulario.IdRegistroDatos, False, False, False)
            If LimpiarTocado AndAlso pTocado IsNot Nothing Then pTocado.Value = String.Empty
            ConstruirCampos()
        End Sub
    End Class
End Namespace

Namespace _Apunte
    ''' <summary>
    ''' A multi-line text box that renders on its own: a page's HtmlTable indents what it holds,
    ''' and that indentation would go into the text area's value.
    ''' </summary>
    Public Class cCajaTextoLargo
        Inherits TextBox

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim Texto As New IO.StringWriter
            MyBase.Render(New HtmlTextWriter(Texto, String.Empty))
            writer.Write(Texto.ToString)
        End Sub
    End Class
End Namespace
