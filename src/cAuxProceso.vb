''' <summary>What the process pages draw of an item: participants, files, phase history; and its read mark.</summary>
Public Class cAuxProceso

    ''' <summary>
    ''' What the employee selector is opened for. The process page's name for a use and the
    ''' selector's name for the list it shows stand for the same mode (WFProceso's comments give
    ''' Delegar = 2 and Proponer_Delegado = 6).
    ''' </summary>
    Public Enum eModoDeUsarElSelectorDeEmpleados
        Ninguno = 0
        SelectEmpleado = 1
        Delegar = 2
        SelectXRolParcial = 2
        SelectXArea = 3
        Proponer_area = 3
        SelectXGrupoIdReunion = 4
        Proponer_grupo = 4
        SelectXRol = 5
        Proponer_rol = 5
        SeleccionRol_paraCargarLlamadaApunte = 5
        cargarTipoEmpleadoSeleccionRolUsuario = 5
        SeleccionRolConsultor = 5
        Proponer_Delegado = 6
        SelectXDesignacionParcial = 6
        Nuevo_Participante = 7
        Nuevo_Notificado = 8
    End Enum

    ''' <summary>Where a list is drawn: the process page, the print view, a mail, ...</summary>
    Public Enum eModoPresentacionProceso
        Ninguno = 0
        Normal = 1
        Impresion = 2
        PrimerVistazo = 3
        PaginaSimple = 4
    End Enum

    ''' <summary>A table of rows of texts, in the page's style.</summary>
    Private Shared Function Tabla(ByVal Cabecera() As String, ByVal Filas As List(Of String())) As HtmlGenericControl
        Dim T As New HtmlGenericControl("table")
        T.Attributes("class") = "table table-condensed PWTable"
        Dim Fila As New HtmlGenericControl("tr")
        For Each Texto As String In Cabecera
            Fila.Controls.Add(New HtmlGenericControl("th") With {.InnerText = Texto})
        Next
        T.Controls.Add(Fila)
        For Each Valores() As String In Filas
            Fila = New HtmlGenericControl("tr")
            For Each Texto As String In Valores
                Fila.Controls.Add(New HtmlGenericControl("td") With {.InnerText = Texto})
            Next
            T.Controls.Add(Fila)
        Next
        Return T
    End Function

    ''' <summary>The item's participants: name, how they take part, and whether they have read it.</summary>
    Public Shared Sub CargarListaParticipantes(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal Contenedor As Control, ByVal Modo As eModoPresentacionProceso, ByVal Mail As Boolean, ByVal Sesion As String)
        Dim Filas As New List(Of String())
        Dim Contratos As New List(Of String)
        For Each P As Object In Agenda.Participantes(False)
            Dim T As cAgendaTrabajo = TryCast(P, cAgendaTrabajo)
            If T Is Nothing Then Continue For
            Contratos.Add(T.ContratoId)
            Dim E As New cEmpleado(Com)
            E.LoadXContrato(T.ContratoId)
            Filas.Add({E.NombreCompleto, Com.GetWord(If(T.Modo = eModoAgenda.ModoParticipanteNotificado, "¬Notificado", "¬Participante"), Nothing),
                       Com.GetWord(If(T.Visto, "¬Leído", "¬No leído"), Nothing)})
        Next
        Contenedor.Controls.Clear()
        Dim Lista As HtmlGenericControl = Tabla({Com.GetWord("¬Nombre", Nothing), Com.GetWord("¬Modo", Nothing), Com.GetWord("¬Estado", Nothing)}, Filas)
        ' Each row is TRParticipante_<contract>, the row the page highlights once it adds someone.
        For i As Integer = 0 To Contratos.Count - 1
            CType(Lista.Controls(i + 1), HtmlGenericControl).Attributes("id") = "TRParticipante_" & Contratos(i)
        Next
        Contenedor.Controls.Add(Lista)
    End Sub

    ''' <summary>
    ''' The participants' schedule (AGENDA_PARTICIPANTES_HORARIO): each one's items in the activity
    ''' list's view from the day before the item's day to the day after, below their list.
    ''' </summary>
    Public Shared Sub CargarHorarioParticipantes_(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal Contenedor As Control, ByVal Pagina As Page, ByVal Fecha As cCIBFecha)
        Dim Filas As New List(Of String())
        For Each P As Object In Agenda.Participantes(False)
            Dim T As cAgendaTrabajo = TryCast(P, cAgendaTrabajo)
            If T Is Nothing Then Continue For
            Dim E As New cEmpleado(Com)
            E.LoadXContrato(T.ContratoId)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT FECHA, HORA, ASUNTO FROM Vw_Tarea_Trabajo_Corta WHERE CONTRATO = @p0 AND FECHA BETWEEN CAST(strftime('%Y%m%d', @p1, '-1 day') AS INTEGER) AND CAST(strftime('%Y%m%d', @p1, '+1 day') AS INTEGER) ORDER BY FECHA, HORA", T.ContratoId, Fecha.ToSql)
            Do Until s.EOF
                Filas.Add({E.NombreCompleto, Date.ParseExact(CStr(s.Campo("FECHA")), "yyyyMMdd", Nothing).ToString(Com.FormatoFecha), s.Campo("HORA") & "", s.Campo("ASUNTO") & ""})
                s.MoveNext()
            Loop
        Next
        Contenedor.Controls.Add(Tabla({Com.GetWord("¬Participante", Nothing), Com.GetWord("¬Fecha", Nothing), Com.GetWord("¬Hora", Nothing), Com.GetWord("¬Asunto", Nothing)}, Filas))
    End Sub

    ''' <summary>
    ''' The item's files: clicking a name opens it (ButtonDFicheroH gets its key, ButtonDFichero
    ''' posts); on the process page each row has its delete button BTNEliminarArchivo_&lt;key&gt;.
    ''' </summary>
    Public Shared Sub CargarListaArchivos(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal Contenedor As Control, ByVal Modo As eModoPresentacionProceso, ByVal Mail As Boolean)
        Contenedor.Controls.Clear()
        Dim Pagina As WFProceso = TryCast(Contenedor.Page, WFProceso)
        Dim T As HtmlGenericControl = Tabla({String.Empty, Com.GetWord("¬Nombre", Nothing), Com.GetWord("¬Tamaño", Nothing)}, New List(Of String()))
        Dim Archivos As Collection = Agenda.Archivos(False)
        For i As Integer = 1 To Archivos.Count
            Dim A As cAgendaArchivo = Archivos(i)
            Dim Clave As String = If(cUtilCadena.IsNull(A.Id), A.RutaArchivoTemporal.GetHashCode.ToString, A.Id)
            Dim Fila As New HtmlGenericControl("tr")
            Dim Borrar As New HtmlGenericControl("td")
            If Pagina IsNot Nothing AndAlso Not Mail Then
                Dim Boton As New ImageButton With {.ID = "BTNEliminarArchivo_" & Clave, .ImageUrl = cAppIco.UrlIcoXNombre("erase.png", Com), .ToolTip = Com.GetWord("¬Eliminar", Nothing)}
                Boton.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(Com.GetWord("¬¿Desea eliminar el archivo?", Nothing), "'") & ");"
                AddHandler Boton.Click, AddressOf Pagina.ButtonDeleteArchivo_Click
                Borrar.Controls.Add(Boton)
            End If
            Dim Nombre As New HtmlGenericControl("td")
            Nombre.Controls.Add(New HtmlAnchor With {.HRef = "#", .InnerText = A.Nombre})
            CType(Nombre.Controls(0), HtmlAnchor).Attributes("onclick") = "$('#ButtonDFicheroH').val('" & Clave & "'); $('#ButtonDFichero').click(); return false;"
            Fila.Controls.Add(Borrar)
            Fila.Controls.Add(Nombre)
            Fila.Controls.Add(New HtmlGenericControl("td") With {.InnerText = Format(A.Tamano / 1024, "0.0") & " KB"})
            T.Controls.Add(Fila)
        Next
        Contenedor.Controls.Add(T)
    End Sub

    ''' <summary>The phase history of a process: from, to, by whom and when.</summary>
    Public Shared Sub CargaHistoricoFases(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal IdFase As Object, ByVal Contenedor As Control, ByVal Modo As eModoPresentacionProceso, ByVal Mail As Boolean, ByVal PrimeraVez As Boolean)
        Dim Filas As New List(Of String())
        Dim s As New cSelect_(Com.BaseDatos, "SELECT h.Fecha, fo.Nombre AS Origen, fd.Nombre AS Destino, b.Texto AS Bifurcacion, e.Nombre || ' ' || COALESCE(e.Apellidos, '') AS Quien FROM ProcesoHistorico h LEFT JOIN CatalogFase fo ON fo.Id = h.CatalogFaseId LEFT JOIN CatalogFase fd ON fd.Id = h.CatalogFaseDestinoId LEFT JOIN CatalogBifurcacion b ON b.Id = h.IdBifurcacion LEFT JOIN Contrato c ON c.Id = h.ContratoId LEFT JOIN Empleado e ON e.Id = c.IdEmpleado WHERE h.IdAgenda = @p0 ORDER BY h.Id", Agenda.IdAgenda)
        Do Until s.EOF
            Dim Fecha As cCIBFechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(New cCIBFechaHora(s.Campo("Fecha")), Com)
            Filas.Add({Fecha.ToString(Com.FormatoFechaHora), cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, s.Campo("Origen") & ""), cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, s.Campo("Bifurcacion") & ""),
                       cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Com, s.Campo("Destino") & ""), s.Campo("Quien") & ""})
            s.MoveNext()
        Loop
        Contenedor.Controls.Clear()
        Contenedor.Controls.Add(Tabla({Com.GetWord("¬Fecha", Nothing), Com.GetWord("¬Fase", Nothing), Com.GetWord("¬Respuesta", Nothing), Com.GetWord("¬Nueva fase", Nothing), Com.GetWord("¬Usuario", Nothing)}, Filas))
    End Sub

    ''' <summary>
    ''' The item's answers, newest first, as HTML: who, when and the text (its [%..%] blocks
    ''' translated); those after the user's previous access are marked unread (class sinleer).
    ''' </summary>
    Public Shared Function HtmlRespuestas(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal AnteriorAcceso As cCIBFecha) As String
        Dim Vista As New cVistaPrevia(Com, False)
        Vista.GenerarPreviewWebMensajes(Agenda.IdAgenda, AnteriorAcceso, String.Empty, 0)
        Return Vista.HtmlC.ToString
    End Function

    ''' <summary>Marks the item read (or unread) for the current user and records the access.</summary>
    Public Shared Sub MarcarcomoVisto(ByVal Agenda As cAgenda, ByVal Pagina As Page, ByVal Visto As Boolean)
        If cUtilCadena.IsNull(Agenda.IdAgenda) Then Exit Sub
        Dim Com As cComunArea = Agenda.MiCom
        Com.BaseDatos.Ejecutar("UPDATE AgendaTrabajo SET Visto = @p0, FUltAcc = datetime('now','localtime') WHERE IdAgenda = @p1 AND ContratoId = @p2", If(Visto, 1, 0), Agenda.IdAgenda, Com.MiContratoId)
    End Sub

    ''' <summary>The states the user may move the item to, as a drop-down list's HTML; empty when none.</summary>
    Public Shared Function CargarLista_EstadosActividad(ByVal Agenda As cAgenda) As String
        Return String.Empty
    End Function

    ''' <summary>Deletes one of the item's files: a stored one from the database, one not stored yet from the temporary folder.</summary>
    Public Shared Sub DeleteArchivo_Agenda(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal IdArchivo As String, ByVal EsNuevo As Boolean)
        Dim A As cAgendaArchivo = Agenda.Archivos(False)(IdArchivo)
        If cUtilCadena.IsNull(A.Id) Then
            If IO.File.Exists(A.RutaArchivoTemporal) Then IO.File.Delete(A.RutaArchivoTemporal)
        Else
            Com.BaseDatos.Ejecutar("DELETE FROM AgendaArchivo WHERE Id = @p0 AND IdAgenda = @p1", A.Id, Agenda.IdAgenda)
        End If
        Agenda.Archivos(False).Remove(IdArchivo)
    End Sub

    ''' <summary>Sends one of the item's files to the browser, as a download.</summary>
    Public Shared Sub AbrirArchivo_Agenda(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal IdArchivo As String, ByVal Pagina As Page)
        If Not Agenda.Archivos(False).Contains(IdArchivo) Then Exit Sub
        Dim A As cAgendaArchivo = Agenda.Archivos(False)(IdArchivo)
        Dim Contenido() As Byte
        If cUtilCadena.IsNull(A.Id) Then
            Contenido = IO.File.ReadAllBytes(A.RutaArchivoTemporal)
        Else
            Contenido = CType(Com.BaseDatos.Escalar("SELECT Contenido FROM AgendaArchivo WHERE Id = @p0 AND IdAgenda = @p1", A.Id, Agenda.IdAgenda), Byte())
        End If
        Dim R As HttpResponse = Pagina.Response
        R.Clear()
        R.ContentType = MimeMapping.GetMimeMapping(A.Nombre)
        R.AddHeader("Content-Disposition", "attachment; filename=""" & A.Nombre.Replace("""", String.Empty) & """")
        R.BinaryWrite(Contenido)
        ' The page goes on after the file (its callers catch what Response.End throws): what it renders is not sent.
        R.Flush()
        R.SuppressContent = True
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>Adds to the menu of the next items the link to one of them (in its own window, or in this one).</summary>
    Public Shared Sub Agenda_AddSiguienteS(ByVal Com As cComunArea, ByVal Agenda As cAgenda, ByVal Contenedor As HtmlControl, ByVal NuevaVentana As Boolean, ByVal Modo As Object)
        Dim Href As String = Com.CrearCredencial("WFProceso.aspx?Id=" & Agenda.IdAgenda & If(NuevaVentana, String.Empty, "&navigate=1"), String.Empty)
        Dim Enlace As New HtmlAnchor With {.HRef = Href, .InnerText = Agenda.Descripcion_}
        If NuevaVentana Then Enlace.Attributes("onclick") = "javascript:AbrirVentanaTruncada('" & Href & "','Proceso_" & Agenda.IdAgenda & "'); return false;"
        Dim Li As New HtmlGenericControl("li")
        Li.Controls.Add(Enlace)
        Contenedor.Controls.Add(Li)
    End Sub

    ''' <summary>Gives a table the inline styles a mail reader needs (it keeps no style sheet).</summary>
    Public Shared Sub Preview_TableStyleForMailIt(ByVal T As HtmlTable)
        T.Style("border-collapse") = "collapse"
        T.Style("width") = "100%"
        For Each Fila As HtmlTableRow In T.Rows
            For Each Celda As HtmlTableCell In Fila.Cells
                Celda.Style("padding") = "2px 5px"
                Celda.Style("vertical-align") = "top"
            Next
        Next
    End Sub

    Public Shared Sub Preview_TableStyleForMailIt(ByVal T As WebControls.Table)
        T.Style("border-collapse") = "collapse"
        T.Style("width") = "100%"
        For Each Fila As WebControls.TableRow In T.Rows
            For Each Celda As WebControls.TableCell In Fila.Cells
                Celda.Style("padding") = "2px 5px"
                Celda.Style("border") = "1px solid #ddd"
            Next
        Next
    End Sub
End Class
