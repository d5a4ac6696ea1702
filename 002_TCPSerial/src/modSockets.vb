Imports System.Threading
Imports System.Net.Sockets
Imports System.Timers
Imports Dart.PowerTCP.Sockets

Module modSockets

    ''' <summary>
    ''' Wraps one Dart Tcp socket, on either side of the link. It tracks the connection's Key and
    ''' device ID and turns socket callbacks into the events declared below. Connect and Send return
    ''' True when the attempt failed and False when it succeeded.
    ''' </summary>
    Class PowerConexao

        '**********************************************'
        '   Constantes, Declarações, Objetos Privados  '
        '**********************************************'

        'Constantes
        Const READ_BUFFER_SIZE As Integer = 4096
        ''' <summary>
        ''' Milliseconds to wait for an ID once the ID timer starts: 15000 ms, or 15 s.
        ''' </summary>
        Const ESPERA_ID As Integer = 15000

        'Nova declaração
        Dim ReadBuffer(READ_BUFFER_SIZE) As Byte   'Nova declaração do Departamento
        ''' <summary>
        ''' Bytes from earlier segments that FromSerial handed back as not yet a full message. They
        ''' are put in front of the next segment.
        ''' </summary>
        Dim mSobra() As Byte

        'Propriedades Privadas
        Private WithEvents mClient As Tcp
        Private WithEvents mTimer As Timers.Timer

        'Varáveis de controle
        Dim mIP As String
        Dim mPorta As Integer
        ''' <summary>
        ''' Stays -1 for connections built with the parameterless constructor. PowerListener hands
        ''' out keys from 0 upward.
        ''' </summary>
        Dim mKey As Long = -1   'Chave única de acesso
        ''' <summary>
        ''' Zero means no ID has been assigned. The ID timer and the ID lookups in PowerListener
        ''' both test against this value.
        ''' </summary>
        Dim mID As Long = 0     'ID de acesso, idêntico ao número do equipamento
        Dim mAbortarSeNaoReceberID As Boolean = False

        '********************'
        '   Evento Classe    '
        '********************'
        Event MessageReceived(ByVal Mensagens() As String, ByVal Key As Long)
        ''' <summary>
        ''' Shared, so one handler receives errors from every PowerConexao instance.
        ''' </summary>
        Public Shared Event OcorreuErro(ByVal ex As Exception)

        Event NoIDReceived(ByVal Key As Long)
        Event ReceivedID(ByVal ID As Long, ByVal Key As Long)
        Event ConnectionClosed(ByVal ID As Long, ByVal Key As Long)
        Event SendComplete(ByVal Key As Long)
        Event SendBegin(ByVal Key As Long)
        Event SendError(ByVal Key As Long)
        Event Connected()

        '**********************'
        '   Métodos Públicos   '
        '**********************'

        Property IP() As String
            Get
                Return Me.mIP
            End Get
            Set(ByVal value As String)
                Me.mIP = value
            End Set
        End Property

        Property Porta() As Integer
            Get
                Return Me.mPorta
            End Get
            Set(ByVal value As Integer)
                Me.mPorta = value
            End Set
        End Property

        Property ID() As Long
            Get
                Return mID
            End Get
            Set(ByVal value As Long)
                mID = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without a type, so the value is an Object. Callers convert it to Long.
        ''' </summary>
        Property Key()
            Get
                Return mKey
            End Get
            Set(ByVal value)
                mKey = value
            End Set
        End Property

        Property AbortarSeNaoReceberID As Boolean
            Get
                Return mAbortarSeNaoReceberID
            End Get
            Set(ByVal value As Boolean)
                mAbortarSeNaoReceberID = value
                ' Each time this is set to True, a new 15 s timer is created and started. Setting
                ' it to False does not stop a timer that is already running.
                If mAbortarSeNaoReceberID Then AtivarTimerDoRecebimentoDeID()
            End Set
        End Property

        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return mClient.Connected
            End Get
        End Property

        '****************************************************'
        '   Construtores (Passando somente o Client Tcp)     '
        '****************************************************'
        Public Sub New(ByVal Client As Tcp, ByVal Key As Long, Optional ByVal AbortarPorFaltaDeID As Boolean = False)

            Me.mClient = Client
            ' The endpoint is read from an already connected socket. The listener only passes in
            ' sockets from its Connection event.
            Me.mPorta = Me.mClient.RemoteEndPoint.Port
            Me.mIP = Me.mClient.RemoteEndPoint.Address.ToString
            Me.mKey = Key
            ' Goes through the property rather than the field, so the ID timer starts here when
            ' the flag is True.
            Me.AbortarSeNaoReceberID = AbortarPorFaltaDeID

            ' With AutoReceive on, incoming data arrives through mClient_EndReceive. There is no
            ' explicit receive call.
            Me.mClient.AutoReceive = True                                           'O próprio Power Tcp já irá receber pacotes automaticamente.
            Me.mClient.ConnectTimeout = 30000                                       'Tentar conexão durante 30 segundos

        End Sub

        '***********************************'
        '   Construtores (Motaremos nosso)  '
        '***********************************'
        Public Sub New()

            'Variáveis de Controle
            Me.mClient = New Tcp
            Me.mClient.AutoReceive = True   'O próprio Power Tcp já irá receber pacotes automaticamente.
            Me.mClient.ConnectTimeout = 30000 'Vou tentar conexão durante 30 segundos
        End Sub

        '************************************'
        '   Construtores com IP e Porta      '
        '************************************'
        Sub New(ByVal IP As String, ByVal Porta As Integer)

            'Variáveis de controle
            Me.mClient = New Tcp
            Me.mPorta = Porta
            Me.mIP = IP
            Me.mClient.AutoReceive = True
        End Sub

        '****************************************************'
        '   AtivarTimerDoRecebimentoDeID                     '
        '   Detalhe: Ativa o Timer (NO PRIMEIRO RECEBIMENTO  '
        '                           DE DADOS)                '
        '****************************************************'
        Private Sub AtivarTimerDoRecebimentoDeID()
            mTimer = New Timers.Timer(ESPERA_ID)
            mTimer.Start()
        End Sub

        '***************'
        '   Connect()   '
        '***************'
        Function Connect() As Boolean
            'Variável de controle
            Try
                ' Any exception counts as a failed attempt and returns True. A connect that
                ' completes returns False.
                Me.mClient.Connect(Me.mIP, Me.mPorta)           'Tenta conectar...
            Catch ex As SocketException
                Return True
            Catch ex As Exception
                Return True
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Porta arrives as text. A non-numeric value makes CInt throw, which is reported as a
        ''' failure (True). By then mIP has already been replaced.
        ''' </summary>
        Function Connect(ByVal IP As String, ByVal Porta As String) As Boolean

            Try
                Me.mIP = IP
                Me.mPorta = CInt(Porta)
                Me.mClient.Connect(Me.mIP, Me.mPorta)           'Tenta conectar...

            Catch ex As Exception

                Return True
            End Try

            Return False
        End Function

        '**********************'
        '   Função Send()      '
        '**********************'
        Function Send(ByVal Mensagem As String) As Boolean

            Try
                ' On any exception the socket is closed and True is returned. False means the text
                ' was handed to the socket.
                Me.mClient.Send(Mensagem)
            Catch ex As Exception
                Me.mClient.Close()
                Return True
            End Try

            Return False
        End Function

        '*************************'
        '   Funçao SendAsync()    '
        '*************************'
        Sub SendAsync(ByVal Mensagem As String)
            ' SendBegin is raised even when the socket is not connected and nothing is sent.
            RaiseEvent SendBegin(mKey)

            Try
                If Me.mClient.Connected Then
                    Me.mClient.BeginSend(StrToByteArray(Mensagem))
                End If

            Catch ex As Exception
                ' Errors while starting the send are not reported as events. The socket is closed
                ' instead.
                Me.mClient.Close()
            End Try

        End Sub

        '***************************'
        '   Método Close            '
        '***************************'
        Sub Close()
            Me.mClient.Close()
        End Sub

        '******************************************************************************
        '   Para cada EndSend que aconteça, eu verifico se houve excessão.
        '   Isso não impede que eu envie o evendo de SendCompete ao final
        '   Tudo vai ficar separado por uma única chave única (PODERIA MUDAR)
        '******************************************************************************
        Private Sub mClient_EndSend(ByVal sender As Object, ByVal e As Dart.PowerTCP.Sockets.SegmentEventArgs) Handles mClient.EndSend

            ' Errors that occur once the asynchronous send has started are reported here as
            ' SendError, by Key.
            If e.Exception Is Nothing Then
                RaiseEvent SendComplete(mKey)
            Else : RaiseEvent SendError(mKey)
            End If

        End Sub

        '***************************************************************'
        '   mClient_EndReceive                                          '
        '   Detalhe: Para cada EndReceive que acontecer, eu verifico    '
        '             Se houve alguma excessão, caso não haja, então    '
        '             eu observo a quantidade de bytes recebidos, sé    '
        '             esta quantidade for maior que 0, então eu aviso   '
        '             os evendos de atividade                           '
        '***************************************************************'
        Private Sub mClient_EndReceive(ByVal sender As Object, ByVal e As Dart.PowerTCP.Sockets.SegmentEventArgs) Handles mClient.EndReceive

            ' A segment with an exception or with zero bytes is treated as the end of the
            ' connection, and the socket is closed.
            If e.Exception Is Nothing AndAlso e.Segment.Count > 0 Then
                Dim Mensagens() As String
                Dim Sobra() As Byte

                Try

                    If mSobra Is Nothing OrElse mSobra.Length = 0 Then
                        ' With no leftover, the segment buffer is parsed directly. Only its first
                        ' Count bytes are used.
                        Mensagens = FromSerial(e.Segment.Buffer, e.Segment.Count, Sobra)
                    Else
                        Dim TamSobra = mSobra.Length
                        ' The upper bound is TamSobra + Count - 1, so the new length is the old
                        ' length plus the segment length. For example, 3 leftover bytes plus a
                        ' 10-byte segment gives 13 bytes, and the new bytes start at index 3.
                        ReDim Preserve mSobra(TamSobra + e.Segment.Count - 1)
                        Array.Copy(e.Segment.Buffer, 0, mSobra, TamSobra, e.Segment.Count)
                        ' The combined leftover-plus-segment buffer is parsed as one block.
                        Mensagens = FromSerial(mSobra, mSobra.Length, Sobra)
                    End If

                    ' A private copy of the bytes handed back is kept for the next segment.
                    ' Otherwise the leftover is cleared so it is not prepended twice.
                    If Sobra IsNot Nothing AndAlso Sobra.Length <> 0 Then
                        Me.mSobra = New Byte(Sobra.Length - 1) {}
                        Sobra.CopyTo(mSobra, 0)
                    Else
                        Me.mSobra = Nothing
                    End If

                    ' Raised on every non-empty segment, with the strings FromSerial produced for
                    ' it.
                    RaiseEvent MessageReceived(Mensagens, Me.mKey)

                Catch ex As Exception
                    ' Any failure while assembling or raising the message closes the connection.
                    Me.mClient.Close()
                End Try
            Else : Me.mClient.Close()
            End If
        End Sub

        '*************************************************************************'
        '   FromSerial                                                            '
        '   Parametros: Msg: Pacote recebido                                      '
        '               BytesTotal: Tamanho do Pacote recebido pela serial        '
        '               Sobra: Parametro de Retorno será utilizado para controlar '
        '                       os bytes que não completam um pacote              '
        '   DETALHE:    Todo dispositivo nosso manda um STX (Inicio do texto)     '
        '                isso me permite separar as mensagens, eu sempre guardo    '
        '                o ũltimo envio de mensagens, depois parto do  princípio  '
        '                de que todo último pacote que chega esta incompleto.     '
        '*************************************************************************'
        Shared Function FromSerial(ByVal Msg() As Byte, ByVal BytesTotal As Integer, ByRef Sobra() As Byte) As String()
            ' The result always holds one string made from the first BytesTotal bytes of Msg. If
            ' an exception is thrown, the function returns Nothing.
            Try

                Dim Messages() As String
                Dim Index As Integer = 0

                ' BytesTotal is a count, not an upper bound, hence the -1. Msg may be longer than
                ' BytesTotal, for example a reused receive buffer.
                Dim CleanMsg(BytesTotal - 1) As Byte
                Array.Copy(Msg, 0, CleanMsg, 0, BytesTotal)

                ReDim Preserve Messages(Index)
                Messages(Index) = ByteArrayToStr(CleanMsg)

                Return Messages
            Catch ex As Exception
            End Try

        End Function


        '************************************************************************'
        '   mClient_ConnectedChanged                                             '
        '   Detalhe:  Evento gerado, sempre que o cliente mudar de State.        '
        '              A propriedade Client.Connected irá ser verificada         '
        '************************************************************************'
        Private Sub mClient_ConnectedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mClient.ConnectedChanged
            'Variável de controle
            Dim cli As Tcp

            ' The sender is the socket whose state changed. Its current Connected value decides
            ' which event is raised.
            cli = CType(sender, Tcp)

            If cli.Connected Then                       'Estou conectado ?, Sim...
                RaiseEvent Connected()
            Else                                        'Não
                ' Carries mID, which is still 0 if the connection was never given an ID.
                RaiseEvent ConnectionClosed(mID, mKey)
            End If
        End Sub

        '***********************************************************************'
        '   mTimer_Elapsed                                                      '
        '   Detalhe: Se o Timer do ID estourar, então eu vou verificar          '
        '            se eu deveria receber um ID COmo não é o caso, eu encerro  '
        '            a conexão e mando um evento de NoIDReceived                '
        '***********************************************************************'
        Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed

            ' Both conditions are checked when the timer fires, so an ID assigned within the 15 s
            ' keeps the connection open.
            If Me.ID = 0 And Me.AbortarSeNaoReceberID Then
                'Então o cliente tem que me mandar um ID
                mClient.Close()
                ' The socket is closed before NoIDReceived is raised.
                RaiseEvent NoIDReceived(mKey)
            End If
            ' The timer is closed after its first Elapsed, so the check runs only once per timer.
            mTimer.Close()
        End Sub

        '*******************************************************************'
        '   mClient_Trace                                                   '
        '   Detalhe: Sempre que houver um Trace, eu verifico se foi um erro '
        '            caso tenha sido, eu posso mandar para o listener.      '
        '*******************************************************************'
        'Este evendo é responsável por aflorar as mensagens
        Private Sub mClient_Trace(ByVal sender As Object, ByVal e As Dart.PowerTCP.Sockets.SegmentEventArgs) Handles mClient.Trace

            ' Traces that carry no exception are ignored. Only errors reach OcorreuErro.
            If e.Exception Is Nothing Then Exit Sub
            RaiseEvent OcorreuErro(e.Exception)

        End Sub

    End Class

    '***********************************************************************************************************'
    '***********************************************************************************************************'
    '                                         PowerListener                                                    '
    '   Esta classe é responsável por criar os servers para cada uma das instancias das portas abertas.       '
    '   Sua primeira adaptação possível foi para abrir as portas de cada um dos bancos de dados               '
    '***********************************************************************************************************'
    '***********************************************************************************************************'

    Class PowerListener
        '******************************************'
        '   Constantes Declarações e atributos     '
        '******************************************'

        'Declarações
        Public Event ConnectionClosed(ByVal ID As Long, ByVal Key As Long)
        ''' <summary>
        ''' PowerListener accepts many connections on one port. It keeps each one in mClients under
        ''' a Long key assigned in order of arrival. Many keys may carry the same device ID.
        ''' </summary>
        Public Event StartedListen()
        Public Event MessageReceived(ByVal Mensagem() As String, ByVal Key As Long)
        Public Shared Event OcorreuErro(ByVal ex As Exception)

        Public Event SendError(ByVal Key As Long)
        Public Event SendBegin(ByVal Key As Long)
        Public Event FatalError(ByVal Msg As String)
        Public Event SendComplete(ByVal Key As Long)
        Public Event ReceivedID(ByVal ID As Long, ByVal Key As Long)
        Public Event NoIDReceived(ByVal Key As Long)
        Public Event Connected(ByVal IP As String, ByVal Key As Long)

        'Propriedades
        Private WithEvents mServer As Server

        'Variáveis de controle
        Dim mIP As String
        Dim mPorta As Integer
        ''' <summary>
        ''' The next key to hand out. It starts at 0 and only grows, so a lower key always means an
        ''' older connection. It never equals -1, which Close uses to mean "all".
        ''' </summary>
        Dim mKey As Long = 0
        Dim mNumeroDeConexoes As Integer
        Dim mAbortarSeNaoReceberID As Boolean = False
        ''' <summary>
        ''' Holds only the address of the most recent connection.
        ''' </summary>
        Dim mRemoteIP As String

        'Object de ligação
        Dim mClients As Hashtable

        '**********************************************************'
        '           Public Read Properties(Somente Leitura)        '
        '**********************************************************'
        Property IP() As String
            Get
                Return mIP
            End Get
            Set(ByVal value As String)
                mIP = value
            End Set
        End Property

        Property Porta() As Integer
            Get
                Return mPorta
            End Get
            Set(ByVal value As Integer)
                mPorta = value
            End Set
        End Property

        Property AbortarSeNaoReceberID As Boolean
            Get
                Return mAbortarSeNaoReceberID
            End Get
            Set(ByVal value As Boolean)
                mAbortarSeNaoReceberID = value
            End Set
        End Property

        Public ReadOnly Property RemoteIP() As String
            Get
                Return mRemoteIP
            End Get
        End Property

        ''' <summary>
        ''' True if any current connection carries this ID. An ID of 0 matches every connection that
        ''' has not been given one.
        ''' </summary>
        Public ReadOnly Property IsConnected(ByVal ID As Long) As Boolean
            Get
                'Varáveis de controle
                'Vou permitir somente que tenha uma chave única mas todo cliente pode ter muitos IDs
                'Primeira clonagem da tabela para poder manipular depois...(Se não fizer, vou acabar
                'Manipulando enquanto eu se fizer um laço
                Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
                ' The enumeration runs over a clone. Connections added or removed by socket events
                ' during the loop then cannot break the enumerator.
                Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator

                'Vou passar por toda a tabela, procurando meu respectivo ID.
                'Geralmente um equipamento ou seja, mais de um equipamento pode
                'Estar ligado ao mesmo tempo
                While Enumerador.MoveNext
                    If CType(Enumerador.Value, PowerConexao).ID = ID Then Return True
                End While

                Return False
            End Get
        End Property

        '***************************************************************'
        '               Construtor sem passagem de parametros           '
        '***************************************************************'
        Sub New(Optional ByVal AbortarPorFaltaDeID As Boolean = False)
            'Variáveis de Controle
            mServer = New Server
            mClients = New Hashtable

            ' This constructor leaves mIP as Nothing, so Start() listens on the port only, on
            ' every local address.
            Me.mAbortarSeNaoReceberID = AbortarPorFaltaDeID
        End Sub

        '************************************************'
        '           Construtor com parametros           '
        '************************************************'
        Sub New(ByVal IP As String, ByVal Porta As Integer, Optional ByVal AbortarPorFaltaDeID As Boolean = False)

            mIP = IP
            mPorta = Porta

            'Variáveis de controle
            mAbortarSeNaoReceberID = AbortarPorFaltaDeID
            mServer = New Server
            mClients = New Hashtable
        End Sub

        '*********************************************'
        '   Start                                     '
        '   Detalhe: Inicia a Escuta                  '
        '*********************************************'
        Sub Start()
            Try
                ' A missing or empty IP means listening on the port alone. Any other value binds
                ' to that address.
                If mIP Is Nothing Then
                    Me.mServer.Listen(Me.mPorta)
                ElseIf mIP.Length = 0 Then
                    Me.mServer.Listen(Me.mPorta)
                Else
                    Me.mServer.Listen(mIP, Me.mPorta)
                End If
            Catch ex As ArgumentOutOfRangeException
                ' Invalid ports are reported through FatalError. Start does not throw.
                RaiseEvent FatalError("Porta Inválida: " + Me.mPorta.ToString)
            Catch ex As Exception

                ' On success this overload does not raise StartedListen, unlike the two overloads
                ' below.
                RaiseEvent FatalError(ex.Message)
            End Try
        End Sub

        Sub Start(ByVal IP As String, ByVal Porta As Integer)

            Try
                mIP = IP
                mPorta = Porta
                ' Both fields are overwritten before Listen, so they keep the new values even if
                ' Listen fails.
                Me.mServer.Listen(mIP, Me.mPorta)
                RaiseEvent StartedListen()
            Catch ex As ArgumentOutOfRangeException
                RaiseEvent FatalError("Porta Inválida: " + Me.mPorta.ToString)
            Catch ex As Exception

                RaiseEvent FatalError(ex.Message)
            End Try
        End Sub

        Sub Start(ByVal Porta As Integer)
            Try

                mPorta = Porta
                Me.mServer.Listen(Me.mPorta)
                RaiseEvent StartedListen()

            Catch ex As ArgumentOutOfRangeException
                RaiseEvent FatalError("Porta Inválida: " + Me.mPorta.ToString)
            Catch ex As Exception
                RaiseEvent FatalError(ex.Message)
            End Try
        End Sub

        '**********************************************************************'
        '   Métodos com ID                                                     '
        '**********************************************************************'

        '****************'
        '   SendForID    '
        '****************'
        Function SendForID(ByVal Mensagem As String, ByVal ID As Long) As Boolean
            'Varáveis de controle
            'Vou permitir somente que tenha uma chave única mas todo cliente pode ter muitos IDs
            'Primeira clonagem da tabela para poder manipular depois...(Se não fizer, vou acabar
            'Manipulando enquanto eu se fizer um laço
            Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
            ' Runs over a clone of the table, so connections added or removed meanwhile do not
            ' affect the loop.
            Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator

            'Vou passar por toda a tabela, procurando meu respectivo ID.
            'Geralmente um equipamento ou seja, mais de um equipamento pode
            'Estar ligado ao mesmo tempo
            While Enumerador.MoveNext
                ' Only the first connection found with this ID receives the message, and Hashtable
                ' order is not defined. SendAsyncForID, by contrast, sends to every match.
                If CType(Enumerador.Value, PowerConexao).ID = ID Then
                    Dim Key As Long = CType(Enumerador.Value, PowerConexao).Key
                    Return Send(Mensagem, Key)
                End If
            End While

            ' Returns True when no connection has the ID, the same value used for a failed send.
            Return True

        End Function

        '******************'
        '   CloseByID      '
        '******************'
        Function CloseByID(ByVal ID As Long)

            'Varáveis de controle
            Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
            ' Runs over a clone of the table so closing a connection cannot change the collection
            ' while it is being enumerated.
            Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator
            Dim KeyToClose() As Long
            Dim Qto As Integer

            'Vou passar por toda a tabela, procurando meu respectivo ID.
            'Geralmente um equipamento ou seja, mais de um equipamento pode
            'Estar ligado ao mesmo tempo
            Qto = 0

            'Vou passar por toda a tabela, procurando meu respectivo ID.
            'Geralmente um equipamento ou seja, mais de um equipamento pode
            'Estar ligado ao mesmo tempo
            While Enumerador.MoveNext
                If CType(Enumerador.Value, PowerConexao).ID = ID Then
                    Dim Key As Long = CType(Enumerador.Value, PowerConexao).Key
                    ' Collects every key carrying the ID so the oldest one can be chosen
                    ' afterwards.
                    ReDim Preserve KeyToClose(Qto)
                    KeyToClose(Qto) = Key
                    Qto += 1
                End If
            End While

            ' With no match nothing is closed. With several matches only one connection is closed.
            If Qto > 0 Then
                'Vou sempre pegar a menor chave (a conexão mais antiga)
                Array.Sort(KeyToClose)
                ' Keys grow with each accepted connection, so the smallest key is the oldest
                ' connection with this ID.
                Me.Close(KeyToClose(0))
            End If

        End Function

        '******************************************************************************'
        '   Métodos com Key                                                            '
        '******************************************************************************'

        '************'
        '   Send     '
        '************'
        Function Send(ByVal Mensagem As String, ByVal Key As Long) As Boolean
            'Variáveis de controle
            Dim Retorno As Boolean = False

            Try
                ' An unknown key makes the lookup yield Nothing, and the call then throws. That is
                ' caught and reported as a failure (True).
                Retorno = CType(mClients(Key), PowerConexao).Send(Mensagem)
            Catch ex As Exception
                Return True
            End Try

            Return Retorno
        End Function
        ''' <summary>
        ''' Sends to every connection. It returns True if at least one send failed.
        ''' </summary>
        Function Send(ByVal Mensagem As String) As Boolean
            'Variáveis de controle, tenho que percorrer todos os clientes conectados, pois
            'posso usar um mesmo ID para muitos clientes
            Dim Retorno As Boolean = False

            'Primeiro eu gero uma cópia da agenda, pois pode acontecer de eu está percorrendo a tabela
            'E algum cliente ter sido desconectado.

            Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
            Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator

            'Varrendo a tabela para enviar a mensagem a todos os clientes conectados.
            While Enumerador.MoveNext
                ' Or keeps a True from any earlier failure. A later success does not reset it.
                Retorno = Retorno Or CType(Enumerador.Value, PowerConexao).Send(Mensagem)
            End While

            Return Retorno
        End Function

        '******************'
        '   SendAsyncForID '
        '******************'
        Sub SendAsyncForID(ByVal Mensagem As String, ByVal ID As Long)
            'Varáveis de controle
            'Vou permitir somente que tenha uma chave única mas todo cliente pode ter muitos IDs
            'Primeira clonagem da tabela para poder manipular depois...(Se não fizer, vou acabar
            'Manipulando enquanto eu se fizer um laço
            Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
            Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator

            'Vou passar por toda a tabela, procurando meu respectivo ID.
            'Geralmente um equipamento ou seja, mais de um equipamento pode
            'Estar ligado ao mesmo tempo
            While Enumerador.MoveNext
                If CType(Enumerador.Value, PowerConexao).ID = ID Then
                    Dim Key As Long = CType(Enumerador.Value, PowerConexao).Key
                    ' Sends to every connection with this ID, not just the first.
                    SendAsync(Mensagem, Key)
                End If
            End While
        End Sub

        '****************'
        '   SendAsync    ' (Array)
        '****************'
        Sub SendAsync(ByVal Mensagem() As String, ByVal Key As Long)
            'Varáveis de controle
            Dim Y As Integer

            ' GetUpperBound(0) is -1 for an empty array, so nothing is sent. Messages go out in
            ' array order, one SendAsync each.
            For Y = 0 To Mensagem.GetUpperBound(0)
                SendAsync(Mensagem(Y), Key)
            Next Y

        End Sub

        '******************'
        '   SendAsync      '
        '******************'
        Sub SendAsync(ByVal Mensagem As String, ByVal Key As Long)

            ' SendBegin is raised here, before the key is looked up. It is raised even if the key
            ' is unknown and nothing is sent.
            RaiseEvent SendBegin(Key)

            Try
                ' Exceptions, including an unknown key, are swallowed without any event.
                CType(mClients(Key), PowerConexao).SendAsync(Mensagem)
            Catch ex As Exception

            End Try
        End Sub
        '******************************'
        '   SendAsync(ByVal Mensagem)  ' (Array) 
        '******************************'
        Sub SendAsync(ByVal Mensagem() As String)
            'Varáveis de controle
            Dim Y As Integer

            'Passar por toda a matriz...
            For Y = 0 To Mensagem.GetUpperBound(0)
                SendAsync(Mensagem(Y))
            Next Y
        End Sub

        '******************************'
        '   SendAsync(ByVal Mensagem)  '
        '******************************'
        Sub SendAsync(ByVal Mensagem As String)
            'Primeira clonagem da tabela para poder manipular depois...(Se não fizer, vou acabar
            'Manipulando enquanto eu se fizer um laço
            Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
            ' Broadcast over a clone of the table, so connections closing during the loop do not
            ' break the enumeration.
            Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator
            Dim Key As Long

            'Varrendo a tabela para enviar a mensagem a todos os clientes conectados.
            While Enumerador.MoveNext
                Key = CType(Enumerador.Value, PowerConexao).Key
                ' Raised for each connection just before its send is started.
                RaiseEvent SendBegin(Key)
                CType(Enumerador.Value, PowerConexao).SendAsync(Mensagem)
            End While
        End Sub
        '***************'
        '   Close        '
        '***************'
        Sub Close(Optional ByVal Key As Long = -1)

            ' -1 is the default and means close every connection and stop listening. Keys assigned
            ' here are never -1.
            If Key = -1 Then
                'Então é para fechar todos os clientes conectados
                Dim Clientes As Hashtable = CType(mClients.Clone, Hashtable)
                Dim Enumerador As IDictionaryEnumerator = Clientes.GetEnumerator
                Dim Ky As Long
                'Varrendo a tabela para enviar a mensagem a todos os clientes conectados.
                While Enumerador.MoveNext
                    Ky = CType(Enumerador.Value, PowerConexao).Key
                    ' Closing a connection can remove it from mClients through OnConnectionClosed.
                    ' The loop therefore reads only from the clone.
                    CType(Clientes(Ky), PowerConexao).Close()
                End While

                ' Called after the clients are closed, so the server stops accepting only once
                ' existing connections have been shut.
                mServer.Abort()

            Else
                'ELse ele quer fechar somente uma conexão
                CType(mClients(Key), PowerConexao).Close()
            End If

        End Sub

        '******************'
        '   Private Methods'
        '******************'

        '**************'
        '   mServer_Connection
        '   Detalhe:    Este evento é usado pelo socket para notificar sempre que haja uma nova conexão                          
        '               Ao receber esta ação eu faço o seguinte:
        '               1. Eu primeiro bloqueio o uso do Thread, para outros por eu está inserindo uma nova conexão
        '               2. Eu estou inserindo no Hash uma nova conexção (Key | Value) (Key: mKey(Chave única)
        '               3. Value: é um novo objeto de conexão (PowerConexao EstaConexao)
        '               4. Imediatamente após a criação da conexão e associação com a tabela, então eu atribuo os eventos
        '               5. Desta forma eu já abstraio um novo objeto para o PowerListener. Então eu não tenho que lidar  diretamente com 
        '               6. o objeto de conexão do Dart.
        '**************'
        Private Sub mServer_Connection(ByVal sender As Object, ByVal e As Dart.PowerTCP.Sockets.ConnectionEventArgs) Handles mServer.Connection
            'Variáveis de controle
            Dim Conexao As PowerConexao

            ' Locks on the same SyncRoot as OnConnectionClosed, so a key is never added and
            ' removed at the same time.
            SyncLock mClients.SyncRoot

                'Vou criar a conexão que está sendo gerada no dispositivo servidor
                Conexao = New PowerConexao(e.Tcp, mKey, mAbortarSeNaoReceberID)

                'Então a rede Tcp gera uma nova conexão e a introduz em uma variável Tcp chamada e.Tcp
                mRemoteIP = e.Tcp.RemoteEndPoint.Address.ToString

                ' The connection is stored under the current mKey before the counter moves on. Add
                ' would throw if the key already existed, and the counter only grows, so that does
                ' not happen.
                mClients.Add(mKey, Conexao)

                ' Handlers run inside the lock, so they must not wait on code that takes this lock
                ' from another thread.
                RaiseEvent Connected(mRemoteIP, mKey)

                ' Key and connection count are incremented only after the entry has been added.
                mKey += 1
                mNumeroDeConexoes += 1
                'Atribuindo as delegações da conexão com o software que esta escutando.
                '1. Se houver uma mensagem recebida, então eu preciso saber que porta esta mandando para poder
                '2. FIltar os conteúdos.
                AddHandler Conexao.ConnectionClosed, AddressOf OnConnectionClosed
                AddHandler Conexao.MessageReceived, AddressOf OnMessageReceived
                AddHandler Conexao.ReceivedID, AddressOf OnReceiveID
                ' Send events of the connection are not subscribed here. The listener raises its
                ' own SendBegin in SendAsync instead.
                AddHandler Conexao.NoIDReceived, AddressOf OnNoIDReceived
            End SyncLock

        End Sub

        '*************************************************************************'
        '   OnReceiveID: Este método foi inserido para atender aos eventos    '
        '   sempre que ocorra um recebimento de um ID da porta                  '
        '*************************************************************************'
        Private Sub OnReceiveID(ByVal ID As Long, ByVal Key As Long)
            RaiseEvent ReceivedID(ID, Key)
        End Sub

        '*********************************************************************************'
        '   OnNoIDReceived: Este método foi inserido para atender aos eventos sempre que   '
        '   ocorra uma chamada de falta de ID                                             '
        '*********************************************************************************'
        Private Sub OnNoIDReceived(ByVal Key As Long)
            RaiseEvent NoIDReceived(Key)
        End Sub


        '*************************************************************************'
        '   OnConnectionClosed: Sempre que uma conexão for fechada ocorre está  '
        '   chamada                                                             '
        '*************************************************************************'
        Private Sub OnConnectionClosed(ByVal ID As Long, ByVal Key As Long)

            Dim Conexao As PowerConexao

            ' Removal is done under the same lock as insertion in mServer_Connection.
            SyncLock mClients.SyncRoot

                'Quando se fecha uma conexão, na verdade uma reconexão do lado do cliente gera
                'a chamada do close. Daí eu vou retirar a conexão fechada
                Conexao = CType(mClients.Item(Key), PowerConexao)
                ' Only the close handler is detached. The removed PowerConexao is no longer
                ' reachable through mClients.
                RemoveHandler Conexao.ConnectionClosed, AddressOf OnConnectionClosed
                ' After this, lookups by this key no longer find the connection.
                mClients.Remove(Key)
                mNumeroDeConexoes -= 1

                ' Raised inside the lock, after the entry is gone, so handlers no longer see this
                ' key in the table.
                RaiseEvent ConnectionClosed(ID, Key)

            End SyncLock

        End Sub

        '******************************************************************'
        '   OnMessageReceived                                            '
        '   Metodo invocado sempre que ocorre uma Mensagem no Buffer     '
        '   da nova conexão criada.                                      '
        '******************************************************************'
        Private Sub OnMessageReceived(ByVal Mensagem() As String, ByVal Key As Long)
            RaiseEvent MessageReceived(Mensagem, Key)
        End Sub

    End Class

    '***************************************************************************************
    '***************************************************************************************
    '                                   PowerClient
    ' Esta classe é responsável por criar os clientes(lado cliente) de cada um das 
    ' instâncias das portas 
    '***************************************************************************************
    '***************************************************************************************

    Class PowerClient

        '**********************************************'
        '   Constantes, Declarações, Objetos Privados  '
        '**********************************************'

        'Constantes
        Const READ_BUFFER_SIZE As Integer = 4096

        'Nova declaração
        Dim ReadBuffer(READ_BUFFER_SIZE) As Byte   'Nova declaração do Departamento
        ''' <summary>
        ''' PowerClient holds one client-side PowerConexao. When AutoConexao is on, a background
        ''' thread connects and then reconnects after each failure or close. Every attempt waits for
        ''' PermitirReconexao to have been called. Also used by Start to decide whether the
        ''' connection thread is started at all.
        ''' </summary>
        Dim mAutoConexao As Boolean = True

        'Varíaveis de controle
        Dim mIP As String
        Dim mPorta As Integer
        Dim mKey As Long = 0
        Dim mID As Long = 0
        Dim mDelayInicial As Integer = 10000
        ''' <summary>
        ''' In seconds. tClient multiplies it by 1000, giving a 5000 ms pause after every attempt.
        ''' </summary>
        Dim mEsperaEntreTentativas As Integer = 5
        Dim mEstouConectado As Boolean = False


        '*****************************************'
        '   Objetos de sincronismo                '
        '*****************************************'

        Dim mSobra() As Byte

        'Objeto para sinalizar novas mensagens(EVENTOS)
        Dim mAcordaTaskConexao As New ManualResetEvent(True)
        ''' <summary>
        ''' Starts unsignalled, so tClient does not attempt any connection until PermitirReconexao
        ''' has been called.
        ''' </summary>
        Dim mSuspendeReconexao As New ManualResetEvent(False)

        '********************'
        '   Evento Classe    '
        '********************'
        Public Event MessageReceived(ByVal Mensagem() As String)
        Public Shared Event OcorreuErro(ByVal ex As Exception)
        Event DuplicatedID(ByVal ID As Long)
        Event SendComplete()
        Event SendBegin()
        Event SendError()
        Event Connected()
        Event ConnectionClosed()
        Event ConnectionFailed()
        Event Connecting()

        '**********************'
        '   Métodos Públicos   '
        '**********************'

        '****************************************'
        '   Criei um controle de ler portas      '
        '   Esta variaável informa se o cliente  '
        '   esta ou não suscetível a leitura     '
        '                                        '
        '****************************************'

        'PowerConexao
        WithEvents mPowerConexao As New PowerConexao

        Property AutoConexao() As Boolean
            Get
                Return Me.mAutoConexao
            End Get
            Set(ByVal value As Boolean)
                Me.mAutoConexao = value
            End Set
        End Property

        Property IP() As String
            Get
                Return Me.mIP
            End Get
            Set(ByVal value As String)
                Me.mIP = value
                ' Also copied into the connection object, which is what Connect actually uses.
                mPowerConexao.IP = Me.mIP
            End Set
        End Property

        Property Porta() As Integer
            Get
                Return Me.mPorta
            End Get
            Set(ByVal value As Integer)
                Me.mPorta = value
                mPowerConexao.Porta = Me.mPorta
            End Set
        End Property

        Property DelayInicial()
            Get
                Return Me.mDelayInicial
            End Get
            Set(ByVal value)
                ' The property is untyped, so a value that cannot be converted makes CInt throw.
                Me.mDelayInicial = CInt(value)
            End Set
        End Property

        '***************************************************************'
        '   Eu estou repassando a opção dizendo se o cliente esta ou    '
        '   não conectado                                               '
        '***************************************************************'
        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return mPowerConexao.IsConnected
            End Get
        End Property

        '******************************'
        '           Construtor Geral   '
        '******************************'
        Public Sub New(ByVal IP As String, ByVal Porta As Integer, Optional ByVal AutoConexao As Boolean = True)

            'Atributos da classe
            Me.IP = IP
            ' Goes through the properties so the connection object receives the address and port
            ' as well.
            Me.Porta = Porta
            mAutoConexao = AutoConexao

            'Variáveis de controle
            mThread = New Thread(AddressOf Me.tClient)

        End Sub

        '************************************************************************************************'
        '   tClient                                                                                      '
        '   Detalhe: É um Thread(Tarefa) Foi decidido utilizar tarefas no modelo de clientes, pois       '
        '   então tenho todos controlado.                                                               '
        '   A criação de um sinalizador de reconectar deve ser entre conexões quando algum serviço cair '
        '************************************************************************************************'
        Private Sub tClient()

            Do
                'Vou sempre deixar este Thread como modo de alerta, pois eu posso querer, sempre que alguma
                'operação seja gerada, acordar esta tarefa.

                mAcordaTaskConexao.WaitOne()            'Espere até acordar
                ' Resetting right after waking means the next pass blocks until a failure or a
                ' close sets the event again.
                mAcordaTaskConexao.Reset()              'Agora eu durmo, estes comandos servem para o controle das threads
                ' Blocks here while ProibirReconexao is in effect. It does not stop a connection
                ' that is already up.
                mSuspendeReconexao.WaitOne()            'Quando a tarefa for acordada, eu vou verificar se estou autorizado a reconectar

                RaiseEvent Connecting()
                'Iniciando a conexão e mandando uma mensagem de reconexão
                Thread.Sleep(200)

                'Esta comando é uma afirmação, pois, não existe nada que afirme
                If mPowerConexao.Connect Then
                    ' Connect returns True on failure. The wake event is set again so the next
                    ' pass retries without waiting for a close.
                    RaiseEvent ConnectionFailed()
                    ' On success the event stays reset, and the thread next waits for
                    ' mPowerConexao_ConnectionClosed to wake it.
                    mAcordaTaskConexao.Set()
                End If

                ' Runs after every attempt, so retries are at least 5 s apart.
                Thread.Sleep(mEsperaEntreTentativas * 1000)
            Loop

        End Sub

        '*********************************************************************************************************' 
        '   TryConnect: Esta função serve para uma simples verificação se o dispositivo está acessível         '
        '   para uma conexão                                                                                     '
        '*********************************************************************************************************' 

        Function TryConnect() As Boolean
            ' Connects directly on the caller's thread, so it blocks for up to the 30 s connect
            ' timeout. Like Connect, it returns True on failure.
            Return mPowerConexao.Connect
        End Function

        '************************************'
        '   Métodos de Partida do Processo   '
        '************************************'
        Sub Start()
            ' Without AutoConexao, Start does nothing. The caller then has to use Conectar or
            ' TryConnect.
            If mAutoConexao Then StartThread()
        End Sub
        Sub Start(ByVal IP As String, ByVal Porta As Integer)
            Me.IP = IP
            Me.Porta = Porta
            If mAutoConexao Then StartThread()
        End Sub

        '**********************'
        ' Conectar com IP/Porta'
        '**********************'
        Function Conectar() As Boolean
            Return mPowerConexao.Connect
        End Function
        Function Conectar(ByVal IP As String, ByVal Porta As Integer) As Boolean
            Me.IP = IP
            Me.Porta = Porta
            Return mPowerConexao.Connect
        End Function

        '*********************************'
        '   Método: Close                '
        '   Detalhe: Este método irá     '
        '   encerrar a conexão corrente  '
        '*********************************'
        Sub Close()
            mPowerConexao.Close()
        End Sub

        '*******************************************************************************'
        '   Métodos Públicos para controlar reconexões                                '
        '   Detalhe: Esta é uma forma de controlar quando você mesmo quiser fechar    '
        '            uma conexão ou existir outras formas de como fechar uma conexão  '
        '            É possível quando acontecer um close normal ou de evento          '
        '            desta maneira a conexão pode ser fechada porém o software        '
        '            Sempre indica que você vai reestabeler esta conexão              '
        '*******************************************************************************'
        Sub ProibirReconexao()
            ' Only blocks the next attempt at its WaitOne. It does not close the current
            ' connection.
            mSuspendeReconexao.Reset()
        End Sub
        Sub PermitirReconexao()
            ' Must be called once before the first automatic connection, because the event starts
            ' unsignalled.
            mSuspendeReconexao.Set()
        End Sub

        '***************************************************************'
        '   Variáveis de controle de Threads                            '
        '***************************************************************'
        Private mThread As Thread

        '***************************************************************************************************'
        '   StartThread                                                                                     '
        '   Detalhe: Sempre que se for usar uma thread, então criei será necessário utilizar              '
        '   estados de inicialização como este: Starting e Stard                                            '
        '   Ester paradigmas foram criados em Visual Basic, contudo todos os métodos e objetos de Thread    '
        '   serão mantidos dentro deste paradigma                                                           '
        '***************************************************************************************************'
        Sub StartThread()

            With mThread
                ' A .NET Thread can be started only once, so a second Start is ignored. A thread
                ' that has stopped cannot be run again.
                If .ThreadState = Threading.ThreadState.Unstarted Then
                    .Name = "tClient"
                    ' A background thread does not keep the process alive when the application
                    ' exits.
                    .IsBackground = True
                    .Start()
                End If
            End With
        End Sub

        '***************************************************************'
        '                   Construtor Simplificado                     '
        '***************************************************************'

        Public Sub New()
            ' The thread object is created here, but it only runs once StartThread is called.
            mThread = New Thread(AddressOf Me.tClient)
        End Sub

        '***************************************************************'
        '                   Função Send                                 '
        '***************************************************************'
        Function Send(ByVal Mensagem As String) As Boolean
            'Finalmente chamo o método send, para qual foi o construtor
            Return mPowerConexao.Send(Mensagem)
        End Function
        Sub SendAsync(ByVal Mensagem As String)

            'Finalmente chamo o método send, para qual foi o construtor
            mPowerConexao.SendAsync(Mensagem)

        End Sub
        Sub SendAsync(ByVal Mensagem() As String)

            'Declaração de Parametro
            Dim Y As Integer

            'Finalmente chamo o método send, para qual foi o construtor
            For Y = 0 To Mensagem.GetUpperBound(0)
                mPowerConexao.SendAsync(Mensagem(Y))
            Next Y

        End Sub

        '********************************************************************'
        '       Métodos Privados                                             '
        '       Detalhe: Estão aqui, a maioria destes eventos servirão       '
        '       para multiplicar aos consumidores do componente , Menssagens '
        '                                                                   '
        '********************************************************************'

        '************************'
        '       Evento Connected '
        '************************'
        Private Sub mPowerConexao_Connected() Handles mPowerConexao.Connected
            RaiseEvent Connected()
        End Sub

        '*****************************************************************'
        '   AcordaThreadConexao                                           '
        '   Detalhe: Este evento foi criado para acordar a thread de      '
        '   conexao                                                       '
        '   Lembrando que ele deverá sempre está servindo de modelo       '
        '   para enciar a conexao para dar início da verificação de      '
        '   tentar reconectar                                             '
        '*****************************************************************'
        Private Sub AcordaThreadConexao()
            ' Lets tClient continue past its first WaitOne. It still also needs mSuspendeReconexao
            ' to be signalled.
            mAcordaTaskConexao.Set()
        End Sub

        Private Sub mPowerConexao_SendBegin(ByVal Key As Long) Handles mPowerConexao.SendBegin
            RaiseEvent SendBegin()
        End Sub
        Private Sub mPowerConexao_SendComplete(ByVal Key As Long) Handles mPowerConexao.SendComplete
            RaiseEvent SendComplete()
        End Sub
        Private Sub mPowerConexao_SendError(ByVal Key As Long) Handles mPowerConexao.SendError
            RaiseEvent SendError()
        End Sub

        '*************************************'
        '   Aviso sempre que haja uma conexão '
        '*************************************'
        Private Sub mPowerConexao_ConnectionClosed(ByVal ID As Long, ByVal Key As Long) Handles mPowerConexao.ConnectionClosed
            ' Handlers run before the reconnect thread is woken.
            RaiseEvent ConnectionClosed()

            'Depois de despertar a thread para reconectar eu removo
            'Quando alguém fecha conexão na maioria das vezes é porque
            'Está enviado uma mensagem de desconexão para o servidor, assim
            'Não há sentido em reconectar
            AcordaThreadConexao()
        End Sub
        Private Sub mPowerConexao_ReceivedID(ByVal ID As Long, ByVal Key As Long) Handles mPowerConexao.ReceivedID
            ' ReceivedID from the connection is raised here as DuplicatedID, carrying only the ID.
            RaiseEvent DuplicatedID(ID)
        End Sub

        '*****************************************************'
        '       MessageReceived                             '
        '       Ao receber uma mensagem, eu apenas repasso  '
        ' quem foi o remetente                               '
        '*****************************************************'
        Private Sub mPowerConexao_MessageReceived(ByVal Mensagens() As String, ByVal Key As Long) Handles mPowerConexao.MessageReceived
            ' The connection key is dropped, because a PowerClient has only one connection.
            RaiseEvent MessageReceived(Mensagens)
        End Sub
    End Class

End Module
