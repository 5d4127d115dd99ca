Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from the same rows of two companies: 1 is the one under test, 2 must be left alone.
''' Rows with Predeterminado=1: banks 11 and 21, addresses and contacts 11 (type 1), 13 (type 2) and 21,
''' logos 11 and 21.
''' </summary>
Public Class GeneralTests
    Private ReadOnly Datos As New NEGFichas.General

    Public Sub New()
        ' xUnit builds a new instance for each test, so this reset runs before every test; columns
        ' follow the class summary, e.g. EmpDireccion (13, 1, 2, 1) is row 13 of company 1, type
        ' 2, a default.
        Ejecutar("TRUNCATE Empresa, TipBanco, EmpBanco, EmpDireccion, EmpContacto, EmpLogo, EmpContabilidad;
            INSERT INTO Empresa VALUES (1), (2);
            INSERT INTO TipBanco VALUES (1, 20), (2, 22);
            INSERT INTO EmpBanco VALUES (11, 1, 1), (12, 1, 0), (21, 2, 1);
            INSERT INTO EmpDireccion VALUES (11, 1, 1, 1), (12, 1, 1, 0), (13, 1, 2, 1), (21, 2, 1, 1);
            INSERT INTO EmpContacto VALUES (11, 1, 1, 1), (12, 1, 1, 0), (13, 1, 2, 1), (21, 2, 1, 1);
            INSERT INTO EmpLogo VALUES (11, 1, 1), (12, 1, 0), (21, 2, 1);
            INSERT INTO EmpContabilidad VALUES (1), (2);")
    End Sub

    ''' <summary>
    ''' Errors from NEGFichas.General reach the test and fail it.
    ''' </summary>
    Private Sub Ejecutar(ByVal sql As String)
        Datos.EjecutarSQL(sql, NEGGeneral.General.tipoAcceso.SqlServer)
    End Sub

    ''' <summary>
    ''' Values are sorted as strings, so ids 12 and 11 give "11,12"; with the two-digit ids seeded
    ''' here, this matches numeric order.
    ''' </summary>
    Private Shared Function Columna(ByVal dt As DataTable, ByVal nombre As String) As String
        Return String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r(nombre).ToString()).OrderBy(Function(v) v))
    End Function

    ''' <summary>The ids of a table's rows that are a default, across both companies.</summary>
    Private Function Predeterminados(ByVal tabla As String) As String
        ' For "EmpBanco" this selects idEmpBanco; company 2's rows are included so a test also
        ' sees whether row 21 was left alone.
        Return Columna(Datos.EjecutarSelect("SELECT id" & tabla & " FROM " & tabla & " WHERE Predeterminado=1", NEGGeneral.General.tipoAcceso.SqlServer), "id" & tabla)
    End Function

    <Fact>
    Public Sub Consulta_TipoBanco_DaLosDigitosDeEseTipo()
        ' TipBanco row (2, 22) is the only one of type 2, so its Digitos column is expected to be
        ' 22.
        Assert.Equal("22", Columna(New General(1, 0).Consulta_TipoBanco(2), "Digitos"))
    End Sub

    <Fact>
    Public Sub Consulta_Bancos_DaLosDeLaEmpresa()
        ' Row 21 belongs to company 2 and must not appear.
        Assert.Equal("11,12", Columna(New General(1, 0).Consulta_Bancos(), "idEmpBanco"))
    End Sub

    <Fact>
    Public Sub Consulta_Domicilios_DaLosDeLaEmpresaYDelTipo()
        ' Row 13 is company 1 but type 2, and row 21 is company 2, so only 11 and 12 match type 1.
        Assert.Equal("11,12", Columna(New General(1, 0).Consulta_Domicilios(1), "idEmpDireccion"))
    End Sub

    <Fact>
    Public Sub Consulta_Contactos_DaLosDeLaEmpresaYDelTipo()
        Assert.Equal("11,12", Columna(New General(1, 0).Consulta_Contactos(1), "idEmpContacto"))
    End Sub

    <Fact>
    Public Sub Consulta_Logos_DaLosDeLaEmpresa()
        Assert.Equal("11,12", Columna(New General(1, 0).Consulta_Logos(), "idEmpLogo"))
    End Sub

    <Fact>
    Public Sub Consulta_Contabilidad_DaLaDeLaEmpresa()
        Assert.Equal("1", Columna(New General(1, 0).Consulta_Contabilidad(), "idEmpresa"))
    End Sub

    <Fact>
    Public Sub Consulta_Empresa_DaTodasLasEmpresas()
        ' Unlike the other queries, this one is expected to return both companies, whatever
        ' company was passed.
        Assert.Equal("1,2", Columna(New General(1, 0).Consulta_Empresa(), "idEmpresa"))
    End Sub

    <Fact>
    Public Sub Update_CheckBanco_DejaLaHijaComoUnicaPredeterminada()
        ' Call is needed because a statement cannot begin with New; row 11 must lose its default,
        ' 12 gain it, and 21 keep its own.
        Call New General(1, 12).Update_CheckBanco(True)
        Assert.Equal("12,21", Predeterminados("EmpBanco"))
    End Sub

    <Fact>
    Public Sub Update_CheckDomicilio_DejaLaHijaComoUnicaPredeterminadaDelTipo()
        Call New General(1, 12).Update_CheckDomicilio(True, 1)
        ' Row 13 keeps its default because it is type 2, not the type passed.
        Assert.Equal("12,13,21", Predeterminados("EmpDireccion"))
    End Sub

    <Fact>
    Public Sub Update_CheckContacto_DejaLaHijaComoUnicaPredeterminadaDelTipo()
        Call New General(1, 12).Update_CheckContacto(True, 1)
        Assert.Equal("12,13,21", Predeterminados("EmpContacto"))
    End Sub

    <Fact>
    Public Sub Update_CheckLogo_DejaLaHijaComoUnicaPredeterminada()
        Call New General(1, 12).Update_CheckLogo(True)
        Assert.Equal("12,21", Predeterminados("EmpLogo"))
    End Sub

    ''' <summary>Calls the four Update_Check* (for type 1) and returns the defaults of the four tables after them.</summary>
    Private Function MarcarTodas(ByVal empresa As General, ByVal predeterminado As Boolean) As String()
        empresa.Update_CheckBanco(predeterminado)
        empresa.Update_CheckDomicilio(predeterminado, 1)
        empresa.Update_CheckContacto(predeterminado, 1)
        empresa.Update_CheckLogo(predeterminado)
        Return {Predeterminados("EmpBanco"), Predeterminados("EmpDireccion"), Predeterminados("EmpContacto"), Predeterminados("EmpLogo")}
    End Function

    <Fact>
    Public Sub Update_Check_ConFalseNoCambiaNada()
        ' With False, every table is expected to stay exactly as seeded.
        Assert.Equal({"11,21", "11,13,21", "11,13,21", "11,21"}, MarcarTodas(New General(1, 12), False))
    End Sub

    <Fact>
    Public Sub Update_Check_ConHijaDeOtraEmpresaNoDejaNinguna()
        ' Row 21 belongs to company 2, so company 1's type-1 defaults are cleared without any new
        ' one being set, and row 21 keeps its default.
        Assert.Equal({"21", "13,21", "13,21", "21"}, MarcarTodas(New General(1, 21), True))
    End Sub

    <Fact>
    Public Sub Update_Check_SinPredeterminadaPreviaLaPone()
        ' Clearing all defaults first checks that the call sets one even when none existed.
        Ejecutar("UPDATE EmpBanco SET Predeterminado=0; UPDATE EmpDireccion SET Predeterminado=0;
            UPDATE EmpContacto SET Predeterminado=0; UPDATE EmpLogo SET Predeterminado=0;")
        Assert.Equal({"12", "12", "12", "12"}, MarcarTodas(New General(1, 12), True))
    End Sub

    ''' <summary>
    ''' Runs a call and closes each message box that it shows, returning their titles. A Windows Forms
    ''' timer started on this thread ticks inside the message box's own loop.
    ''' </summary>
    Private Shared Function TitulosMostrados(ByVal llamada As Action) As List(Of String)
        Dim titulos As New List(Of String)
        ' Using stops and disposes the timer after the call, so it cannot tick during later tests.
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick, Sub()
                                       ' ToList copies the open forms first, because closing one
                                       ' changes OpenForms during the loop.
                                       For Each caja As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           titulos.Add(caja.Text)
                                           caja.Close()
                                       Next
                                   End Sub
            reloj.Start()
            ' The call runs on this thread; the timer only ticks while a message box's loop is
            ' running.
            llamada()
        End Using
        Return titulos
    End Function

    <Fact>
    Public Sub ConsultaQueFalla_MuestraElErrorYDevuelveNothing()
        Dim empresa As New General(1, 12)
        ' The result starts as a non-null table, so Assert.Null below proves the method returned
        ' Nothing.
        Dim resultado As New DataTable
        ' Renaming the table makes every query on EmpBanco fail inside the methods under test.
        Ejecutar("ALTER TABLE EmpBanco RENAME TO EmpBancoAparte")
        Try
            Assert.Equal({"Consulta_Bancos"}, TitulosMostrados(Sub() resultado = empresa.Consulta_Bancos()))
            Assert.Null(resultado)
            ' Each message box is expected to be titled with the name of the method that failed.
            Assert.Equal({"Update_CheckBanco"}, TitulosMostrados(Sub() empresa.Update_CheckBanco(True)))
        Finally
            ' Finally restores the table even if an assertion fails, so the next test's TRUNCATE
            ' finds it.
            Ejecutar("ALTER TABLE EmpBancoAparte RENAME TO EmpBanco")
        End Try
    End Sub
End Class
