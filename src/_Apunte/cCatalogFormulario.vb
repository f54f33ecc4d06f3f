Namespace _Apunte

    ''' <summary>
    ''' A form of the form catalogue: its definition (name, title, fields) and one record's data.
    ''' Each field keeps its value in Tabla.Columna of the row whose Id is the record id.
    ''' </summary>
    <Serializable()> Partial Public Class cCatalogFormulario
        Public Nombre As String = String.Empty
        Public Titulo As String = String.Empty
        ''' <summary>The record shown; empty for a new one.</summary>
        Public IdRegistroDatos As String = String.Empty
        ''' <summary>The layout: "R" responsive (a row a field), "PA" positioned (each field at its X, Y).</summary>
        Public Disposicion As String = "R"
        ''' <summary>The record the shown one hangs from (a tree repository's parent node).</summary>
        Public IdRegistroDatosPadre As String = String.Empty
        ''' <summary>The form is drawn read-only whatever its page asks.</summary>
        Public Formulario_Renderizado_En_Solo_Lectura As Boolean
        ''' <summary>The fields in order (cCatalogProcesoCampo), keyed by name.</summary>
        Public CamposFormulario As New Collection
        Protected pCom As cComunArea
        Private pEsquema As cSys_EsquemaXMLBase

        ''' <summary>How far a form is loaded: known by name, definition read, fields read.</summary>
        Public Enum eEstadoDeCargaDelFormulario
            SinCargar = 0
            CabeceraCargada = 1
            InformacionCargada = 2
            CargadoSoloUnNodoXML = 3
            EstructuraFormularioCargada = 4
        End Enum

        Public EstadoDecarga As eEstadoDeCargaDelFormulario = eEstadoDeCargaDelFormulario.SinCargar

        ''' <summary>How a form is laid out: in a dialog, or responsive in the process page.</summary>
        Public Enum eModoRenderizacion
            Dialogo = 0
            Responsive_WorkFlow = 1
        End Enum


        Public ReadOnly Property MiCom As cComunArea
            Get
                Return pCom
            End Get
        End Property

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>
        ''' Loads the form's name and title (from the schema when one is given, else the database);
        ''' with CargarEstructura its fields, with CargarDatos the record IdRegistro. False when the
        ''' form does not exist.
        ''' </summary>
        Public Function LoadXNombre(ByVal aNombre As String, ByVal Esquema As cSys_EsquemaXMLBase, Optional ByVal CargarEstructura As Boolean = False, Optional ByVal CargarDatos As Boolean = False,
                                    Optional ByVal IdRegistro As String = "", Optional ByVal Reservado As String = "", Optional ByVal Reservado2 As Boolean = False) As Boolean

            If cUtilCadena.IsNull(aNombre) Then Return False
            pEsquema = Esquema
            If Esquema Is Nothing Then
                Dim s As New cSelect_(pCom.BaseDatos, "SELECT Nombre, Titulo, Disposicion FROM Formulario WHERE Nombre = @p0", aNombre)
                If s.EOF Then Return False
                Nombre = s.Campo("Nombre") : Titulo = s.Campo("Titulo") & "" : Disposicion = If(s.Campo("Disposicion") & "" = "PA", "PA", "R")
            Else
                Dim Nodo As System.Xml.XmlElement = Esquema.Formulario(aNombre)
                If Nodo Is Nothing Then Return False
                Nombre = aNombre : Titulo = Nodo.GetAttribute("Titulo")
            End If
            EstadoDecarga = eEstadoDeCargaDelFormulario.InformacionCargada
            If CargarEstructura Then CargarEstructuraFormulario(False, Nothing)
            If CargarDatos Then CargarDatosDelformularioXId(IdRegistro, False, False, False)
            Return True
        End Function

        ''' <summary>Loads the fields from the catalogue (or the schema LoadXNombre used); with MantenerValores the fields keep the values they had.</summary>
        Public Sub CargarEstructuraFormulario(ByVal MantenerValores As Boolean, ByVal Esquema As cSys_EsquemaXMLBase)
            If Esquema Is Nothing Then Esquema = pEsquema
            Dim Anteriores As Collection = CamposFormulario
            CamposFormulario = New Collection
            Dim Tabla As DataTable
            If Esquema Is Nothing Then
                Tabla = pCom.BaseDatos.Tabla("SELECT Nombre, Titulo, Tipo, Tabla, Columna, X, Y, Ancho FROM FormularioCampo WHERE Formulario = @p0 ORDER BY Orden, Id", Nombre)
            Else
                Tabla = Esquema.Campos(Nombre)
            End If
            For Each Fila As DataRow In Tabla.Rows
                Dim Campo As New cCatalogProcesoCampo With {.Nombre = Fila("Nombre"), .Titulo = Fila("Titulo") & "", .Tipo = CInt(Fila("Tipo")), .Tabla = Fila("Tabla"), .Columna = Fila("Columna")}
                If Tabla.Columns.Contains("X") Then Campo.X = Val(Fila("X") & "") : Campo.Y = Val(Fila("Y") & "") : Campo.Ancho = Val(Fila("Ancho") & "")
                If MantenerValores AndAlso Anteriores.Contains(Campo.Nombre) Then Campo.Valor = CType(Anteriores(Campo.Nombre), cCatalogProcesoCampo).Valor
                CamposFormulario.Add(Campo, Campo.Nombre)
            Next
            EstadoDecarga = eEstadoDeCargaDelFormulario.EstructuraFormularioCargada

        End Sub

        ''' <summary>
        ''' Reads record Id into the fields. An empty id is a new record (empty values); an id with no
        ''' row in any of the form's tables raises a logged cCIBException.
        ''' </summary>
        Public Sub CargarDatosDelformularioXId(ByVal Id As String, ByVal Reservado As Boolean, ByVal Reservado2 As Boolean, ByVal Reservado3 As Boolean)
            IdRegistroDatos = If(Id, String.Empty)
            For Each Campo As cCatalogProcesoCampo In CamposFormulario
                Campo.Valor = String.Empty
            Next
            If cUtilCadena.IsNull(IdRegistroDatos) Then Exit Sub
            Dim Encontrado As Boolean = False
            For Each Tabla As String In Tablas()
                Dim s As New cSelect_(pCom.BaseDatos, "SELECT * FROM " & Tabla & " WHERE Id = @p0", IdRegistroDatos)
                If Not s.EOF Then
                    Encontrado = True
                    For Each Campo As cCatalogProcesoCampo In CamposFormulario
                        If Campo.Tabla = Tabla Then Campo.Valor = s.Campo(Campo.Columna) & ""
                    Next
                End If
            Next
            If Not Encontrado AndAlso CamposFormulario.Count > 0 Then
                Throw New cCIBException(pCom, pCom.GetWord("¬No existe el registro", Nothing) & " " & IdRegistroDatos & " (" & Nombre & ")", "cCatalogFormulario.CargarDatosDelformularioXId")
            End If
        End Sub

        ''' <summary>Empties the values and forgets the record, so that saving makes a new one.</summary>
        Public Function LimpiarDatosDelFormulario(ByVal Reservado As Boolean) As Boolean
            CargarDatosDelformularioXId(String.Empty, False, False, False)
            Return True
        End Function

        ''' <summary>
        ''' Writes the values to their tables in one transaction: the record's rows are updated, or
        ''' inserted when missing; a new record takes the id the first insert gets.
        ''' </summary>
        Public Function GuardarDatosDelFormulario(ByRef CadenaError As String) As Boolean
            Dim Bd As cbasedatos = pCom.BaseDatos
            Dim Id As String = IdRegistroDatos
            Try
                Bd.BeginTransaction()
                For Each Tabla As String In Tablas()
                    Dim Columnas As New List(Of String), Valores As New List(Of Object)
                    For Each Campo As cCatalogProcesoCampo In CamposFormulario
                        If Campo.Tabla = Tabla Then Columnas.Add(Campo.Columna) : Valores.Add(Campo.Valor)
                    Next
                    Dim Cambiadas As Integer = 0
                    If cUtilCadena.IsNotNull(Id) Then
                        Dim Sets As New List(Of String)
                        For i As Integer = 0 To Columnas.Count - 1
                            Sets.Add(Columnas(i) & " = @p" & i)
                        Next
                        Valores.Add(Id)
                        Cambiadas = Bd.Ejecutar("UPDATE " & Tabla & " SET " & String.Join(", ", Sets) & " WHERE Id = @p" & Columnas.Count, Valores.ToArray)
                        Valores.RemoveAt(Valores.Count - 1)
                    End If
                    If Cambiadas = 0 Then
                        If cUtilCadena.IsNotNull(Id) Then Columnas.Add("Id") : Valores.Add(Id)
                        Dim Parametros As New List(Of String)
                        For i As Integer = 0 To Columnas.Count - 1
                            Parametros.Add("@p" & i)
                        Next
                        Bd.Ejecutar("INSERT INTO " & Tabla & " (" & String.Join(", ", Columnas) & ") VALUES (" & String.Join(", ", Parametros) & ")", Valores.ToArray)
                        If cUtilCadena.IsNull(Id) Then Id = Bd.UltimoId.ToString
                    End If
                Next
                Bd.CommitTransaction()
                IdRegistroDatos = Id
                Return True
            Catch ex As Exception
                Bd.rollbacktransaction()
                CadenaError = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>The tables the fields are stored in, in field order.</summary>
        Private Function Tablas() As List(Of String)
            Dim Lista As New List(Of String)
            For Each Campo As cCatalogProcesoCampo In CamposFormulario
                If Not Lista.Contains(Campo.Tabla) Then Lista.Add(Campo.Tabla)
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>An empty placeholder form (no fields), for the header's launchers when a page shows none.</summary>
    <Serializable()> Public Class cCatalogFormularioDePalo
        Inherits cCatalogFormulario

        Public Sub New(ByVal Com As cComunArea)
            MyBase.New(Com)
        End Sub
    End Class

    ''' <summary>A field of a form: name, title, kind, where its value is stored, and the value.</summary>
    <Serializable()> Public Class cCatalogProcesoCampo
        Public Enum eTipoCampo
            Texto = 1
            TextoLargo = 2
            Casilla = 3
        End Enum

        Public Nombre As String = String.Empty
        Public Titulo As String = String.Empty
        Public Tipo As eTipoCampo = eTipoCampo.Texto
        Public Tabla As String = String.Empty
        Public Columna As String = String.Empty
        Public Valor As String = String.Empty
        ''' <summary>Where the field stands in a positioned (PA) layout, in pixels; Ancho 0 is the default width.</summary>
        Public X, Y, Ancho As Integer

        Public ReadOnly Property IsNull As Boolean
            Get
                Return cUtilCadena.IsNull(Valor)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Valor
        End Function
    End Class

    ''' <summary>
    ''' A development schema: form definitions in XML, read instead of the catalogue.
    ''' &lt;Formularios&gt;&lt;Formulario Nombre Titulo&gt;&lt;Campo Nombre Titulo Tipo Tabla Columna/&gt;…
    ''' </summary>
    <Serializable()> Public Class cSys_EsquemaXMLBase
        Public Documento As New System.Xml.XmlDocument

        Public Function Formulario(ByVal Nombre As String) As System.Xml.XmlElement
            For Each Nodo As System.Xml.XmlElement In Documento.GetElementsByTagName("Formulario")
                If Nodo.GetAttribute("Nombre") = Nombre Then Return Nodo
            Next
            Return Nothing
        End Function

        ''' <summary>The form's fields as FormularioCampo's columns.</summary>
        Public Function Campos(ByVal Nombre As String) As DataTable
            Dim Tabla As New DataTable
            For Each Columna As String In {"Nombre", "Titulo", "Tipo", "Tabla", "Columna"}
                Tabla.Columns.Add(Columna)
            Next
            Dim Nodo As System.Xml.XmlElement = Formulario(Nombre)
            If Nodo Is Nothing Then Return Tabla
            For Each Campo As System.Xml.XmlElement In Nodo.GetElementsByTagName("Campo")
                Tabla.Rows.Add(Campo.GetAttribute("Nombre"), Campo.GetAttribute("Titulo"), Campo.GetAttribute("Tipo"), Campo.GetAttribute("Tabla"), Campo.GetAttribute("Columna"))
            Next
            Return Tabla
        End Function
    End Class
End Namespace
