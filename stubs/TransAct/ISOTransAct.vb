''' <summary>
''' Stand-in for the COM payment component "TransAct.ISOTransAct" (card terminal and payment
''' network), which can't be had here. It holds only the members TransActLIB calls and acts as
''' one terminal: it approves or declines from what it is given, numbers authorisations, lots and
''' tickets from its own counters, and keeps the open batch until ProcesarCierre.
''' The card presented at the terminal is read from the environment variable TRANSACT_TARJETA
''' (the card number); when it is empty no card is presented.
''' </summary>
<System.Runtime.InteropServices.ProgId("TransAct.ISOTransAct")>
Public Class ISOTransAct

    Public Const VariableTarjeta As String = "TRANSACT_TARJETA"

    Private bIniciado As Boolean = False
    Private nUltimaAutorizacion As Integer = 0
    Private nUltimoTicket As Integer = 0
    Private nLote As Integer = 1
    Private bPendiente As Boolean = False
    Private nMontoPendiente As Decimal = 0
    Private nCantidadLote As Integer = 0
    Private nTotalLote As Decimal = 0
    Private sComprobante As String = Nothing

    ' Settings handed over before IniciarComponente.
    Public Property Componente As Boolean
    Public Property PosicionX As Integer
    Public Property PosicionY As Integer
    Public Property Imprime As Boolean
    Public Property TipoImpresora As Short
    Public Property ModeloImpresora As Short
    Public Property NombreImpresora As String
    Public Property Copias As Short
    Public Property Comercio As String
    Public Property RucComercio As String
    Public Property DirTel As String
    Public Property DireccionIP As String
    Public Property RutaUDL As String
    Public Property Empresa As String
    Public Property Deposito As String
    Public Property Caja As String
    Public Property HabConfig As Boolean
    Public Property ConexionModem As Boolean

    ' Request.
    Public Property SiempreVisible As Boolean
    Public Property ComHabilita As Short
    Public Property ComProcesa As Short
    Public Property Operacion As Short
    Public Property Monto As Decimal
    Public Property DocumentoOriginal As String
    Public Property Moneda As Short
    Public Property ModificarMonto As Boolean
    Public Property ModificarMoneda As Boolean
    Public Property ModificarOperacion As Boolean
    Public Property ModificarPlan As Boolean
    Public Property ModificarCuota As Boolean
    Public Property Cuotas As Short
    Public Property Plan As Short
    Public Property TipoPlan As Short
    Public Property BandaTarjeta As String
    Public Property TrackII As String
    Public Property TrackI As String
    Public Property NroTarjeta As String
    Public Property Vencimiento As String
    Public Property IdTarjeta As Short
    Public Property Documento As String

    ' Answer.
    Public Property Aprobado As Boolean
    Public Property Respuesta As String
    Public Property AutorizacionManual As Boolean
    Public Property LecturaManual As Boolean
    Public Property Titular As String
    Public Property Tarjeta As String
    Public Property Autorizacion As String
    Public Property Lote As String
    Public Property Ticket As String
    Public Property CodComercio As String
    Public Property IDTerminal As String
    Public Property TextoAdicional As String
    Public Property DevIVATexto As String
    Public Property CI As String
    Public Property TipoCuenta As String
    Public Property NumeroCuenta As String
    Public Property BancoCodigo As String
    Public Property Debito As Boolean

    Public Sub IniciarComponente()
        bIniciado = True
        CodComercio = Empresa
        IDTerminal = Caja
    End Sub

    Public Sub RealizarConsulta()
        Aprobado = False
        Dim nroPresentado As String = Environment.GetEnvironmentVariable(VariableTarjeta)
        If Not bIniciado Then
            Respuesta = "Rechazada: el componente no fue iniciado"
        ElseIf Monto <= 0 Then
            Respuesta = "Rechazada: monto inválido (" & Monto & ")"
        ElseIf String.IsNullOrEmpty(nroPresentado) Then
            Respuesta = "Rechazada: no se presentó tarjeta"
        Else
            LeerPresentada(nroPresentado)
            NroTarjeta = nroPresentado
            LecturaManual = False
            AutorizacionManual = False
            nUltimaAutorizacion += 1
            nUltimoTicket += 1
            Autorizacion = nUltimaAutorizacion.ToString("000000")
            Lote = nLote.ToString()
            Ticket = nUltimoTicket.ToString()
            Aprobado = True
            bPendiente = True
            nMontoPendiente = Monto
            Respuesta = "Aprobada: autorización " & Autorizacion & ", " & Cuotas & " cuota(s), plan " & Plan
            sComprobante = Comercio & " RUC " & RucComercio & vbCrLf & DirTel & vbCrLf &
                Tarjeta & " ****" & Right(NroTarjeta, 4) & vbCrLf &
                "Monto " & Monto & " en " & Cuotas & " cuota(s), plan " & Plan & vbCrLf &
                "Autorización " & Autorizacion & " Lote " & Lote & " Ticket " & Ticket
        End If
    End Sub

    Public Function ConfirmarTransaccion() As Boolean
        If String.IsNullOrEmpty(Documento) Then
            Respuesta = "Falta el número de documento"
            Return False
        End If
        If Not bPendiente Then
            Respuesta = "No hay una transacción aprobada para confirmar"
            Return False
        End If
        bPendiente = False
        nCantidadLote += 1
        nTotalLote += nMontoPendiente
        Respuesta = "Transacción " & Autorizacion & " confirmada con el documento " & Documento
        Return True
    End Function

    Public Sub ProcesarCierre()
        If Not bIniciado Then
            Respuesta = "Cierre no realizado: el componente no fue iniciado"
            Return
        End If
        Respuesta = "Cierre del lote " & nLote & ": " & nCantidadLote & " transacción(es), total " & nTotalLote
        nLote += 1
        nCantidadLote = 0
        nTotalLote = 0
    End Sub

    Public Function LeerTarjeta() As Boolean
        Dim nroPresentado As String = Environment.GetEnvironmentVariable(VariableTarjeta)
        If Not bIniciado OrElse String.IsNullOrEmpty(nroPresentado) Then Return False
        LeerPresentada(nroPresentado)
        Return True
    End Function

    Public Sub ImprimirTransaccion()
        If sComprobante Is Nothing Then Throw New InvalidOperationException("No hay transacción para imprimir")
        Console.WriteLine(sComprobante)
    End Sub

    ' The brand, its code and the issuer's code follow from the card number.
    Private Sub LeerPresentada(ByVal nro As String)
        Select Case Left(nro, 1)
            Case "4"
                Tarjeta = "VISA"
                IdTarjeta = 1
            Case "5"
                Tarjeta = "MASTERCARD"
                IdTarjeta = 2
            Case "3"
                Tarjeta = "AMEX"
                IdTarjeta = 3
            Case Else
                Tarjeta = "OTRA"
                IdTarjeta = 9
        End Select
        BancoCodigo = Left(nro, 6)
        Debito = False
    End Sub

End Class
