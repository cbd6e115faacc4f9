''' <summary>
''' Wraps a late-bound COM component created from the ProgID "TransAct.ISOTransAct" so callers can
''' work through typed properties and methods. IniciarComponente creates the object and passes it
''' the terminal, store and printer settings held in fields. RealizarConsulta, ConfirmarTransaccion,
''' ProcesarCierre, LeerTarjeta and ImprimirTransaccion send per-operation values, call the
''' component, and copy its results back into fields that the read-only properties expose.
''' IniciarComponente must run first: until then, and after Liberar, the object is Nothing, and
''' every other method's call on it throws inside its Try, leaving only the exception text in
''' Respuesta. Every method except IniciarComponente and Liberar writes its outcome text to the
''' shared sRespuesta, so read Respuesta right after each call.
''' </summary>
Public Class TransActLIB

    ''' <summary>
    ''' Declared as Object, so every member access on it is late-bound and is resolved only at run
    ''' time. Only IniciarComponente assigns it, and Liberar clears it.
    ''' </summary>
    Private ISOTransAct As Object
    ''' <summary>
    ''' Assigning Nothing to a Decimal gives 0, so the amount starts at zero. An approved
    ''' RealizarConsulta replaces it with the amount the component returns.
    ''' </summary>
    Private nMonto As Decimal = Nothing
    Private nMoneda As Short = 0
    Private nOperacion As Short = 0
    ''' <summary>
    ''' One instalment by default. An approved consultation overwrites it with the component's
    ''' value.
    ''' </summary>
    Private nCuotas As Short = 1
    Private nPlan As Short = 0
    Private nTipoPlan As Short = 0
    Private nIdTarjeta As Short = 0
    Private sNroDocOriginal As String = ""
    ''' <summary>
    ''' The position and every other field that IniciarComponente reads reach the component only
    ''' when it is created. Changing them later has no effect unless Liberar runs first and
    ''' IniciarComponente runs again.
    ''' </summary>
    Private nPosicionX As Integer = 3600
    Private nPosicionY As Integer = 1200
    ''' <summary>
    ''' Unlike the creation settings, these two go to the component on every RealizarConsulta.
    ''' ProcesarCierre also sends nComProcesa, so changes apply from the next call.
    ''' </summary>
    Private nComProcesa As Short = 1, nComHabilita As Short = 1
    Private sDireccionIP As String = ""
    Private sRutaUDL As String = ""
    Private sEmpresa As String = ""
    Private sDeposito As String = ""
    Private sCaja As String = ""
    Private bHabConfig As Boolean = False
    ''' <summary>
    ''' Only LeerTarjeta passes this flag. RealizarConsulta always sends False, whatever this holds.
    ''' </summary>
    Private bSiempreVisible As Boolean = False
    Private bModificarMonto As Boolean = False
    Private bModificarMoneda As Boolean = False
    Private bModificarOperacion As Boolean = False
    Private bModificarPlan As Boolean = False
    Private bModificarCuota As Boolean = False
    ''' <summary>
    ''' Cleared at the start of each RealizarConsulta and set only when the component approves. The
    ''' public setter also lets a caller overwrite it.
    ''' </summary>
    Private bAprobado As Boolean = False
    ''' <summary>
    ''' Shared by all operations. Each method clears it or overwrites it with the component's
    ''' response or an exception message.
    ''' </summary>
    Private sRespuesta As String = ""
    ''' <summary>
    ''' These result fields start as Nothing and are filled only by an approved RealizarConsulta;
    ''' LeerTarjeta also fills a few. A rejection does not clear them, so they can still hold values
    ''' from an earlier approved transaction.
    ''' </summary>
    Private bAutorizacionManual As Boolean
    Private bLecturaManual As Boolean
    Private sTarjeta As String
    Private sNroTarjeta As String
    Private sVencimiento As String
    Private sAutorizacion As String
    Private sLote As String
    Private sTicket As String
    Private sTitular As String
    Private sCodComercio As String
    Private sIDTerminal As String
    Private sTextoAdicional As String
    Private sDevIVATexto As String
    Private sCI As String
    Private sTipoCuenta As String
    Private sNumeroCuenta As String
    Private sBancoCodigo As String
    ''' <summary>
    ''' Written both by an approved RealizarConsulta and by a successful LeerTarjeta, whichever ran
    ''' last.
    ''' </summary>
    Private bDebito As Boolean = False
    Private bImprime As Boolean = False
    Private nTipoImpresora As Short = 1
    Private nModeloImpresora As Short = 2  '1: Mirror - 2: Ticket
    Private sNombreImpresora As String = ""
    Private nCopias As Short = 1
    Private sComercio As String = ""
    Private sDirTel As String = ""
    Private sRucComercio As String = ""

    ''' <summary>
    ''' Read only when the component is created, like the other creation settings.
    ''' </summary>
    Public WriteOnly Property PosicionX As Integer
        Set(ByVal x As Integer)
            nPosicionX = x
        End Set
    End Property

    Public WriteOnly Property PosicionY As Integer
        Set(ByVal x As Integer)
            nPosicionY = x
        End Set
    End Property

    ''' <summary>
    ''' Sent to the component on each RealizarConsulta and ProcesarCierre.
    ''' </summary>
    Public WriteOnly Property ComProcesa As Short
        Set(ByVal x As Short)
            nComProcesa = x
        End Set
    End Property

    Public WriteOnly Property ComHabilita As Short
        Set(ByVal x As Short)
            nComHabilita = x
        End Set
    End Property

    ''' <summary>
    ''' A creation-time setting. The component receives it only inside IniciarComponente, when the
    ''' object is first built.
    ''' </summary>
    Public Property DireccionIP() As String
        Get
            Return sDireccionIP
        End Get
        Set(ByVal Value As String)
            sDireccionIP = Value
        End Set
    End Property

    Public Property RutaUDL() As String
        Get
            Return sRutaUDL
        End Get
        Set(ByVal Value As String)
            sRutaUDL = Value
        End Set
    End Property

    Public Property Empresa() As String
        Get
            Return sEmpresa
        End Get
        Set(ByVal Value As String)
            sEmpresa = Value
        End Set
    End Property

    Public Property Deposito() As String
        Get
            Return sDeposito
        End Get
        Set(ByVal Value As String)
            sDeposito = Value
        End Set
    End Property

    Public Property Caja() As String
        Get
            Return sCaja
        End Get
        Set(ByVal Value As String)
            sCaja = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the component once, at creation.
    ''' </summary>
    Public Property HabConfig() As Boolean
        Get
            Return bHabConfig
        End Get
        Set(ByVal Value As Boolean)
            bHabConfig = Value
        End Set
    End Property

    Public Property SiempreVisible() As Boolean
        Get
            Return bSiempreVisible
        End Get
        Set(ByVal Value As Boolean)
            bSiempreVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' These Modificar flags are sent on every RealizarConsulta, so they can change between
    ''' consultations.
    ''' </summary>
    Public Property ModificarMonto() As Boolean
        Get
            Return bModificarMonto
        End Get
        Set(ByVal Value As Boolean)
            bModificarMonto = Value
        End Set
    End Property

    Public Property ModificarMoneda() As Boolean
        Get
            Return bModificarMoneda
        End Get
        Set(ByVal Value As Boolean)
            bModificarMoneda = Value
        End Set
    End Property

    Public Property ModificarOperacion() As Boolean
        Get
            Return bModificarOperacion
        End Get
        Set(ByVal Value As Boolean)
            bModificarOperacion = Value
        End Set
    End Property

    Public Property ModificarPlan() As Boolean
        Get
            Return bModificarPlan
        End Get
        Set(ByVal Value As Boolean)
            bModificarPlan = Value
        End Set
    End Property

    Public Property ModificarCuota() As Boolean
        Get
            Return bModificarCuota
        End Get
        Set(ByVal Value As Boolean)
            bModificarCuota = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is 1, RealizarConsulta also sends NroDocOriginal as the component's
    ''' DocumentoOriginal.
    ''' </summary>
    Public Property Operacion() As Short
        Get
            Return nOperacion
        End Get
        Set(ByVal Value As Short)
            nOperacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Acts as both input and output. After an approved consultation, reading it returns the amount
    ''' the component reported, not necessarily the one that was set.
    ''' </summary>
    Public Property Monto() As Decimal
        Get
            Return nMonto
        End Get
        Set(ByVal Value As Decimal)
            nMonto = Value
        End Set
    End Property

    Public Property Moneda() As Short
        Get
            Return nMoneda
        End Get
        Set(ByVal Value As Short)
            nMoneda = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only when Operacion is 1. For any other operation it is never sent.
    ''' </summary>
    Public Property NroDocOriginal() As String
        Get
            Return sNroDocOriginal
        End Get
        Set(ByVal Value As String)
            sNroDocOriginal = Value
        End Set
    End Property

    ''' <summary>
    ''' Cuotas, Plan and TipoPlan are all sent before the consultation and replaced by the
    ''' component's values after approval.
    ''' </summary>
    Public Property Cuotas() As Short
        Get
            Return nCuotas
        End Get
        Set(ByVal Value As Short)
            nCuotas = Value
        End Set
    End Property

    Public Property Plan() As Short
        Get
            Return nPlan
        End Get
        Set(ByVal Value As Short)
            nPlan = Value
        End Set
    End Property

    Public Property TipoPlan() As Short
        Get
            Return nTipoPlan
        End Get
        Set(ByVal Value As Short)
            nTipoPlan = Value
        End Set
    End Property

    ''' <summary>
    ''' An input to RealizarConsulta and ProcesarCierre. It is overwritten by an approved
    ''' consultation and by a successful LeerTarjeta.
    ''' </summary>
    Public Property IdTarjeta() As Short
        Get
            Return nIdTarjeta
        End Get
        Set(ByVal Value As Short)
            nIdTarjeta = Value
        End Set
    End Property

    ''' <summary>
    ''' RealizarConsulta resets this to False on entry, so a value set through this property lasts
    ''' only until the next consultation.
    ''' </summary>
    Public Property Aprobado() As Boolean
        Get
            Return bAprobado
        End Get
        Set(ByVal Value As Boolean)
            bAprobado = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter. Only RealizarConsulta and LeerTarjeta change the value.
    ''' </summary>
    Public ReadOnly Property Debito() As Boolean
        Get
            Return bDebito
        End Get
    End Property

    Public ReadOnly Property Respuesta() As String
        Get
            Return sRespuesta
        End Get
    End Property

    Public ReadOnly Property AutorizacionManual() As Boolean
        Get
            Return bAutorizacionManual
        End Get
    End Property


    Public ReadOnly Property LecturaManual() As Boolean
        Get
            Return bLecturaManual
        End Get
    End Property

    Public ReadOnly Property Tarjeta() As String
        Get
            Return sTarjeta
        End Get
    End Property

    Public ReadOnly Property Titular() As String
        Get
            Return sTitular
        End Get
    End Property

    Public ReadOnly Property NroTarjeta() As String
        Get
            Return sNroTarjeta
        End Get
    End Property

    Public ReadOnly Property Vencimiento() As String
        Get
            Return sVencimiento
        End Get
    End Property

    Public ReadOnly Property Autorizacion() As String
        Get
            Return sAutorizacion
        End Get
    End Property

    Public ReadOnly Property Lote() As String
        Get
            Return sLote
        End Get
    End Property

    ''' <summary>
    ''' Returned with surrounding spaces removed, since RealizarConsulta trims the component's
    ''' value.
    ''' </summary>
    Public ReadOnly Property Ticket() As String
        Get
            Return sTicket
        End Get
    End Property

    Public ReadOnly Property CodComercio() As String
        Get
            Return sCodComercio
        End Get
    End Property

    Public ReadOnly Property IDTerminal() As String
        Get
            Return sIDTerminal
        End Get
    End Property

    Public ReadOnly Property TextoAdicional() As String
        Get
            Return sTextoAdicional
        End Get
    End Property

    Public ReadOnly Property DevIVATexto() As String
        Get
            Return sDevIVATexto
        End Get
    End Property

    ''' <summary>
    ''' CI, TipoCuenta, NumeroCuenta and BancoCodigo are trimmed when copied. BancoCodigo is also
    ''' written untrimmed by LeerTarjeta.
    ''' </summary>
    Public ReadOnly Property CI() As String
        Get
            Return sCI
        End Get
    End Property

    Public ReadOnly Property TipoCuenta() As String
        Get
            Return sTipoCuenta
        End Get
    End Property


    Public ReadOnly Property NumeroCuenta() As String
        Get
            Return sNumeroCuenta
        End Get
    End Property

    Public ReadOnly Property BancoCodigo() As String
        Get
            Return sBancoCodigo
        End Get
    End Property

    ''' <summary>
    ''' Printing settings are creation-time only. The component gets them once, inside
    ''' IniciarComponente.
    ''' </summary>
    Public Property Imprime() As Boolean
        Get
            Return bImprime
        End Get
        Set(ByVal Value As Boolean)
            bImprime = Value
        End Set
    End Property

    Public Property TipoImpresora() As Short
        Get
            Return nTipoImpresora
        End Get
        Set(ByVal Value As Short)
            nTipoImpresora = Value
        End Set
    End Property

    Public Property ModeloImpresora() As Short
        Get
            Return nModeloImpresora
        End Get
        Set(ByVal Value As Short)
            nModeloImpresora = Value
        End Set
    End Property

    Public Property NombreImpresora() As String
        Get
            Return sNombreImpresora
        End Get
        Set(ByVal Value As String)
            sNombreImpresora = Value
        End Set
    End Property

    Public Property Copias() As Short
        Get
            Return nCopias
        End Get
        Set(ByVal Value As Short)
            nCopias = Value
        End Set
    End Property

    Public Property Comercio() As String
        Get
            Return sComercio
        End Get
        Set(ByVal Value As String)
            sComercio = Value
        End Set
    End Property

    Public Property DirTel() As String
        Get
            Return sDirTel
        End Get
        Set(ByVal Value As String)
            sDirTel = Value
        End Set
    End Property

    Public Property RucComercio() As String
        Get
            Return sRucComercio
        End Get
        Set(ByVal Value As String)
            sRucComercio = Value
        End Set
    End Property

    '#/**********************************************************************************/
    '#/*   TIPO:            FUNCION IniciarComponnte                                    */
    '#/*   PARAMETROS:                                                                  */
    '#/*   TIPO RETORNO:    Void                                                        */
    '#/*   USO:             Instancia el componentes  de Cobros                         */
    '#/**********************************************************************************/
    Public Sub IniciarComponente()
        ' The Nothing check makes repeat calls do nothing, so an existing component keeps the
        ' settings it was created with.
        If IsNothing(ISOTransAct) Then
            ' If no component answers to the ProgID, CreateObject throws. Nothing here catches
            ' it, so unlike the other methods the exception reaches the caller.
            ISOTransAct = CreateObject("TransAct.ISOTransAct")
            ' All the creation settings are assigned first, so they are already in place when the
            ' component's own IniciarComponente runs at the end of this block.
            With ISOTransAct
                .Componente = True
                .PosicionX = nPosicionX
                .PosicionY = nPosicionY
                .Imprime = bImprime
                .TipoImpresora = nTipoImpresora
                .ModeloImpresora = nModeloImpresora
                .NombreImpresora = sNombreImpresora
                .Copias = nCopias
                .Comercio = sComercio
                .RucComercio = sRucComercio
                .DirTel = sDirTel
                .DireccionIP = sDireccionIP
                .RutaUDL = sRutaUDL
                .Empresa = sEmpresa
                .Deposito = sDeposito
                .Caja = sCaja
                .HabConfig = bHabConfig
                ' Always sent as False. No property of this class controls it.
                .ConexionModem = False
                .IniciarComponente()
            End With
        End If
    End Sub

    '#/**********************************************************************************/
    '#/*   TIPO:            FUNCION  RealizarConsulta                                   */
    '#/*   PARAMETROS:                                                                  */
    '#/*   TIPO RETORNO:    Bolean                                                      */
    '#/*   USO:             Realiza la consulta de la Forma de Pago                     */
    '#/**********************************************************************************/
    Public Function RealizarConsulta() As Boolean
        ' Resetting all three before the Try means a rejection or an exception ends with False,
        ' Aprobado False and Respuesta holding the reason.
        sRespuesta = ""
        bAprobado = False
        RealizarConsulta = False
        Try
            With ISOTransAct
                ' Forced to False for consultations. Only LeerTarjeta uses the caller's
                ' SiempreVisible value.
                .SiempreVisible = False
                .ComHabilita = nComHabilita
                .ComProcesa = nComProcesa
                .Operacion = nOperacion
                .Monto = nMonto
                ' The test reads .Operacion back from the component right after setting it from
                ' nOperacion. For any value other than 1, DocumentoOriginal is not assigned, so
                ' the component keeps whatever it already held.
                If .Operacion = 1 Then .DocumentoOriginal = sNroDocOriginal
                .Moneda = nMoneda
                .ModificarMonto = bModificarMonto
                .ModificarMoneda = bModificarMoneda
                .ModificarOperacion = bModificarOperacion
                .ModificarPlan = bModificarPlan
                .ModificarCuota = bModificarCuota
                .Cuotas = nCuotas
                .Plan = nPlan
                .TipoPlan = nTipoPlan
                ' The card and document inputs are set to empty strings before each consultation,
                ' so values from an earlier call are not carried into this one.
                .BandaTarjeta = ""
                .TrackII = ""
                .TrackI = ""
                .NroTarjeta = ""
                .Vencimiento = ""
                .IdTarjeta = nIdTarjeta
                ' Documento is cleared here; ConfirmarTransaccion later supplies the document
                ' number.
                .Documento = ""
                .RealizarConsulta()
                ' Results are copied back only on approval. Monto, Cuotas, Plan, TipoPlan and
                ' IdTarjeta replace the values the caller sent.
                If .Aprobado Then
                    'Datos de la Transacción
                    nMonto = .Monto
                    nCuotas = .Cuotas
                    nPlan = .Plan
                    nTipoPlan = .TipoPlan
                    sRespuesta = .Respuesta
                    bAutorizacionManual = .AutorizacionManual
                    bLecturaManual = .LecturaManual

                    'Datos de la Tarjeta
                    sTitular = .Titular
                    sTarjeta = .Tarjeta
                    nIdTarjeta = .IdTarjeta
                    sNroTarjeta = .NroTarjeta
                    sVencimiento = .Vencimiento

                    'Datos del Ticket
                    sAutorizacion = .Autorizacion
                    sLote = .Lote
                    ' The ticket text is trimmed before it is stored.
                    sTicket = Trim(.Ticket)
                    sCodComercio = .CodComercio
                    sIDTerminal = .IDTerminal
                    sTextoAdicional = .TextoAdicional
                    sDevIVATexto = .DevIVATexto
                    'Datos de cheques
                    sCI = Trim(.CI)
                    sTipoCuenta = Trim(.TipoCuenta)
                    sNumeroCuenta = Trim(.NumeroCuenta)
                    sBancoCodigo = Trim(.BancoCodigo)

                    'Datos de la Transacción
                    bDebito = .Debito
                    ' The approved flag and the True return are set only after every result field
                    ' has been copied, so an exception during the copy leaves both False.
                    bAprobado = True
                    RealizarConsulta = True
                Else
                    ' On rejection only the response text is refreshed. The card, ticket and
                    ' cheque fields keep any earlier values.
                    sRespuesta = .Respuesta
                End If
            End With
        Catch Exc As Exception
            ' A failed late-bound call, including one made while the component is Nothing, ends
            ' here. The message goes to Respuesta and the function returns False.
            sRespuesta = Exc.Message
        End Try
    End Function

    '#/**********************************************************************************/
    '#/*   TIPO:            FUNCION ConfirmarTransaccion                                */
    '#/*   PARAMETROS:      NroDoc:String                                               */
    '#/*   TIPO RETORNO:    Bolean                                                      */
    '#/*   USO:             Pasa la transaccion a procesada                             */
    '#/**********************************************************************************/
    Public Function ConfirmarTransaccion(ByVal NroDoc As String) As Boolean
        ' Respuesta is cleared so that each outcome text belongs to this confirmation only.
        sRespuesta = ""
        ConfirmarTransaccion = False
        Try
            With ISOTransAct
                ' Sets the document number that RealizarConsulta cleared. It is the only input
                ' sent for confirmation.
                .Documento = NroDoc
                ' The component's ConfirmarTransaccion result is used directly as the success
                ' test. Both branches copy the component's response text.
                If .ConfirmarTransaccion Then
                    sRespuesta = .Respuesta
                    ConfirmarTransaccion = True
                Else
                    sRespuesta = .Respuesta
                End If
            End With
        Catch Exc As Exception
            sRespuesta = Exc.Message
        End Try
    End Function

    '#/**********************************************************************************/
    '#/*   TIPO:            FUNCION ProcesarCierre                                      */
    '#/*   PARAMETROS:                                                                  */
    '#/*   TIPO RETORNO:    Void                                                        */
    '#/*   USO:             Genera el Cierre de Lote de la empresa bancaria             */
    '#/**********************************************************************************/
    Public Sub ProcesarCierre()
        Try
            With ISOTransAct
                ' Sends only the port and card id before the batch close. Nothing else is sent
                ' here.
                .ComProcesa = nComProcesa
                .IdTarjeta = nIdTarjeta
                ' No success value is returned and Aprobado is left unchanged, so the caller can
                ' judge the close only from Respuesta.
                .ProcesarCierre()
                sRespuesta = .Respuesta
            End With
        Catch Exc As Exception
            sRespuesta = Exc.Message
        End Try
    End Sub

    '#/**********************************************************************************/
    '#/*   TIPO:            Funcion   LeerTarjeta                                       */
    '#/*   PARAMETROS:                                                                  */
    '#/*   TIPO RETORNO:    Bolean                                                      */
    '#/*   USO:             Lee los datos de la tarjeta                                 */
    '#/**********************************************************************************/
    Public Function LeerTarjeta() As Boolean
        LeerTarjeta = False
        sRespuesta = ""
        Try
            With ISOTransAct
                ' This is the only method that passes the caller's SiempreVisible flag to the
                ' component.
                .SiempreVisible = bSiempreVisible
                ' If the read fails without an exception, the method returns False and Respuesta
                ' stays empty, because the component's Respuesta is not read here.
                If .LeerTarjeta Then
                    ' Only the card name, card id, bank code and debit flag are updated. The other
                    ' card fields keep their previous values.
                    sTarjeta = .Tarjeta
                    nIdTarjeta = .IdTarjeta
                    sBancoCodigo = .BancoCodigo
                    bDebito = .Debito
                    LeerTarjeta = True
                End If

            End With
        Catch Exc As Exception
            sRespuesta = Exc.Message
        End Try
    End Function

    '#/***************************************************************************************/
    '#/*   TIPO:            Funcion   ImprimirTransaccion                                    */
    '#/*   PARAMETROS:                                                                       */
    '#/*   TIPO RETORNO:    Bolean                                                           */
    '#/*   USO:             Imprime el archivo generado por la transaccion de trnsAct        */
    '#/***************************************************************************************/

    Public Function ImprimirTransaccion() As Boolean
        ImprimirTransaccion = False
        sRespuesta = ""
        Try
            With ISOTransAct
                ' The component's return value is not examined, so the function returns True
                ' whenever this call does not throw.
                .ImprimirTransaccion()
            End With
            ImprimirTransaccion = True
        Catch Exc As Exception
            sRespuesta = Exc.Message
        End Try
    End Function

#Region " Destructor "
    Public Sub Liberar()
        ' Only this class's reference to the component is dropped. Other methods then fail inside
        ' their Try blocks, and a later IniciarComponente creates a new component with the current
        ' field values.
        ISOTransAct = Nothing
    End Sub
#End Region

End Class
