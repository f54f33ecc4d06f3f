''' <summary>Direct tests of the shared core over a fresh database of their own.</summary>
<CollectionDefinition("db", DisableParallelization:=True)>
Public Class DbCollection
    Implements ICollectionFixture(Of DbFixture)
End Class

''' <summary>Points the application's database at a fresh file, created from src/App_Data on first open.</summary>
Public Class DbFixture
    ''' <summary>
    ''' Each fixture points APP_DATABASE at its own unique temp file, so the tests start on a
    ''' database no earlier run has touched.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("APP_DATABASE", Path.Combine(Path.GetTempPath(), "appdb-" & Guid.NewGuid().ToString("N") & ".db"))
    End Sub
End Class

<Collection("db")>
Public Class CoreTests
    ''' <summary>
    ''' The fixture is only taken here so that xUnit builds it, and sets the variable, before any
    ''' cComunArea opens the database.
    ''' </summary>
    Public Sub New(fixture As DbFixture)
    End Sub

    <Fact>
    Public Sub ALoginThatIsNoActiveEmployeeHasNoUser()
        Dim com As New _Apunte.cComunArea("visitante")
        ' A login that is not an active employee has no user, and its contract id is 0.
        Assert.False(com.ConUsuario)
        Assert.Equal(0L, com.MiContratoId)
        ' "ADMIN" is tested in capitals.
        Assert.True(New _Apunte.cComunArea("ADMIN").SUPERADMINISTRADOR)
    End Sub

    <Fact>
    Public Sub GetWordTranslatesMarkedKeysAndDropsTheMarkOtherwise()
        Dim com As New _Apunte.cComunArea("ana")
        Assert.Equal("Nueva actividad", com.GetWord("¬Nueva Actividad"))
        ' A marked key with no translation comes back as its own text without the ¬ mark.
        Assert.Equal("Sin traducción", com.GetWord("¬Sin traducción"))
        com.Traducir = False
        ' With Traducir off, the mark is still removed, but the text is returned as written,
        ' capital included.
        Assert.Equal("Nueva Actividad", com.GetWord("¬Nueva Actividad"))
    End Sub

    <Fact>
    Public Sub OptionsNotInTheCatalogueAreHiddenAndOff()
        Dim com As New _Apunte.cComunArea("ana")
        Assert.True(com.EsVisible("PRIMERVISTAZO_NEW"))
        Assert.False(com.EsVisible("NO_EXISTE"))
        Assert.False(com.Habilitado("NO_EXISTE"))
        ' A missing option answers the default given, 7 here.
        Assert.Equal(7L, com.Get_ConfigValue2LongValue("NO_EXISTE", 7))
    End Sub
End Class
