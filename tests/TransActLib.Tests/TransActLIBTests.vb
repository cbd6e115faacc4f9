Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' TransActLIB as a point of sale uses it, on the stand-in of the TransAct component. One class,
''' so the tests that present a card through the environment never run at the same time.
''' </summary>
Public Class TransActLIBTests

    ''' <summary>
    ''' Same variable name as the stub's VariableTarjeta. The stub reads the presented card number
    ''' from it, and the environment is shared by the whole process.
    ''' </summary>
    Private Const Tarjeta As String = "TRANSACT_TARJETA"

    ''' <summary>
    ''' Each setting gets a distinct value so the tests can check that each one reaches the
    ''' component unchanged.
    ''' </summary>
    Private Shared Function NuevoLib() As TransActLIB
        Dim pagos As New TransActLIB()
        pagos.Comercio = "Tienda Centro"
        pagos.RucComercio = "214567890017"
        pagos.Empresa = "EMP01"
        pagos.Caja = "CAJA3"
        pagos.NombreImpresora = "Ticketera"
        pagos.Copias = 2
        pagos.PosicionX = 100
        Return pagos
    End Function

    ''' <summary>
    ''' Reads TransActLIB's non-public instance field "ISOTransAct" by reflection. A renamed field
    ''' makes GetField return Nothing and this call throw. The result is typed Object, so the member
    ''' reads on it in the tests are late-bound.
    ''' </summary>
    Private Shared Function Componente(ByVal pagos As TransActLIB) As Object
        Return GetType(TransActLIB).GetField("ISOTransAct", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pagos)
    End Function

    ''' <summary>
    ''' The card starts with "4", so the stub reports VISA. Its last four digits, 4905, show on the
    ''' voucher.
    ''' </summary>
    Private Shared Function Aprobar(ByVal pagos As TransActLIB, ByVal monto As Decimal) As Boolean
        Environment.SetEnvironmentVariable(Tarjeta, "4507990000004905")
        pagos.Monto = monto
        Return pagos.RealizarConsulta()
    End Function

    <Fact>
    Public Sub IniciarComponente_CreatesOnceWithEverySetting()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Dim primero = Componente(pagos)
        pagos.IniciarComponente()
        Assert.Same(primero, Componente(pagos))
        Assert.Equal("Tienda Centro", primero.Comercio)
        Assert.Equal("214567890017", primero.RucComercio)
        Assert.Equal("EMP01", primero.Empresa)
        Assert.Equal("CAJA3", primero.Caja)
        Assert.Equal("Ticketera", primero.NombreImpresora)
        Assert.Equal(CShort(2), primero.Copias)
        Assert.Equal(100, primero.PosicionX)
        ' NuevoLib sets neither Componente nor ConexionModem, so these two values come from
        ' TransActLIB itself.
        Assert.True(primero.Componente)
        Assert.False(primero.ConexionModem)
    End Sub

    <Fact>
    Public Sub RealizarConsulta_ApprovedCopiesResultsBack()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        pagos.Cuotas = 3
        pagos.Plan = 2
        Assert.True(Aprobar(pagos, 250D), pagos.Respuesta)
        Assert.True(pagos.Aprobado)
        Assert.Equal(250D, pagos.Monto)
        Assert.Equal(CShort(3), pagos.Cuotas)
        Assert.Equal("VISA", pagos.Tarjeta)
        Assert.Equal("4507990000004905", pagos.NroTarjeta)
        ' The stub's counters start at 0 for authorisations and tickets and at 1 for lots. On a
        ' first approval that gives "000001" (format "000000"), "1" and "1".
        Assert.Equal("000001", pagos.Autorizacion)
        Assert.Equal("1", pagos.Lote)
        Assert.Equal("1", pagos.Ticket)
        ' The stub's IniciarComponente copies Empresa into CodComercio. Seeing "EMP01" here shows
        ' TransActLIB copies answers back after the query.
        Assert.Equal("EMP01", pagos.CodComercio)
        Assert.StartsWith("Aprobada", pagos.Respuesta)
    End Sub

    <Fact>
    Public Sub RealizarConsulta_DeclineSetsOnlyRespuesta()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Assert.True(Aprobar(pagos, 80D))
        ' The stub checks the amount before it reads the card. The MASTERCARD number is therefore
        ' never read, and Tarjeta and Autorizacion keep the values from the earlier approval.
        Environment.SetEnvironmentVariable(Tarjeta, "5412750000001234")
        pagos.Monto = 0
        Assert.False(pagos.RealizarConsulta())
        Assert.False(pagos.Aprobado)
        Assert.Equal("Rechazada: monto inválido (0)", pagos.Respuesta)
        Assert.Equal("VISA", pagos.Tarjeta)
        Assert.Equal("000001", pagos.Autorizacion)

        ' Setting Nothing deletes the variable, so the stub sees an empty card number.
        Environment.SetEnvironmentVariable(Tarjeta, Nothing)
        pagos.Monto = 10
        Assert.False(pagos.RealizarConsulta())
        Assert.Equal("Rechazada: no se presentó tarjeta", pagos.Respuesta)
    End Sub

    ''' <summary>
    ''' Every call made before IniciarComponente must report failure through its result or through a
    ''' non-empty Respuesta, rather than throwing.
    ''' </summary>
    <Fact>
    Public Sub CallsBeforeIniciarComponente_FailWithTheErrorInRespuesta()
        Dim pagos = NuevoLib()
        pagos.Monto = 10
        Assert.False(pagos.RealizarConsulta())
        Assert.NotEqual("", pagos.Respuesta)
        ' TransActLIB takes the document as an argument. The stub reads it from its Documento
        ' property.
        Assert.False(pagos.ConfirmarTransaccion("0001"))
        Assert.NotEqual("", pagos.Respuesta)
        Assert.False(pagos.LeerTarjeta())
        Assert.NotEqual("", pagos.Respuesta)
        Assert.False(pagos.ImprimirTransaccion())
        Assert.NotEqual("", pagos.Respuesta)
        pagos.ProcesarCierre()
        Assert.NotEqual("", pagos.Respuesta)
    End Sub

    <Fact>
    Public Sub ConfirmarTransaccion_ThenProcesarCierreClosesTheBatch()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Assert.False(pagos.ConfirmarTransaccion("0001-00000011"))
        Assert.Equal("No hay una transacción aprobada para confirmar", pagos.Respuesta)
        Assert.True(Aprobar(pagos, 120.5D))
        Assert.False(pagos.ConfirmarTransaccion(""))
        Assert.Equal("Falta el número de documento", pagos.Respuesta)
        Assert.True(pagos.ConfirmarTransaccion("0001-00000012"))
        Assert.Equal("Transacción 000001 confirmada con el documento 0001-00000012", pagos.Respuesta)
        Assert.True(Aprobar(pagos, 30D))
        ' A decline leaves the approved 30 waiting: that amount is confirmed and counted, not the 0.
        pagos.Monto = 0
        Assert.False(pagos.RealizarConsulta())
        Assert.True(pagos.ConfirmarTransaccion("0001-00000013"))
        Assert.Equal("Transacción 000002 confirmada con el documento 0001-00000013", pagos.Respuesta)

        pagos.ProcesarCierre()
        ' The expected text is built by concatenating a Decimal, the same way the stub builds it.
        ' Both sides format 150.5 under the same culture.
        Assert.Equal("Cierre del lote 1: 2 transacción(es), total " & 150.5D, pagos.Respuesta)
        pagos.ProcesarCierre()
        ' The first close moved the stub to lot 2 and reset the count and total to 0.
        Assert.Equal("Cierre del lote 2: 0 transacción(es), total 0", pagos.Respuesta)
    End Sub

    <Fact>
    Public Sub LeerTarjeta_ReadsThePresentedCard()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Environment.SetEnvironmentVariable(Tarjeta, Nothing)
        Assert.False(pagos.LeerTarjeta())
        ' The stub's LeerTarjeta sets no Respuesta, so it is expected to stay empty.
        Assert.Equal("", pagos.Respuesta)
        Environment.SetEnvironmentVariable(Tarjeta, "5412750000001234")
        Assert.True(pagos.LeerTarjeta())
        Assert.Equal("MASTERCARD", pagos.Tarjeta)
        Assert.Equal(CShort(2), pagos.IdTarjeta)
        ' The stub takes the first six digits as BancoCodigo and maps a leading "5" to IdTarjeta
        ' 2.
        Assert.Equal("541275", pagos.BancoCodigo)
    End Sub

    <Fact>
    Public Sub ImprimirTransaccion_WritesTheLastVoucher()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Assert.False(pagos.ImprimirTransaccion())
        ' The stub throws when there is no voucher. TransActLIB is expected to turn that into
        ' False and put the exception's message in Respuesta.
        Assert.Equal("No hay transacción para imprimir", pagos.Respuesta)
        Assert.True(Aprobar(pagos, 45D))
        Dim salida As New StringWriter()
        Dim anterior = Console.Out
        ' The stub prints the voucher to Console. Finally restores the writer even if the assert
        ' fails, so later tests don't write into this StringWriter.
        Console.SetOut(salida)
        Try
            Assert.True(pagos.ImprimirTransaccion())
        Finally
            Console.SetOut(anterior)
        End Try
        Assert.Contains("Tienda Centro", salida.ToString())
        Assert.Contains("VISA ****4905", salida.ToString())
        Assert.Contains("Autorización 000001 Lote 1 Ticket 1", salida.ToString())
    End Sub

    <Fact>
    Public Sub SettingsReachTheComponentOnlyAfterLiberar()
        Dim pagos = NuevoLib()
        pagos.IniciarComponente()
        Dim primero = Componente(pagos)
        pagos.Comercio = "Tienda Norte"
        pagos.IniciarComponente()
        ' A second IniciarComponente keeps the existing component and does not push the changed
        ' Comercio to it.
        Assert.Equal("Tienda Centro", Componente(pagos).Comercio)

        pagos.Liberar()
        Assert.Null(Componente(pagos))
        ' After Liberar clears the field, IniciarComponente creates a new instance that takes the
        ' current settings.
        pagos.IniciarComponente()
        Assert.NotSame(primero, Componente(pagos))
        Assert.Equal("Tienda Norte", Componente(pagos).Comercio)
    End Sub

End Class
