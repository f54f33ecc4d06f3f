Namespace _Apunte

    ''' <summary>The audit log: who did what to which object, and when (table Auditoria).</summary>
    Public Module cAuditoria
        Public Enum eAuditoriaAccion
            Consulta = 1
            Visualizar = 2
            Acceso = 3
            Visita = 4
            OK_AL_GUARDAR_FORMULARIO = 5
            ERROR_AL_GUARDAR_FORMULARIO = 6
            ProcesoEliminado = 7
            Seleccionaunaopcion = 8
        End Enum

        Private Sub Escribir(ByVal Com As cComunArea, ByVal Accion As eAuditoriaAccion, ByVal Objeto As String, ByVal IdObjeto As String, ByVal Descripcion As String, ByVal Nivel As Object)
            Com.BaseDatos.Ejecutar("INSERT INTO Auditoria (Fecha, IdContrato, Accion, Objeto, IdObjeto, Descripcion, Nivel) VALUES (datetime('now','localtime'), @p0, @p1, @p2, @p3, @p4, @p5)",
                                   Com.MiContratoId, CInt(Accion), Objeto, IdObjeto, Descripcion, Nivel)
        End Sub

        ''' <summary>The user opened the start page.</summary>
        Public Sub LogAudit_Inicio_(ByVal Com As cComunArea, ByVal Accion As eAuditoriaAccion, ByVal Nivel As Integer)
            Escribir(Com, Accion, "Inicio", Nothing, Nothing, Nivel)
        End Sub

        ''' <summary>Something happened on a process item: its form (or button) and a description.</summary>
        Public Sub LogAudit_Proceso_(ByVal Com As cComunArea, ByVal Proceso As cProceso, ByVal Accion As eAuditoriaAccion, ByVal Bifurcacion As cCatalogProcesoRespuesta,
                                     ByVal Formulario As cCatalogFormulario, ByVal Tipo As Object, ByVal Mensaje As String)
            Escribir(Com, Accion, "Proceso", If(Proceso Is Nothing, Nothing, CStr(Proceso.AgendaId)),
                     If(Formulario Is Nothing, String.Empty, Formulario.Nombre) & If(Bifurcacion Is Nothing, String.Empty, " [" & Bifurcacion.Id & "]") & If(Tipo Is Nothing, String.Empty, " (" & CStr(Tipo) & ")") & If(cUtilCadena.IsNull(Mensaje), String.Empty, ": " & Mensaje), Nothing)
        End Sub

        ''' <summary>The user opened the organisation chart.</summary>
        Public Sub LogAudit_Organigrama_(ByVal Com As cComunArea, ByVal Accion As eAuditoriaAccion, ByVal Descripcion As String)
            Escribir(Com, Accion, "Organigrama", Nothing, Descripcion, Nothing)
        End Sub

        ''' <summary>The user selected an area of the organisation chart.</summary>
        Public Sub LogAudit_OrganigramaNodeClick_(ByVal Com As cComunArea, ByVal Accion As eAuditoriaAccion, ByVal IdArea As String, ByVal Nombre As String)
            Escribir(Com, Accion, "Organigrama", IdArea, Nombre, Nothing)
        End Sub

        ''' <summary>The user selected a node of a repository's tree.</summary>
        Public Sub LogAudit_RepositorioArbolNodeClick_(ByVal Rep As cRepositorio, ByVal Accion As eAuditoriaAccion, ByVal Nodo As cRespositorioNodo, ByVal InfoEd As cRepositorioInfoEdicion)
            Escribir(Rep.MiCom, Accion, "Repositorio", Rep.Id, Nodo.clave & ": " & Nodo.Texto, If(InfoEd Is Nothing, Nothing, CObj(CInt(InfoEd.Edicion))))
        End Sub

        ''' <summary>The user opened a repository; the level is its edit level when known.</summary>

        Public Sub LogAudit_Repositorio_(ByVal Rep As cRepositorio, ByVal Accion As eAuditoriaAccion, ByVal InfoEd As cRepositorioInfoEdicion)
            ' A page left for an unknown repository (under Mono its redirect does not stop it) has none.
            If Rep Is Nothing Then Exit Sub
            Escribir(Rep.MiCom, Accion, "Repositorio", Rep.Id, Rep.Nombre, If(InfoEd Is Nothing, Nothing, CObj(CInt(InfoEd.Edicion))))
        End Sub
    End Module
End Namespace
