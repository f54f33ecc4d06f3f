''' <summary>The form designer's calls over the form catalogue, and the engine drawing what it makes.</summary>
<Collection("site")>
Public Class DisenoTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>Runs one of the designer's calls as its script does; answers its "d".</summary>
    Private Shared Function Llamar(http As HttpClient, metodo As String, json As String) As String
        ' The JSON body is posted with the method in the query, as the designer's script sends it.
        ' .Result blocks until the answer arrives.
        Dim r = http.PostAsync("ws/disform.ashx?m=" & metodo, New StringContent(json, Encoding.UTF8, "application/json")).Result
        ' The whole body is returned, wrapper included, for example {"d":""}.
        Return r.Content.ReadAsStringAsync().Result
    End Function

    Private Shared Function Formulario(nombre As String, disposicion As String) As String
        ' The form has two fields in the same table Frm_visita: "lugar" (tipo 1) at (10,0), 200
        ' wide, and "hecha" (tipo 3) at (10,70), width 0.
        Return "{""formulario"":{""nombre"":""" & nombre & """,""titulo"":""Visita"",""disposicion"":""" & disposicion & """,""campos"":[" &
               "{""nombre"":""lugar"",""titulo"":""Lugar"",""tipo"":1,""tabla"":""Frm_visita"",""columna"":""Lugar"",""x"":10,""y"":0,""ancho"":200}," &
               "{""nombre"":""hecha"",""titulo"":""Hecha"",""tipo"":3,""tabla"":""Frm_visita"",""columna"":""Hecha"",""x"":10,""y"":70,""ancho"":0}]}}"
    End Function

    <Fact>
    Public Sub AFormSavedByTheDesignerLoadsBackWithItsFields()
        Using admin = Site.Client("admin")
            ' An empty "d" is the handler's answer for a change that was made.
            Assert.Equal("{""d"":""""}", Llamar(admin, "guardar", Formulario("prueba.guardar", "R")))
            Dim cargado = Llamar(admin, "cargar", "{""nombre"":""prueba.guardar""}")
            Assert.Contains("""disposicion"":""R""", cargado)
            ' The field comes back with every value it was saved with, in the key order that
            ' Cargar builds.
            Assert.Contains("{""nombre"":""hecha"",""titulo"":""Hecha"",""tipo"":3,""tabla"":""Frm_visita"",""columna"":""Hecha"",""x"":10,""y"":70,""ancho"":0}", cargado)
            ' "guardar" matches the middle of the name, through the LIKE '%…%'.
            Assert.Contains("prueba.guardar", Llamar(admin, "lista", "{""texto"":""guardar""}"))
        End Using
    End Sub

    <Fact>
    Public Sub AFormMadeInTheDesignerIsDrawnByTheEngineWhereItsFieldsWerePlaced()
        Using admin = Site.Client("admin"), ana = Site.Client("ana")
            Llamar(admin, "guardar", Formulario("prueba.motor", "R"))
            ' The two fields already sit on different places, so R2PA moves neither of them.
            Assert.Equal("{""d"":""""}", Llamar(admin, "convertir", "{""nombre"":""prueba.motor"",""modo"":""R2PA""}"))
            ' A repository naming the form lets the engine's page open it for another user.
            Site.DbScalar("INSERT INTO Repositorio (Id, Nombre, Tipo, NBFormulario, Edicion) VALUES ('prueba.motor', 'Visitas', 3, 'prueba.motor', 2)")
            Dim page = Site.GetPage(ana, "WFInicioform.aspx?id=prueba.motor").Html
            ' "hecha" is drawn at left 10 and top 70, where it was placed. The width drawn is 300
            ' for a field saved with width 0.
            Assert.Contains("<div style=""position:absolute;left:10px;top:70px;width:300px;""><label>Hecha</label><input id=""DIVControlFormulario_Campo_hecha"" type=""checkbox""", page)
            Assert.Contains("name=""DIVControlFormulario$Campo_lugar""", page)
        End Using
    End Sub

    <Fact>
    Public Sub ACopyNeedsAFreeNameAndAFormInUseIsNotDeleted()
        Using admin = Site.Client("admin")
            Llamar(admin, "guardar", Formulario("prueba.copia", "R"))
            Assert.Equal("{""d"":""""}", Llamar(admin, "copiar", "{""nombre"":""prueba.copia"",""nuevo"":""prueba.copia2""}"))
            ' A second copy to the same name is refused with the "already exists" message.
            Assert.Contains("Ya existe", Llamar(admin, "copiar", "{""nombre"":""prueba.copia"",""nuevo"":""prueba.copia2""}"))
            ' The copy carries both fields of the form it came from.
            Assert.Equal(2L, CLng(Site.DbScalar("SELECT count(*) FROM FormularioCampo WHERE Formulario = 'prueba.copia2'")))
            Assert.Contains("en uso", Llamar(admin, "borrar", "{""nombre"":""ficha.cliente""}"))
            ' The refused delete leaves every one of the in-use form's 4 fields in place.
            Assert.Equal(4L, CLng(Site.DbScalar("SELECT count(*) FROM FormularioCampo WHERE Formulario = 'ficha.cliente'")))
            Assert.Equal("{""d"":""""}", Llamar(admin, "borrar", "{""nombre"":""prueba.copia2""}"))
            ' A form nothing names is deleted, and its catalogue row is gone.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM Formulario WHERE Nombre = 'prueba.copia2'")))
        End Using
    End Sub

    ''' <summary>The move buttons float over a check box's Bootstrap .checkbox (position:relative): their z-index lets them take the click.</summary>
    <Fact>
    Public Sub TheMoveButtonsLieAboveTheFieldsPreview()
        Using admin = Site.Client("admin")
            Assert.Contains("$('<span class=""DisOrden btn-group btn-group-xs"" style=""z-index:1"">')", Site.GetPage(admin, "JsLibs/Paginas/JSDisenoForm.js").Html)
        End Using
    End Sub
End Class
