Namespace _Apunte

    ''' <summary>Date and time fields: reading a typed time, and the time-zone tooltip.</summary>
    Public Class cControlCampoFechaBase
        ''' <summary>Reads "hh:mm" (or "h"); False when it is no time of day.</summary>
        Public Shared Function MyTyparse_Hora(ByVal Com As cComunArea, ByVal Texto As String, ByRef Hora As Date) As Boolean
            Dim T As TimeSpan
            If Not TimeSpan.TryParse(If(Texto, String.Empty).Trim & If(If(Texto, String.Empty).Contains(":"), String.Empty, ":00"), T) Then Return False
            If T.TotalHours >= 24 OrElse T.Ticks < 0 Then Return False
            Hora = Date.Today.Add(T)
            Return True
        End Function

        ''' <summary>Turns the time-zone markers (class viewTZ) into tooltips.</summary>
        Public Shared Sub pJquery_ActivarTooltipTmezone(ByVal Pagina As Page)
            cUtilMisc.fAux_Script(Pagina, "$('.viewTZ').tooltip();", "viewTZ")
        End Sub
    End Class

    ''' <summary>The tab a form remembers as open.</summary>
    Public Class cInfoTabsVisiblesParaControlFormulario
        ''' <summary>Forgets the form's open tab (the forms here have one page, so there is none to forget).</summary>
        Public Shared Sub RemoveTab(ByVal Control As cControlFormulario, ByVal Pagina As Page)
        End Sub
    End Class

    ''' <summary>Credentials: links the session may open.</summary>
    Public Class cCredencial
        Public Shared Function CrearCredencial(ByVal Com As cComunArea, ByVal Url As String) As String
            Return Com.CrearCredencial(Url, String.Empty)
        End Function
    End Class

    ''' <summary>The token the signature application receives: the documents to sign are kept under it (AgendaFirma).</summary>
    Public Class cTokenFirma
        Public Shared Function CrearTokenFirma(ByVal Com As cComunArea, ByVal Documentos As Collection) As String
            Dim Token As String = cUtilCadena.RamdomString(32)
            For Each D As cDocumentoFirma In Documentos
                Com.BaseDatos.Ejecutar("INSERT INTO AgendaFirma (Token, IdAgenda, IdBifurcacion, Documento, Firmado, IdContrato) VALUES (@p0, @p1, @p2, @p3, 0, @p4)", Token, D.IdAgenda, D.IdBifurcacion, D.Nombre, Com.MiContratoId)
            Next
            Return Token
        End Function
    End Class
End Namespace
