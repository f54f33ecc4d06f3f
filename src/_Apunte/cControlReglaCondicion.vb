Namespace _Apunte

    ''' <summary>
    ''' The inputs of a rule condition in the rule editor: field (a column of the rule's data source),
    ''' operator and value; a leaf also has its result and verdict. Web2Reglacondicion copies what
    ''' was posted back into the condition.
    ''' </summary>
    Public Class cControlReglaCondicion
        ''' <summary>
        ''' The operators offered, in this order; each option shows the word GetWord gives for it
        ''' but posts the operator itself, and a condition with no operator starts on "=".
        ''' </summary>
        Private Shared ReadOnly Operadores() As String = {"=", "<>", ">", "<", ">=", "<=", "contiene", "vacio", "novacio"}
        Private pCondicion As cReglaCondicion
        Private pSoloLectura As Boolean
        Private pTocado As String
        Private pCampo As HtmlSelect
        Private pOperador As HtmlSelect
        Private pValor As HtmlInputText
        Private pResultado As HtmlInputText
        Private pDictamen As HtmlInputText

        ''' <summary>
        ''' pTocado keeps only the hidden field's client id, empty when there is no field, so
        ''' Entrada then adds no onchange handler.
        ''' </summary>
        Public Shared Function GetApropiateReglaCondicion(ByVal Condicion As cReglaCondicion, ByVal Pagina As Page, ByVal Tocado As HiddenField, ByVal SoloLectura As Boolean) As cControlReglaCondicion
            Return New cControlReglaCondicion With {.pCondicion = Condicion, .pSoloLectura = SoloLectura, .pTocado = If(Tocado Is Nothing, String.Empty, Tocado.ClientID)}
        End Function

        ''' <summary>
        ''' Gives each input the prefix followed by the condition's ID, so conditions on one page
        ''' get distinct ids as long as their IDs differ; a read-only editor disables it, and a
        ''' change sets the hidden field to '1'. The control is added to Contenedor and returned
        ''' with its own type so the caller can set its value.
        ''' </summary>
        Private Function Entrada(Of T As HtmlControl)(ByVal Control As T, ByVal Prefijo As String, ByVal Contenedor As Control) As T
            Control.ID = Prefijo & pCondicion.ID
            Control.Attributes("class") = " form-control PWTextBox "
            Control.Style("display") = "inline-block"
            Control.Style("width") = "auto"
            If pSoloLectura Then Control.Attributes("disabled") = "disabled"
            If cUtilCadena.IsNotNull(pTocado) Then Control.Attributes("onchange") = "document.getElementById('" & pTocado & "').value='1';"
            Contenedor.Controls.Add(Control)
            Return Control
        End Function

        Public Sub Condicion2Controls(ByVal Com As cComunArea, ByVal Contenedor As Control)
            pCampo = Entrada(New HtmlSelect, "CndCampo", Contenedor)
            ' This first option, with an empty value, stands for a condition on no field; the data
            ' source's columns follow only when the condition belongs to a version, otherwise it
            ' is the only choice.
            pCampo.Items.Add(New ListItem(Com.GetWord("¬Siempre", Nothing), String.Empty))
            Dim Origen As cReglaOrigenDatos = If(pCondicion.MiVersion Is Nothing, Nothing, pCondicion.MiVersion.MiRegla.OrigenDeDatos)
            If Origen IsNot Nothing Then
                For Each D As cReglaDato In Origen.Listadatos
                    pCampo.Items.Add(New ListItem(Com.GetWord(D.Titulo, Nothing), D.Nombre))
                Next
            End If
            pCampo.Value = pCondicion.Campo
            pOperador = Entrada(New HtmlSelect, "CndOper", Contenedor)
            For Each O As String In Operadores
                pOperador.Items.Add(New ListItem(Com.GetWord(O, Nothing), O))
            Next
            pOperador.Value = If(cUtilCadena.IsNull(pCondicion.Operador), "=", pCondicion.Operador)
            pValor = Entrada(New HtmlInputText, "CndValor", Contenedor)
            pValor.Value = pCondicion.Valor
        End Sub

        Public Sub Resultado2Controls(ByVal Com As cComunArea, ByVal Contenedor As Control)
            pResultado = Entrada(New HtmlInputText, "CndRes", Contenedor)
            pResultado.Value = pCondicion.Resultado
            pResultado.Attributes("placeholder") = Com.GetWord("¬Resultado", Nothing)
            pDictamen = Entrada(New HtmlInputText, "CndDict", Contenedor)
            pDictamen.Value = pCondicion.Dictamen
            pDictamen.Attributes("placeholder") = Com.GetWord("¬Dictamen", Nothing)
        End Sub

        ''' <summary>
        ''' Copies back only the groups drawn in this request: field, operator and value when
        ''' Condicion2Controls ran, result and verdict when Resultado2Controls ran; read-only leaves
        ''' the condition untouched.
        ''' </summary>
        Public Sub Web2Reglacondicion()
            If pSoloLectura Then Exit Sub
            If pCampo IsNot Nothing Then pCondicion.Campo = pCampo.Value : pCondicion.Operador = pOperador.Value : pCondicion.Valor = pValor.Value
            If pResultado IsNot Nothing Then pCondicion.Resultado = pResultado.Value : pCondicion.Dictamen = pDictamen.Value
        End Sub
    End Class
End Namespace
