Option Explicit On 

Imports System.Configuration.Assemblies
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Solrimex.Communications
Imports System.Timers
Imports System.Threading
Imports System.Collections

Module modMain


    ''' <summary>
    ''' Serial port whose DataAvailable event feeds LePortaCom and the serial cache, and which
    ''' EscrevePortaCom writes to under mMutex.
    ''' </summary>
    Public WithEvents mSerial As New Solrimex.Communications.SerialConnection
    ''' <summary>
    ''' Set to a 10000 ms interval in Main, so the elapsed-time panel is refreshed every ten seconds
    ''' after InicializaTimers starts it.
    ''' </summary>
    Private WithEvents mTimerTimeElapsed As Timers.Timer
    Public WithEvents mServer As New modSockets.PowerListener(False)
    ''' <summary>
    ''' Checks for connections that have gone silent. InicializaTimers sets its interval to half the
    ''' configured timeout, and starts it only when the protocol combo's index is 1 or higher.
    ''' </summary>
    Private WithEvents mTimerFalhaCom As Timers.Timer
    Public WithEvents mClient As New modSockets.PowerClient
    ''' <summary>
    ''' Held by EscrevePortaCom around each write, so writes coming from the server thread, the
    ''' client and the timer handler do not interleave on the port.
    ''' </summary>
    Public mMutex As New Mutex(False)
    ''' <summary>
    ''' Serializes GravaLog, which opens, appends to and closes the day's log file on each call from
    ''' several threads.
    ''' </summary>
    Private mSemLiberaLog As New Mutex

    ''' <summary>
    ''' Live connections keyed by the server's connection Key. In "Protocolo" mode the values are
    ''' strcItemConexoes; otherwise they are strcItemCnx. Other threads read it through Clone
    ''' snapshots, and LockListaConectados guards the changes.
    ''' </summary>
    Public mListaVivos As Hashtable
    ''' <summary>
    ''' Maps a device ID to the Key of its live connection. UpdateConection uses it to find an older
    ''' connection of the same device. "0000" is never stored here.
    ''' </summary>
    Public mListaKeyIDVivos As Hashtable
    ''' <summary>
    ''' Disconnected devices keyed by ID, with their failure counts. DeleteConnection fills it and
    ''' UpdateConection empties an entry when the ID is seen again.
    ''' </summary>
    Public mListaMortos As Hashtable
    ''' <summary>
    ''' Age in days beyond which EliminaLogsAntigos deletes a log file.
    ''' </summary>
    Public mLogDiasMantidos As Integer = 15
    Public mLogDir As String = DFT_LOG_DIR
    ''' <summary>
    ''' Date of the last log clean-up check. The first server message received on a new day updates
    ''' it and runs EliminaLogsAntigos.
    ''' </summary>
    Public mSalvaData As Date
    Public Const DFT_LOG_DIR As String = "C:\LOG_NETALARM"
    ''' <summary>
    ''' Open error conditions, keyed by IP followed by "com" (communication lost) or "tel" (phone
    ''' line missing). The values are always 0, and the count drives the "Erros" status panel.
    ''' merros guards it.
    ''' </summary>
    Public erros As New Hashtable
    Public merros As New Mutex
    ''' <summary>
    ''' Outgoing message layouts. IniControls fills the four Falha, Retorno, Falta and RetLinha
    ''' formats, and the Monta* functions read them.
    ''' </summary>
    Public mFormatoMensagem As strcMsgFormato
    Public mFormatoMensagemFalha As strcMsgFormato
    Public mFormatoMensagemRetorno As strcMsgFormato
    Public mFormatoMensagemFalta As strcMsgFormato
    Public mFormatoMensagemRetLinha As strcMsgFormato

    Private mfrmMain As frmMain
    ''' <summary>
    ''' Counts server connections: one is added in mServer_Connected and one taken away in
    ''' mServer_ConnectionClosed, and the count is shown by ShowConexoes.
    ''' </summary>
    Public mConexoes As Integer = 0

    ''' <summary>
    ''' LePortaCom asks for at most this many bytes per read. Its buffer is declared with this
    ''' number as the upper bound, so it has one element more.
    ''' </summary>
    Public Const BUFFER_COM_SIZE As Integer = 512

    ''' <summary>
    ''' AddCacheSerial sets this signal and tTXSerial waits on it. tTXSerial resets it only while
    ''' holding LockCacheSerial.
    ''' </summary>
    Private mAcordatTXSerial As New ManualResetEvent(False)
    Public LockCacheSerial As New Mutex
    Public LockListaConectados As New Mutex
    Public LockListaDesconectados As New Mutex
    ''' <summary>
    ''' Serial input that is waiting to be sent over TCP. AddCacheSerial appends to it and tTXSerial
    ''' empties it, both under LockCacheSerial.
    ''' </summary>
    Private mCacheSerial As String
    Private mDataCacheSerial As Date
    Private mThreadTxSerial As Thread

    ''' <summary>
    ''' Entry for one server connection in "Protocolo" mode, stored by value. A changed copy
    ''' therefore has to be put back into mListaVivos and the list box for the change to be seen. ID
    ''' stays "0000" until UpdateConection learns the real one.
    ''' </summary>
    Public Structure strcItemConexoes
        'LISTA DE CONEXOES TCP [Modo Protocolo]
        Dim Key As Long
        Dim ID As String
        Dim DataConexao As DateTime
        Dim DataAlive As DateTime
        Dim IP As String
        Dim Falhas As Integer
        Dim Conectado As Boolean
        Dim Lineon As Boolean
        Dim Retorno As Boolean

        ''' <summary>
        ''' Text shown by lstConexoes and lstDesconectados. For a disconnected entry, DataConexao
        ''' holds the disconnection time set by DeleteConnection, so it is labelled "Desconexão".
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim tRet As String

            If Me.Conectado Then
                tRet = "ID:" & Me.ID & " - IP<" & Me.IP & "> - Falhas:" & Me.Falhas.ToString & " - Conexão:" & _
                    Me.DataConexao.ToString("dd/MMM HH:mm:ss") & " - Alive:" & Me.DataAlive.ToString("HH:mm:ss")
            Else
                tRet = "ID:" & Me.ID & " - IP<" & Me.IP & "> - Falhas:" & Me.Falhas.ToString & " - Desconexão:" & _
                    Me.DataConexao.ToString("dd/MMM HH:mm:ss")
            End If

            Return tRet
        End Function

    End Structure
    Public Structure strcConfig
        Dim Nome As String
        Dim Porta As String
        Dim Baud As Integer
        Dim Parity As String
        Dim DataBits As String
        Dim StopBits As String
        Dim Flow As String
        Dim IPRemoto As String
        Dim PortaRemota As Integer
        Dim WaitBeforeTx As Integer
        Dim TcpMode As Integer
        Dim TcpVias As Integer
        Dim EnviarACK As Boolean
        Dim LocalHost As Boolean

        Dim modoProtocolo As String
        Dim Receiver As String
        Dim LineCard As String
        Dim TimeOutFalha As Integer
        Dim MaxMag As Integer
        Dim FormatoMsgFalha As strcMsgFormato
        Dim FormatoMsgRetorno As strcMsgFormato
        Dim FormatoMsgFalta As strcMsgFormato
        Dim FormatoMsgRetLinha As strcMsgFormato
    End Structure
    ''' <summary>
    ''' Layout of a generated message. When IsContactID is True, the Monta* functions build a spaced
    ''' field layout. Otherwise they join Inicio, Texto and Fim. In ACCT, a fifth character "1"
    ''' makes callers use its first four characters in place of the device ID.
    ''' </summary>
    Public Structure strcMsgFormato
        Dim Texto As String
        Dim Inicio As String
        Dim Fim As String
        Dim ACCT As String
        Dim MessageType As String
        Dim EventQualifier As String
        Dim EventCode As String
        Dim Group As String
        Dim Origem As String
        Dim Zone As String
        Dim IsContactID As Boolean
        Dim Habilitado As Boolean
    End Structure
    ''' <summary>
    ''' Fields cut by DeMuxMsg from a 16-character message at fixed offsets. IsAlive is True when
    ''' the middle eleven characters match those of ACK.
    ''' </summary>
    Public Structure strcMsgProtocolada
        Dim ID As String
        Dim MessageType As String
        Dim EventQualifier As String
        Dim EventCode As String
        Dim GroupNumber As String
        Dim DataType As String
        Dim ZoneUser As String
        Dim CheckSum As String
        Dim IsAlive As Boolean
    End Structure

    ''' <summary>
    ''' Called from the serial transmit thread and the server thread. The call is re-posted to the
    ''' form's thread before the status panels are touched.
    ''' </summary>
    Private Sub ShowNumMsg()
        If mfrmMain.InvokeRequired Then
            mfrmMain.BeginInvoke(New MethodInvoker(AddressOf ShowNumMsg))
            Return
        End If
        mfrmMain.UltraStatusBar1.Panels("MsgTcp").Text = "RX TCP: " & nMsgRXTcp.ToString
        mfrmMain.UltraStatusBar1.Panels("MsgCom").Text = "RX COM: " & nMsgRXCOM.ToString
    End Sub

    ''' <summary>
    ''' Creates the shared lists, timers and transmit thread, then shows the form modally. Main
    ''' returns only when the form closes, which ends the application.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Dim Erro As Exception

        mSalvaData = Now.Date
        mListaVivos = New Hashtable
        mListaMortos = New Hashtable
        mListaKeyIDVivos = New Hashtable
        ' Interval in milliseconds, so the elapsed time shown on the status bar moves in
        ' ten-second steps.
        mTimerTimeElapsed = New Timers.Timer(10000)
        mTimerFalhaCom = New Timers.Timer

        ' Only created here. StartThreadTxSerial starts it later.
        mThreadTxSerial = New Thread(AddressOf tTXSerial)
        mfrmMain = New frmMain
        ' The timers' handlers change the form, so they run on its thread.
        mTimerTimeElapsed.SynchronizingObject = mfrmMain
        mTimerFalhaCom.SynchronizingObject = mfrmMain
        ' Runs before ShowDialog, so the port list, default settings and message formats are in
        ' place when the form first appears.
        IniControls()
        Try
            mfrmMain.ShowDialog()
        Catch Erro
            MsgBox("Erro Posição 1" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the reference time for the elapsed-time display and starts the timers. If parsing the
    ''' timeout text fails, the message box appears after mTimerTimeElapsed has already started.
    ''' </summary>
    Public Sub InicializaTimers()
        Dim Erro As Exception

        Try
            mInicio = Now
            mTimerTimeElapsed.Start()

            If mfrmMain.cboProtocolo.SelectedIndex >= 1 Then
                ' Half the timeout, in milliseconds: a timeout of 60 gives 60 * 1000 / 2 = 30000.
                ' Because the handler tests "more than 60 seconds" at each 30-second tick, a
                ' silent connection is caught between 60 and 90 seconds after its last message.
                mTimerFalhaCom.Interval = Integer.Parse(mfrmMain.txtTimeOutFalha.Text) * 1000 / 2
                mTimerFalhaCom.Start()
            End If
        Catch Erro
            MsgBox("Erro Posição 2" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub FinalizaTimers()
        mTimerTimeElapsed.Stop()
        mTimerFalhaCom.Stop()
    End Sub

    ''' <summary>
    ''' Matches the indexes of optVias. DesabilitarSaidaSerial stops anything being written to the
    ''' serial port, and DesabilitarSaidaTCP stops serial input being sent over TCP.
    ''' </summary>
    Public Enum enVias As Integer
        DuasVias = 0
        DesabilitarSaidaSerial = 1
        DesabilitarSaidaTCP = 2
    End Enum

    ''' <summary>
    ''' Maps the checked option to enVias. An index outside 0 to 2, such as -1 when nothing is
    ''' checked, leaves Retorno at its default 0, which is DuasVias.
    ''' </summary>
    Private Function GetModoVias() As enVias
        Dim Retorno As enVias

        Select Case mfrmMain.optVias.CheckedIndex
            Case enVias.DuasVias : Retorno = enVias.DuasVias
            Case enVias.DesabilitarSaidaSerial : Retorno = enVias.DesabilitarSaidaSerial
            Case enVias.DesabilitarSaidaTCP : Retorno = enVias.DesabilitarSaidaTCP
        End Select

        Return Retorno
    End Function

    ''' <summary>
    ''' Turns each character into one byte with Asc, growing the array by one element per character.
    ''' An empty string gives Nothing, since the array is never dimensioned.
    ''' </summary>
    Public Function StrToByteArray(ByVal Buffer As String) As Byte()
        Dim x As Integer
        Dim tArray() As Byte

        For x = 0 To Buffer.Length - 1
            ReDim Preserve tArray(x)
            tArray(x) = Asc(Buffer.Chars(x))
        Next x

        Return tArray
    End Function

    ''' <summary>
    ''' Inverse of StrToByteArray: each byte becomes one character through Chr, so the string's
    ''' length equals the array's length.
    ''' </summary>
    Public Function ByteArrayToStr(ByVal Buffer() As Byte) As String
        Dim x As Integer
        Dim tString As String = ""

        For x = 0 To Buffer.GetUpperBound(0)
            tString = tString & Chr(Buffer(x))
        Next x

        Return tString
    End Function

#Region "Iniciar Controles"
    ''' <summary>
    ''' Fills the port combo with COM1 to COM255 and sets the default serial and protocol settings.
    ''' It then fills the four message formats, which differ only in EventQualifier (E or R) and
    ''' EventCode. Each ACCT ends in "0", so no ID substitution happens by default.
    ''' </summary>
    Private Sub IniControls()
        Dim i As Integer
        Dim p As ValueListItem
        ' Each item's DataValue equals its display text, so assigning "COM1" to Value below
        ' selects the first item.
        For i = 1 To 255
            p = New ValueListItem
            p.DisplayText = "COM" & i.ToString
            p.DataValue = "COM" & i.ToString
            mfrmMain.cboPorta1.Items.Add(p)
        Next i

        mfrmMain.cboPorta1.Value = "COM1"
        mfrmMain.cboParity1.Value = "None"
        mfrmMain.cboBaud1.Value = 9600
        mfrmMain.cboStop1.Value = "1"
        mfrmMain.cboData1.Value = 8
        mfrmMain.cboFlow1.Value = "None"
        mfrmMain.cboProtocolo.Value = "Transparente"

        With mFormatoMensagemFalha
            .ACCT = "99990"
            .EventCode = "354"
            .EventQualifier = "E"
            .Group = "00"
            .Habilitado = False
            .IsContactID = True
            .MessageType = "18"
            .Origem = "C"
            .Texto = ""
            .Inicio = ""
            .Fim = ""
            .Zone = "000"
        End With

        With mFormatoMensagemRetorno
            .ACCT = "99990"
            .EventCode = "354"
            .EventQualifier = "R"
            .Group = "00"
            .Habilitado = False
            .IsContactID = True
            .MessageType = "18"
            .Origem = "C"
            .Texto = ""
            .Inicio = ""
            .Fim = ""
            .Zone = "000"
        End With

        With mFormatoMensagemFalta
            .ACCT = "99990"
            .EventCode = "351"
            .EventQualifier = "E"
            .Group = "00"
            .Habilitado = False
            .IsContactID = True
            .MessageType = "18"
            .Origem = "C"
            .Texto = ""
            .Inicio = ""
            .Fim = ""
            .Zone = "000"
        End With

        With mFormatoMensagemRetLinha
            .ACCT = "99990"
            .EventCode = "351"
            .EventQualifier = "R"
            .Group = "00"
            .Habilitado = False
            .IsContactID = True
            .MessageType = "18"
            .Origem = "C"
            .Texto = ""
            .Inicio = ""
            .Fim = ""
            .Zone = "000"
        End With

    End Sub
#End Region

#Region "Cache Serial"
    ''' <summary>
    ''' Appends under the lock and then wakes the transmit thread. Several reads that arrive before
    ''' the thread wakes are sent as one block.
    ''' </summary>
    Public Sub AddCacheSerial(ByVal Msg As String)
        LockCacheSerial.WaitOne()
        mCacheSerial = mCacheSerial & Msg
        LockCacheSerial.ReleaseMutex()
        mAcordatTXSerial.Set()
    End Sub

    ''' <summary>
    ''' Waits for AddCacheSerial, sleeps txtWait milliseconds so that more serial input can gather,
    ''' then empties the cache and sends it through the client or the server. The wait is read once,
    ''' when the thread starts, so a new value takes effect only on a new thread.
    ''' </summary>
    Private Sub tTXSerial()
        Dim tCache As String
        Dim tTempo As Integer = Integer.Parse(mfrmMain.txtWait.Text)

        Do
            mAcordatTXSerial.WaitOne()
            Thread.Sleep(tTempo)

            LockCacheSerial.WaitOne()
            tCache = mCacheSerial
            mCacheSerial = ""
            ' The reset happens inside the lock. An AddCacheSerial call that comes after the
            ' release sets the signal again, so its data causes another pass.
            mAcordatTXSerial.Reset()
            LockCacheSerial.ReleaseMutex()

            ' When the port is closed, the text already taken from the cache is dropped.
            If mSerial.IsOpen Then
                AddListaMsg(tCache, enTiposMsg.COM, 0)
                nMsgRXCOM += 1
                ShowNumMsg()

                ' opModo index 0 sends through the TCP client and index 1 through the server. Any
                ' other index sends nothing, although the message is still listed and counted.
                Select Case mfrmMain.opModo.CheckedIndex
                    Case 0
                        mClient.Send(tCache)
                    Case 1
                        mServer.Send(tCache)
                End Select
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Starts the thread only while it has never run, so repeated calls do nothing. As a background
    ''' thread, it does not keep the process alive once the form closes.
    ''' </summary>
    Public Sub StartThreadTxSerial()
        With mThreadTxSerial
            If .ThreadState = ThreadState.Unstarted Then
                .Name = "tTxSerial"
                .IsBackground = True
                .Start()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Aborts the current transmit thread; whatever is still in mCacheSerial stays there for the
    ''' next thread.
    ''' </summary>
    Public Sub StopThreadTxSerial()
        With mThreadTxSerial
            .Abort()
        End With
        ' An aborted thread cannot be started again: the next activation gets a new one.
        mThreadTxSerial = New Thread(AddressOf tTXSerial)
    End Sub


#End Region

#Region "Eventos de Mensagens COM"
    ' The client's connection thread tells of each attempt: the status bar is changed on the
    ' form's thread.
    Private Sub mClient_Connecting() Handles mClient.Connecting
        If mfrmMain.InvokeRequired Then
            mfrmMain.BeginInvoke(New MethodInvoker(AddressOf mClient_Connecting))
            Return
        End If
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Appearance.ForeColor = Drawing.Color.Blue
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Conectando..."
    End Sub

    ''' <summary>
    ''' Unlike mClient_Connecting, this changes the form directly, without marshalling to the form's
    ''' thread.
    ''' </summary>
    Private Sub mClient_Connected() Handles mClient.Connected
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Appearance.ForeColor = Drawing.Color.DarkGreen
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Conectado"
        AddLog("Conectado")
    End Sub
    ''' <summary>
    ''' Plain list entry: Text is what the list box shows. It is used for message lines and for log
    ''' lines.
    ''' </summary>
    Public Structure strcItemLista
        Dim Key As Long
        Dim Text As String
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Structure
    ''' <summary>
    ''' Entry for one server connection outside "Protocolo" mode. It is kept both in lstConexoes and
    ''' in mListaVivos under the same Key.
    ''' </summary>
    Public Structure strcItemCnx
        Dim Key As Long
        Dim IP As String
        Dim Data As Date

        Public Overrides Function ToString() As String
            Dim tRet As String

            tRet = " - IP:" & IP & " - " & Data.ToString("dd/MMM HH:mm:ss")

            Return tRet
        End Function
    End Structure
    Public Enum enTipoMsg As Integer
        Falha = 0
        Retorno = 1
        Falta = 2
        Retlinha = 3
    End Enum
    ''' <summary>
    ''' Chooses the "[COM]" or "[TCP]" prefix in AddListaMsg.
    ''' </summary>
    Public Enum enTiposMsg As Integer
        TCP = 0
        COM = 1
    End Enum
    ''' <summary>
    ''' Adds a time-stamped line at the top of lstMsg and then removes lines from the bottom until
    ''' the count is at most MaxMsg. For example, with MaxMsg at 100, the 101st insert drops the
    ''' oldest line. For COM lines the IP argument is ignored.
    ''' </summary>
    Public Sub AddListaMsg(ByVal Msg As String, ByVal tipo As enTiposMsg, ByVal IP As String)
        Dim tStr As String
        Dim tItem As strcItemLista

        ' The list belongs to the form's thread: a call from another thread, such as the serial
        ' transmit thread, is handed to it, in order.
        If mfrmMain.InvokeRequired Then
            mfrmMain.BeginInvoke(New Action(Of String, enTiposMsg, String)(AddressOf AddListaMsg), Msg, tipo, IP)
            Return
        End If

        Select Case tipo
            Case enTiposMsg.COM
                tStr = " -> [COM] - Porta: " & mfrmMain.cboPorta1.SelectedText & " - "
            Case enTiposMsg.TCP
                tStr = " -> [TCP] - IP: " & IP & " - "
        End Select

        tItem.Text = Now.ToString("dd/MMM/yyyy HH:mm:ss") & tStr & " <" & Msg & ">"
        mfrmMain.lstMsg.Items.Insert(0, tItem)
        While mfrmMain.lstMsg.Items.Count > mfrmMain.MaxMsg.Value
            mfrmMain.lstMsg.Items.RemoveAt(mfrmMain.lstMsg.Items.Count - 1)
        End While
    End Sub
    ''' <summary>
    ''' Puts a time-stamped line at the top of lstConexoes, the same box that holds connection
    ''' entries, and keeps it at no more than 50 items.
    ''' </summary>
    Public Sub AddLog(ByVal Msg As String)
        Dim tItem As strcItemLista

        tItem.Text = Now.ToString("dd/MMM HH:mm:ss") & " - " & Msg
        mfrmMain.lstConexoes.Items.Insert(0, tItem)
        While (mfrmMain.lstConexoes.Items.Count > 50)
            mfrmMain.lstConexoes.Items.RemoveAt(mfrmMain.lstConexoes.Items.Count - 1)
        End While
    End Sub

    Private Sub mClient_ConnectionClosed() Handles mClient.ConnectionClosed
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Appearance.ForeColor = Drawing.Color.Black
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Desconectado"
        AddLog("Desconectado")
    End Sub

    ''' <summary>
    ''' Re-posted to the form's thread, like mClient_Connecting, before the status panel turns red.
    ''' </summary>
    Private Sub mClient_ConnectionFailed() Handles mClient.ConnectionFailed
        If mfrmMain.InvokeRequired Then
            mfrmMain.BeginInvoke(New MethodInvoker(AddressOf mClient_ConnectionFailed))
            Return
        End If
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Appearance.ForeColor = Drawing.Color.IndianRed
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Falha Conexão"
    End Sub

    Private Sub mServer_StartedListen() Handles mServer.StartedListen
        mfrmMain.UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Escutando..."
    End Sub

    ''' <summary>
    ''' Received-message counters shown by ShowNumMsg. nMsgRXCOM is raised by the transmit thread
    ''' and nMsgRXTcp by both message handlers.
    ''' </summary>
    Public nMsgRXTcp As Long = 0
    Public nMsgRXCOM As Long = 0
    Public Const ACK As String = "0000009AAAAAAAAA"
    ''' <summary>
    ''' Client-side receive. For each message, in "Protocolo" mode with chkAck checked, one ACK is
    ''' sent back. The message is then counted, listed and, unless serial output is disabled,
    ''' written to the port when it is open.
    ''' </summary>
    Private Sub mClient_MessageReceived(ByVal Mensagem() As String) Handles mClient.MessageReceived
        Dim i As Integer

        For i = 0 To Mensagem.GetUpperBound(0)
            If mfrmMain.cboProtocolo.Value = "Protocolo" Then
                If mfrmMain.chkAck.Checked Then
                    mClient.Send(ACK)
                End If

            End If

            nMsgRXTcp += 1
            ShowNumMsg()

            AddListaMsg(Mensagem(i), enTiposMsg.TCP, mfrmMain.txtIpRemoto.Text)

            If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                If mSerial.IsOpen Then
                    EscrevePortaCom(Mensagem(i))
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Server-side receive for one connection. In "Protocolo" mode the raw text is split into
    ''' 16-character frames, each frame updates the connection's alive, line and error state, alarms
    ''' are rebuilt for the serial port, and an ACK may be returned. In the other mode, each message
    ''' is listed and forwarded unchanged.
    ''' </summary>
    Private Sub mServer_MessageReceived(ByVal Mensagem() As String, ByVal Key As Long) Handles mServer.MessageReceived
        'THREAD SERVER
        Dim i As Integer
        Dim tMsgFRX As strcMsgProtocolada
        Dim tItem As strcItemConexoes
        Dim tIP As String
        Dim tCheckSum As String
        Dim tMensagem() As String
        Dim tId As String
        Dim tVivos As Hashtable
        Dim tItemCnx As strcItemCnx
        Dim tItemCon As strcItemConexoes


        ' A snapshot, so the connection's IP and Retorno flag can be read while the live table is
        ' being changed inside the loop.
        tVivos = CType(mListaVivos.Clone, Hashtable)

        ' Runs at most once per day: the first message after midnight moves mSalvaData forward and
        ' prunes old logs.
        If Now.Date <> mSalvaData Then
            mSalvaData = Now.Date
            EliminaLogsAntigos()
        End If

        If mfrmMain.cboProtocolo.Value = "Protocolo" Then
            tMensagem = QuebraMsg(Mensagem)
            ' The ID is taken from the first frame only, and it is used for every frame in this
            ' call.
            tId = tMensagem(0).Substring(0, 4)
            If mfrmMain.chkMsgOk.Checked Then
                If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                    tItemCon = CType(tVivos(Key), strcItemConexoes)
                    ' Retorno is True on a new connection, and again after a lost-communication
                    ' error has been cleared. An alive with a real ID sets it back to False. While
                    ' it is True, each call sends the "communication return" message to the serial
                    ' port.
                    If tItemCon.Retorno Then
                        ' A fifth ACCT character of "1" replaces the ID with the first four ACCT
                        ' characters. Otherwise the device's ID is used, and nothing is sent for
                        ' "0000".
                        If CDbl(mFormatoMensagemRetorno.ACCT.Substring(4, 1)) = 1 Then
                            EnviarMsgRetornoComunicacao(mFormatoMensagemRetorno.ACCT.Substring(0, 4))
                        Else
                            If tId <> "0000" Then
                                EnviarMsgRetornoComunicacao(tId)
                            End If
                        End If
                    End If

                End If
            End If
        Else
            tMensagem = Mensagem
            tId = Left(tMensagem(0), 4)
        End If


        For i = 0 To tMensagem.GetUpperBound(0)

            'Para Protocolo IP
            If mfrmMain.cboProtocolo.Value = "Protocolo" Then

                tMsgFRX = DeMuxMsg(tMensagem(i))
                ' Taken from the live table, not the snapshot, so that the changes made below
                ' build on the current entry.
                tItem = CType(mListaVivos(Key), strcItemConexoes)

                tItemCon = CType(tVivos(Key), strcItemConexoes)
                tIP = tItemCon.IP

                'Removendo da Hashtable de Vivos...
                LockListaConectados.WaitOne()
                ' Removed and then added back at mListaVivos.Add below, while the lock is held, so
                ' the changed copy of the structure replaces the old one.
                mListaVivos.Remove(Key)

                'Verificando se é Um Retorno de Comunicação...
                If erros.ContainsKey(tIP & "com") Then

                    If tId <> "0000" Then
                        If CDbl(mFormatoMensagemRetorno.ACCT.Substring(4, 1)) = 1 Then
                            AddListaMsg(mFormatoMensagemRetorno.ACCT.Substring(0, 4) & " - RETORNO DE COMUNICAÇÃO!", enTiposMsg.TCP, tIP)
                        Else
                            AddListaMsg(tId & " - RETORNO DE COMUNICAÇÃO!", enTiposMsg.TCP, tIP)
                        End If
                        remove_error(tIP, "com")

                        GravaLog("IP: " & tIP & " - " & tId & " - RETORNO DE COMUNICAÇÃO!")
                        tItem.Retorno = True
                    End If

                End If


                'Verificando se é um alive ou uma mensagem de alarme...
                If Not tMsgFRX.IsAlive Then

                    'Aqui é uma mensagem 
                    GravaLog("IP: " & tIP & " - " & tMensagem(i))
                    AddListaMsg(tMensagem(i), enTiposMsg.TCP, tIP)

                ElseIf tId <> "0000" Then

                    tItem.Retorno = False
                    tCheckSum = tMsgFRX.CheckSum

                    ' The last character of an alive reports the phone line: "A" for present and
                    ' "B" for missing. Lineon records the last state seen, so the line messages
                    ' are sent only when the state changes, or when a "tel" error is still open.
                    If tCheckSum = "A" Then

                        'Aqui é um Alive de Retorno de Linha Telefônica
                        If tItem.Lineon Then

                            GravaLog("IP: " & tIP & " - " & tMensagem(i))

                            If mfrmMain.chkAlive.Checked Then
                                AddListaMsg(tMensagem(i), enTiposMsg.TCP, tIP)
                            End If

                            'Verificando se é um Retorno de Linha Telefônica...
                            If erros.ContainsKey(tIP & "tel") Then
                                GravaLog("IP: " & tIP & " - " & tMensagem(i) & " - RETORNO DA LINHA TELEFÔNICA!")
                                AddListaMsg(tMensagem(i) & " - RETORNO DA LINHA TELEFÔNICA!", enTiposMsg.TCP, tIP)
                                remove_error(tIP, "tel")
                                If mfrmMain.ChkMsgRetLinha.Checked Then
                                    If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                                        EnviarMsgRetLinhaTel(tId)
                                    End If
                                End If
                            End If

                        Else
                            ' Line back after it was missing. The error is removed even if it was
                            ' never recorded, since removing an absent key from a Hashtable does
                            ' nothing.
                            tItem.Lineon = True

                            GravaLog("IP: " & tIP & " - " & tMensagem(i) & " - RETORNO DA LINHA TELEFÔNICA!")
                            AddListaMsg(tMensagem(i) & " - RETORNO DA LINHA TELEFÔNICA!", enTiposMsg.TCP, tIP)
                            remove_error(tIP, "tel")
                            If mfrmMain.ChkMsgRetLinha.Checked Then
                                If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                                    EnviarMsgRetLinhaTel(tId)
                                End If
                            End If

                        End If

                    Else

                        If tCheckSum = "B" Then

                            'Aqui é um Alive de Falta de Linha Telefônica
                            If tItem.Lineon Then

                                tItem.Lineon = False

                                GravaLog("IP: " & tIP & " - " & tMensagem(i) & " - FALTA DE LINHA TELEFÔNICA!")
                                AddListaMsg(tMensagem(i) & "  - FALTA DE LINHA TELEFÔNICA!", enTiposMsg.TCP, tIP)
                                insert_error(tIP, "tel")
                                If mfrmMain.ChkMsgFaltaLinha.Checked Then
                                    If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                                        EnviarMsgFaltaLinhaTel(tId)
                                    End If
                                End If

                            Else

                                GravaLog("IP: " & tIP & " - " & tMensagem(i))

                                If mfrmMain.chkAlive.Checked Then
                                    AddListaMsg(tMensagem(i), enTiposMsg.TCP, tIP)
                                End If

                            End If
                        End If
                    End If

                Else
                    ' An alive from a device still using ID "0000" only updates the display and
                    ' log, and leaves the line and return flags as they are.
                    If mfrmMain.chkAlive.Checked Then
                        AddListaMsg(tMensagem(i), enTiposMsg.TCP, tIP)
                    End If
                    GravaLog("IP: " & tIP & " - " & tMensagem(i))

                End If

                mListaVivos.Add(Key, tItem)
                LockListaConectados.ReleaseMutex()

                'Enviando Ack ao Cliente
                If mfrmMain.chkAck.Checked Then
                    mServer.Send(ACK, Key)
                End If

                ' Refreshes DataAlive, which the loss timer checks, and on the first message
                ' records the real ID. This runs after the lock is released, because
                ' UpdateConection takes the same lock.
                UpdateConection(Key, tMsgFRX.ID)

                If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                    If Not tMsgFRX.IsAlive Then
                        ' Only alarms go to the port, rebuilt by MontaMsgProtocoladaTX. Unlike the
                        ' transparent branch, the port's IsOpen is not checked here; a failed
                        ' write is listed by EscrevePortaCom.
                        EscrevePortaCom(MontaMsgProtocoladaTX(tMsgFRX))
                    End If
                End If
            Else

                ' In transparent mode, the table holds strcItemCnx values, used here only for the
                ' IP.
                tItemCnx = CType(tVivos(Key), strcItemCnx)
                tIP = tItemCnx.IP
                GravaLog("IP: " & tIP & " - " & tMensagem(i))
                AddListaMsg(tMensagem(i), enTiposMsg.TCP, tIP)
                If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                    If mSerial.IsOpen Then
                        EscrevePortaCom(tMensagem(i))
                    End If
                End If
            End If

            nMsgRXTcp += 1
            ShowNumMsg()
        Next

    End Sub

    ''' <summary>
    ''' Cuts each input string into 16-character frames that end before a carriage return. Any input
    ''' shorter than 16 characters becomes one ACK, so it is handled as an anonymous alive. If no
    ''' frame is found, the result is a single ACK. After an exception, it returns Nothing once the
    ''' message box closes.
    ''' </summary>
    Private Function QuebraMsg(ByVal Mensagens() As String) As String()
        Dim i, k, j As Integer
        Dim tMensagem() As String
        Dim Erro As Exception

        Try

            k = 0
            For i = 0 To Mensagens.GetUpperBound(0)
                If Mensagens(i).Length >= 16 Then
                    j = 1
                    ' j counts characters since the last cut. A frame is taken only when a
                    ' carriage return comes after at least 15 counted characters, with 16
                    ' characters available before it.
                    For y As Integer = 0 To Mensagens(i).Length - 1
                        If Mensagens(i).Substring(y, 1) < "0" Or Mensagens(i).Substring(y, 1) > "z" Then
                            If Mensagens(i).Substring(y, 1) = vbCr Then
                                If j >= 15 And y >= 16 Then
                                    ReDim Preserve tMensagem(k)
                                    tMensagem(k) = Mensagens(i).Substring(y - 16, 16)
                                    k += 1
                                    ' Skips the character after the carriage return. For 16
                                    ' characters, CR, LF and 16 more characters, then CR, the
                                    ' frames are cut at offsets 0 and 18.
                                    y += 1
                                    j = 0
                                End If

                            End If
                        End If
                        j += 1
                    Next y
                Else
                    ReDim Preserve tMensagem(k)
                    tMensagem(k) = ACK
                    k += 1
                End If
            Next i

            If tMensagem Is Nothing Then
                ReDim tMensagem(0)
            End If

            ' Covers input that produced an array but left its first slot empty, so callers can
            ' always read element 0.
            If tMensagem(0) = Nothing Then
                tMensagem(0) = ACK
            End If

            Return tMensagem

        Catch Erro
            MsgBox("Erro Posição 3" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Builds the serial form of an alarm. For frame "1234181130010015", with receiver "1" and line
    ''' card "2", it gives LF "12 1234 18 E130 01 C001 " CR. A qualifier of "1" becomes E and "3"
    ''' becomes R, and an event code starting with "4" marks the zone field U rather than C.
    ''' </summary>
    Private Function MontaMsgProtocoladaTX(ByVal Msg As strcMsgProtocolada) As String
        Dim Retorno As String
        Dim tTipo As String
        Dim tQualifyer As String

        Dim Erro As Exception

        Try
            Retorno = vbLf
            Retorno = Retorno & mfrmMain.upReceiver.Text & mfrmMain.upLineCard.Text & Space(1)

            Retorno = Retorno & Msg.ID & Space(1)
            Retorno = Retorno & Msg.MessageType & Space(1)

            Select Case Msg.EventQualifier
                Case "1"
                    tQualifyer = "E"
                Case "3"
                    tQualifyer = "R"
                Case Else
                    tQualifyer = Msg.EventQualifier
            End Select

            Retorno = Retorno & tQualifyer & Msg.EventCode & Space(1)

            Retorno = Retorno & Msg.GroupNumber & Space(1)

            If Msg.EventCode.Substring(0, 1) = "4" Then
                tTipo = "U"
            Else
                tTipo = "C"
            End If

            Retorno = Retorno & tTipo & Msg.ZoneUser & Space(1) & vbCr

            Return Retorno

        Catch Erro
            MsgBox("Erro Posição 4" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Cuts a frame at fixed offsets: ID 0-3, type 4-5, qualifier 6, code 7-9, group 10-11, zone
    ''' 12-14, checksum 15. A string shorter than 16 characters makes Substring throw. The ID and
    ''' checksum do not affect IsAlive.
    ''' </summary>
    Public Function DeMuxMsg(ByVal Msg As String) As strcMsgProtocolada
        Dim tMsgDeMuxada As strcMsgProtocolada
        tMsgDeMuxada.IsAlive = (Msg.Substring(4, 11) = ACK.Substring(4, 11))

        tMsgDeMuxada.ID = Msg.Substring(0, 4)
        tMsgDeMuxada.MessageType = Msg.Substring(4, 2)
        tMsgDeMuxada.EventQualifier = Msg.Substring(6, 1)
        tMsgDeMuxada.EventCode = Msg.Substring(7, 3)
        tMsgDeMuxada.GroupNumber = Msg.Substring(10, 2)
        tMsgDeMuxada.ZoneUser = Msg.Substring(12, 3)
        tMsgDeMuxada.CheckSum = Msg.Substring(15, 1)

        Return tMsgDeMuxada
    End Function

    ''' <summary>
    ''' Lowers the count, then either hands over to DeleteConnection ("Protocolo") or removes the
    ''' transparent entry from the list and the table by Key.
    ''' </summary>
    Private Sub mServer_ConnectionClosed(ByVal ID As Long, ByVal Key As Long) Handles mServer.ConnectionClosed
        Dim i As Integer
        Dim x As strcItemCnx

        Dim Erro As Exception

        Try
            mConexoes = mConexoes - 1
            ShowConexoes()
            If mfrmMain.cboProtocolo.Value = "Protocolo" Then
                DeleteConnection(Key)
            Else
                Dim j As Integer
                For j = 0 To mfrmMain.lstConexoes.Items.Count - 1
                    x = CType(mfrmMain.lstConexoes.Items(j), strcItemCnx)
                    If Key = x.Key Then
                        i = j
                        Exit For
                    End If
                Next j
                mfrmMain.lstConexoes.Items.RemoveAt(i)
                mListaVivos.Remove(Key)

            End If


        Catch Erro
            MsgBox("Erro Posição 5" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub mServer_FatalError(ByVal Msg As String) Handles mServer.FatalError
        MsgBox("Erro na abertura do Socket. A Aplicação será terminada.", MsgBoxStyle.Critical, "Erro")
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Always reads the port, so the input does not pile up. When TCP output is disabled, what was
    ''' read is dropped instead of being cached.
    ''' </summary>
    Private Sub mSerial_DataAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSerial.DataAvailable

        Dim tStr As String = LePortaCom()

        If GetModoVias() <> enVias.DesabilitarSaidaTCP Then
            AddCacheSerial(tStr)
        End If

    End Sub

    ''' <summary>
    ''' Sends one byte per character, converted with Asc, while holding mMutex. On a failed write,
    ''' the error and the text, with LF and CR trimmed from its ends, are listed as a COM message.
    ''' An empty string writes zero bytes.
    ''' </summary>
    Private Sub EscrevePortaCom(ByVal Dados As String)
        mMutex.WaitOne()
        Dim tBuffer() As Byte
        Dim i As Integer

        Try
            ReDim tBuffer(Dados.Length - 1)
            For i = 0 To Len(Dados) - 1
                tBuffer(i) = Asc(Dados.Chars(i))
            Next i

            mSerial.Write(tBuffer, 0, Dados.Length)
        Catch ex As Exception
            AddListaMsg("ERRO NA ESCRITA: " & ex.Message & " - " & Dados.Trim(ControlChars.Lf, ControlChars.Cr), enTiposMsg.COM, "")
        Finally
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Reads up to BUFFER_COM_SIZE bytes and returns one character per byte received. A read of
    ''' zero bytes gives "".
    ''' </summary>
    Private Function LePortaCom() As String
        Dim tBuffer(BUFFER_COM_SIZE) As Byte
        Dim i, got As Integer

        got = mSerial.Read(tBuffer, 0, BUFFER_COM_SIZE)

        LePortaCom = ""
        For i = 0 To got - 1
            LePortaCom = LePortaCom & Chr(tBuffer(i))
        Next i
    End Function
#End Region

#Region "Eventos de Mensagens Socket"
    ''' <summary>
    ''' Raises the count and registers the connection: NewConection in "Protocolo" mode, or a
    ''' strcItemCnx in the list and the table otherwise. A duplicate Key makes Hashtable.Add throw,
    ''' which the message box reports.
    ''' </summary>
    Private Sub mServer_Connected(ByVal IP As String, ByVal Key As Long) Handles mServer.Connected
        Dim tItem As strcItemCnx
        Dim Erro As Exception

        Try
            mConexoes = mConexoes + 1

            ShowConexoes()
            If mfrmMain.cboProtocolo.Value = "Protocolo" Then
                NewConection(Key, IP)
            Else
                tItem.Key = Key
                tItem.Data = Now
                tItem.IP = IP
                mfrmMain.lstConexoes.Items.Add(tItem)
                mListaVivos.Add(Key, tItem)
            End If

        Catch Erro
            MsgBox("Erro Posição 6" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a list entry whose text is the Key written as a number.
    ''' </summary>
    Private Function MontaItemConectado(ByVal Key As Long, ByVal IP As String) As strcItemLista
        Dim tRetorno As strcItemLista
        tRetorno.Text = Key.ToString
        tRetorno.Key = Key

        Return tRetorno
    End Function

    Public Sub ShowConexoes()
        mfrmMain.UltraStatusBar1.Panels("Conexoes").Text = "Conexoes: " & mConexoes.ToString
    End Sub

    Private mInicio As Date
    ''' <summary>
    ''' Runs on the form's thread because of SynchronizingObject. CLng rounds the elapsed seconds to
    ''' a whole number, so 125.6 s is shown as 00:02:06.
    ''' </summary>
    Private Sub mTimerTimeElapsed_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerTimeElapsed.Elapsed
        Dim tTime As System.TimeSpan
        Dim t As System.TimeSpan

        tTime = Now.Subtract(mInicio)
        t = System.TimeSpan.FromSeconds(CLng(tTime.TotalSeconds))

        mfrmMain.UltraStatusBar1.Panels("Tempo").Text = "Tempo: " & t.ToString
    End Sub

    ''' <summary>
    ''' Looks for connections whose last message is older than the timeout. Each one is reported
    ''' lost, its connection is closed, the serial port is reopened, a "com" error is recorded and,
    ''' if chkMsgFalha is checked, a failure message is written to serial. Each value is read as
    ''' strcItemConexoes, the "Protocolo" layout.
    ''' </summary>
    Private Sub mTimerFalhaCom_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerFalhaCom.Elapsed
        'TIMER DE PERCA DE COMUNICAÇÃO

        Dim tDataAlive As System.TimeSpan
        Dim tVivos As Hashtable
        Dim tEnum As IDictionaryEnumerator
        Dim tKey As Long
        Dim tId As String

        ' Enumerating a clone keeps the loop going while closing a connection changes mListaVivos.
        ' For the same reason, the IP is read from the clone further down.
        tVivos = CType(mListaVivos.Clone, Hashtable)
        tEnum = tVivos.GetEnumerator
        While tEnum.MoveNext

            tDataAlive = Now.Subtract(CType(tEnum.Value, strcItemConexoes).DataAlive)

            If tDataAlive.TotalSeconds > CInt(mfrmMain.txtTimeOutFalha.Text) Then
                tKey = CType(tEnum.Value, strcItemConexoes).Key
                tId = CType(tEnum.Value, strcItemConexoes).ID

                ' As in the return message, a fifth ACCT character of "1" puts the first four ACCT
                ' characters in place of the device ID.
                If CDbl(mFormatoMensagemFalha.ACCT.Substring(4, 1)) = 1 Then
                    tId = mFormatoMensagemFalha.ACCT.Substring(0, 4)
                End If

                mServer.Close(tKey)

                AddListaMsg(tId & " - PERDA DE COMUNICAÇÃO!", enTiposMsg.TCP, CType(tVivos(tKey), strcItemConexoes).IP)

                'Resfreshando Gateway...
                mSerial.Close()
                mSerial.Open(True)

                GravaLog("IP: " & CType(tVivos(tKey), strcItemConexoes).IP & " - " & tId & " - PERDA DE COMUNICAÇÃO!")

                insert_error(CType(tVivos(tKey), strcItemConexoes).IP, "com")

                If mfrmMain.chkMsgFalha.Checked Then
                    If GetModoVias() <> enVias.DesabilitarSaidaSerial Then
                        EnviarMsgFalhaComunicacao(tId)
                    End If
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' The four Enviar routines build a message with the matching Monta function and write it to
    ''' the serial port. The callers decide, from the check boxes and the output mode, whether to
    ''' call them.
    ''' </summary>
    Public Sub EnviarMsgFalhaComunicacao(ByVal ID As String)
        EscrevePortaCom(MontaMsgFalha(ID))
    End Sub

    Public Sub EnviarMsgRetornoComunicacao(ByVal ID As String)
        EscrevePortaCom(MontaMsgRetorno(ID))
    End Sub

    Public Sub EnviarMsgFaltaLinhaTel(ByVal ID As String)
        EscrevePortaCom(MontaMsgFalta(ID))
    End Sub

    Public Sub EnviarMsgRetLinhaTel(ByVal ID As String)
        EscrevePortaCom(MontaMsgRetlinha(ID))
    End Sub

#End Region

#Region "Rotinas Private do Protocolo"

    ''' <summary>
    ''' Cria Uma nova Conexão
    ''' </summary>
    ''' <param name="Key">Chave da Conexão</param>
    ''' <param name="IP">Endereço IP</param>
    ''' <remarks></remarks>
    Private Sub NewConection(ByVal Key As Long, ByVal IP As String)

        Dim Item As strcItemConexoes


        LockListaConectados.WaitOne()

        Item.Key = Key
        Item.ID = "0000"
        Item.IP = IP
        Item.Conectado = True
        Item.DataAlive = Now
        Item.DataConexao = Now
        Item.Lineon = True
        Item.Retorno = True
        mListaVivos.Add(Key, Item)
        mfrmMain.lstConexoes.Items.Add(Item)


        LockListaConectados.ReleaseMutex()

        ShowQtdConec()

    End Sub

    ''' <summary>
    ''' Atualiza Uma conexão Desconhecida
    ''' </summary>
    ''' <param name="Key">Chave da Conexão</param>
    ''' <param name="ID">Id do Receiver</param>
    ''' <remarks></remarks>
    Private Sub UpdateConection(ByVal Key As Long, ByVal ID As String)
        Dim tItem As strcItemConexoes
        Dim tItemC As strcItemConexoes
        Dim tPosLC As Integer
        Dim tFalhas As Integer
        Dim x, y As Integer

        Dim tKeyID As Long


        LockListaConectados.WaitOne()

        'Verificando se o Fullzero tem ACCT para substituição...
        If CDbl(mFormatoMensagemRetorno.ACCT.Substring(4, 1)) = 1 Then
            ID = mFormatoMensagemRetorno.ACCT.Substring(0, 4)
        End If

        tItem = CType(mListaVivos(Key), strcItemConexoes)

        mListaVivos.Remove(Key)

        tPosLC = -1

        For x = 0 To mfrmMain.lstConexoes.Items.Count - 1
            If Key = CType(mfrmMain.lstConexoes.Items(x), strcItemConexoes).Key Then
                tPosLC = x
                Exit For
            End If
        Next x

        If tPosLC >= 0 Then
            mfrmMain.lstConexoes.Items.RemoveAt(tPosLC)
        End If

        ' Only a connection still at "0000" is re-identified; a known one just gets its new alive
        ' time. For example, key 7 at row 2 sends ID "1234" while key 3 at row 0 already holds
        ' "1234" with 2 failures. Key 3 is closed and its row removed, and key 7 is inserted at
        ' row 1 with 2 failures.
        If tItem.ID = "0000" Then
            tFalhas = 0

            If mListaKeyIDVivos.ContainsKey(ID) Then
                tKeyID = CLng(mListaKeyIDVivos.Item(ID))
                tItemC = CType(mListaVivos(tKeyID), strcItemConexoes)
                tFalhas = tItemC.Falhas
                mListaKeyIDVivos.Remove(ID)
                mListaVivos.Remove(tKeyID)
                ' The connection whose entry this one takes is closed, so it cannot go on unlisted.
                mServer.Close(tKeyID)
                Dim tPosLCV As Integer = -1
                For y = 0 To mfrmMain.lstConexoes.Items.Count - 1
                    If ID = CType(mfrmMain.lstConexoes.Items(y), strcItemConexoes).ID Then
                        tPosLCV = y
                        Exit For
                    End If
                Next y
                If tPosLCV >= 0 Then
                    mfrmMain.lstConexoes.Items.RemoveAt(tPosLCV)
                    ' An entry removed before this connection's place moves that place up by one.
                    If tPosLCV < tPosLC Then tPosLC -= 1
                End If
            Else
                ' The device was disconnected: its failure count comes back, and its row in
                ' lstDesconectados is removed.
                If mListaMortos.ContainsKey(ID) Then
                    tItemC = CType(mListaMortos(ID), strcItemConexoes)
                    tFalhas = tItemC.Falhas
                    mListaMortos.Remove(ID)
                    Dim tPosLCD As Integer = -1
                    For y = 0 To mfrmMain.lstDesconectados.Items.Count - 1
                        If ID = CType(mfrmMain.lstDesconectados.Items(y), strcItemConexoes).ID Then
                            tPosLCD = y
                            Exit For
                        End If
                    Next y
                    If tPosLCD >= 0 Then
                        mfrmMain.lstDesconectados.Items.RemoveAt(tPosLCD)
                    End If
                End If
            End If

            tItem.ID = ID
            tItem.Falhas = tFalhas
            ' "0000" means no ID yet: it stands for no device.
            If ID <> "0000" Then mListaKeyIDVivos(ID) = Key

        End If

        tItem.DataAlive = Now

        ' A connection whose row is gone, closed or replaced while its message was on the way, is
        ' not listed again.
        If tPosLC >= 0 Then
            mListaVivos.Add(Key, tItem)
            mfrmMain.lstConexoes.Items.Insert(tPosLC, tItem)
        End If

        LockListaConectados.ReleaseMutex()

        ShowQtdConec()

    End Sub

    ''' <summary>
    ''' Shows the row counts of both lists, which NewConection, UpdateConection and DeleteConnection
    ''' keep in step with the tables.
    ''' </summary>
    Private Sub ShowQtdConec()
        mfrmMain.lblQtdConectados.Text = CStr(mfrmMain.lstConexoes.Items.Count)
        mfrmMain.lblQtdDesconectados.Text = CStr(mfrmMain.lstDesconectados.Items.Count)

    End Sub

    ''' <summary>
    ''' Deletar Uma Conexão
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <remarks></remarks>
    Private Sub DeleteConnection(ByVal Key As Long)
        Dim tItem As strcItemConexoes
        Dim tPosLC, x, y As Integer

        Dim Erro As Exception

        LockListaConectados.WaitOne()

        Try

            If mListaVivos.ContainsKey(Key) Then

                tItem = CType(mListaVivos(Key), strcItemConexoes)

                mListaVivos.Remove(Key)
                If mListaKeyIDVivos.ContainsKey(tItem.ID) Then
                    mListaKeyIDVivos.Remove(tItem.ID)
                End If
                tPosLC = -1

                For x = 0 To mfrmMain.lstConexoes.Items.Count - 1
                    If Key = CType(mfrmMain.lstConexoes.Items(x), strcItemConexoes).Key Then
                        tPosLC = x
                        Exit For
                    End If
                Next x

                If tPosLC >= 0 Then
                    mfrmMain.lstConexoes.Items.RemoveAt(tPosLC)
                End If

                If tItem.ID <> "0000" Then
                    If mListaMortos.ContainsKey(tItem.ID) Then
                        mListaMortos.Remove(tItem.ID)
                        Dim tPosLCD As Integer = -1
                        For y = 0 To mfrmMain.lstDesconectados.Items.Count - 1
                            If tItem.ID = CType(mfrmMain.lstDesconectados.Items(y), strcItemConexoes).ID Then
                                tPosLCD = y
                                Exit For
                            End If
                        Next y
                        If tPosLCD >= 0 Then
                            mfrmMain.lstDesconectados.Items.RemoveAt(tPosLCD)
                        End If
                    Else
                        tItem.Falhas += 1
                        tItem.DataConexao = Now
                        tItem.Conectado = False
                        mListaMortos.Add(tItem.ID, tItem)
                        mfrmMain.lstDesconectados.Items.Add(tItem)
                    End If
                End If

            End If


        Catch Erro
            MsgBox("Erro Posição 7" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
        End Try

        ' Released after the Catch, so an exception inside the Try still frees the lock.
        LockListaConectados.ReleaseMutex()

        ShowQtdConec()
    End Sub

    ''' <summary>
    ''' Mensagem de Valor Inválido
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowValorInvalido()
        MsgBox("Valor Inválido", MsgBoxStyle.Critical, "Aviso")
    End Sub

#End Region

#Region "Montagem de Mensagens"

    ''' <summary>
    ''' Montando Mensagem de Falha de Comunicação
    ''' </summary>
    ''' <param name="ID">Id do Receiver</param>
    ''' <remarks></remarks>
    Public Function MontaMsgFalha(ByVal ID As String) As String

        Dim tMensagem As String

        tMensagem = ""
        If mFormatoMensagemFalha.IsContactID Then

            tMensagem = tMensagem & vbLf & mfrmMain.upReceiver.Value & mfrmMain.upLineCard.Value & Space(1) & ID & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalha.MessageType & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalha.EventQualifier & mFormatoMensagemFalha.EventCode & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalha.Group & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalha.Origem & mFormatoMensagemFalha.Zone & Space(1) & vbCr

        Else

            tMensagem = mFormatoMensagemFalha.Inicio & mFormatoMensagemFalha.Texto & mFormatoMensagemFalha.Fim

        End If

        Return tMensagem

    End Function

    ''' <summary>
    ''' Montando Mensagem de Retorno de Comunicação
    ''' </summary>
    ''' <param name="ID">Id do Receiver</param>
    ''' <remarks></remarks>
    Public Function MontaMsgRetorno(ByVal ID As String) As String

        Dim tMensagem As String

        tMensagem = ""
        If mFormatoMensagemRetorno.IsContactID Then

            tMensagem = tMensagem & vbLf & mfrmMain.upReceiver.Value & mfrmMain.upLineCard.Value & Space(1) & ID & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetorno.MessageType & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetorno.EventQualifier & mFormatoMensagemRetorno.EventCode & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetorno.Group & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetorno.Origem & mFormatoMensagemRetorno.Zone & Space(1) & vbCr

        Else

            tMensagem = mFormatoMensagemRetorno.Inicio & mFormatoMensagemRetorno.Texto & mFormatoMensagemRetorno.Fim

        End If

        Return tMensagem

    End Function

    ''' <summary>
    ''' Montando Mensagem de Falta de Linha Telefônica 
    ''' </summary>
    ''' <param name="ID">Id do Receiver</param>
    ''' <remarks></remarks>
    Public Function MontaMsgFalta(ByVal ID As String) As String
        Dim tMensagem As String

        tMensagem = ""
        If mFormatoMensagemFalta.IsContactID Then

            tMensagem = tMensagem & vbLf & mfrmMain.upReceiver.Value & mfrmMain.upLineCard.Value & Space(1) & ID & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalta.MessageType & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalta.EventQualifier & mFormatoMensagemFalta.EventCode & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalta.Group & Space(1)
            tMensagem = tMensagem & mFormatoMensagemFalta.Origem & mFormatoMensagemFalta.Zone & Space(1) & vbCr

        Else

            tMensagem = mFormatoMensagemFalta.Inicio & mFormatoMensagemFalta.Texto & mFormatoMensagemFalta.Fim

        End If

        Return tMensagem
    End Function

    ''' <summary>
    ''' Montando Mensagem de Linha Telefonica Restabelecida
    ''' </summary>
    ''' <param name="ID">Id do Receiver</param>
    ''' <remarks></remarks>
    Public Function MontaMsgRetlinha(ByVal ID As String) As String
        Dim tMensagem As String

        tMensagem = ""
        If mFormatoMensagemRetLinha.IsContactID Then

            tMensagem = tMensagem & vbLf & mfrmMain.upReceiver.Value & mfrmMain.upLineCard.Value & Space(1) & ID & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetLinha.MessageType & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetLinha.EventQualifier & mFormatoMensagemRetLinha.EventCode & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetLinha.Group & Space(1)
            tMensagem = tMensagem & mFormatoMensagemRetLinha.Origem & mFormatoMensagemRetLinha.Zone & Space(1) & vbCr

        Else

            tMensagem = mFormatoMensagemRetLinha.Inicio & mFormatoMensagemRetLinha.Texto & mFormatoMensagemRetLinha.Fim

        End If

        Return tMensagem
    End Function

#End Region

#Region "Rotinas de Log"

    ''' <summary>
    ''' Drops a trailing backslash from the log folder, or uses DFT_LOG_DIR when the setting is
    ''' empty, and creates the folder. It then appends a header to the day's file. The file name
    ''' follows the pattern GravaLog uses, so the header and the entries share one file.
    ''' </summary>
    Public Sub InitLog()
        Dim tDir As String
        Dim vLogFile As IO.StreamWriter
        Dim Erro, Erro1 As Exception

        Try
            If mLogDir.Length > 0 Then
                'Verificando se não tem \ na frente...
                If Right(mLogDir, 1) = "\" Then
                    'Removendo a \
                    mLogDir = mLogDir.Substring(0, mLogDir.Length - 1)
                End If
            Else
                mLogDir = DFT_LOG_DIR
            End If

            Try
                If Not IO.Directory.Exists(mLogDir) Then
                    IO.Directory.CreateDirectory(mLogDir)
                End If

                tDir = " " & UCase(FormatDateTime(Now, DateFormat.LongDate)) & "  -  " & FormatDateTime(Now, DateFormat.LongTime)

                ' The name is "LOG_", the selected configuration, "-", then the date as
                ' dd-MMM-yyyy and ".txt". EliminaLogsAntigos relies on the fixed 11-character date
                ' just before the extension.
                vLogFile = IO.File.AppendText(IO.Path.Combine(mLogDir, "LOG_" & mfrmMain.cboConfigs.Text & "-" & Format(Now, "dd-MMM-yyyy") & ".txt"))

                vLogFile.WriteLine("------------------------------------------------------------------------")
                vLogFile.WriteLine(" ARQUIVO LOG: NetAlarm Gateway ")
                vLogFile.WriteLine(" BELTARIA Technology do Brasil")
                vLogFile.WriteLine(tDir)
                vLogFile.WriteLine(" PORTA SERIAL: " & mfrmMain.cboPorta1.Text)
                vLogFile.WriteLine(" TCP: IP<" & mfrmMain.txtIpRemoto.Text & ">  Porta<" & mfrmMain.txtPortaRemota.Text & ">")
                vLogFile.WriteLine("------------------------------------------------------------------------")

                vLogFile.Close()

            Catch Erro
                MsgBox("Erro Posição 8" & vbNewLine & Erro.Message, MsgBoxStyle.Exclamation)
            End Try

        Catch Erro1
            MsgBox("Erro Posição 9" & vbNewLine & Erro1.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens, appends one time-stamped line to and closes the day's file on every call. Because the
    ''' name holds the date, lines written after midnight go to a new file.
    ''' </summary>
    Public Sub GravaLog(ByVal Msg As String)
        Dim vLogFile As IO.StreamWriter
        mSemLiberaLog.WaitOne()

        vLogFile = IO.File.AppendText(IO.Path.Combine(mLogDir, "LOG_" & mfrmMain.cboConfigs.Text & "-" & Format(Now, "dd-MMM-yyyy") & ".txt"))
        Msg = Now.ToString("HH:mm:ss:fff") & " - " & Msg
        vLogFile.WriteLine(Msg)
        vLogFile.Close()
        mSemLiberaLog.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Reads each file's date from the 11 characters before its 4-character extension, and deletes
    ''' the file when it is more than mLogDiasMantidos days old. Date.Parse uses the current
    ''' culture. Since the Try wraps the whole loop, the first name that fails to parse ends the
    ''' pass.
    ''' </summary>
    Private Sub EliminaLogsAntigos()
        Dim vArquivos() As String
        Dim Erro As Exception
        Dim tData As Date

        Try

            'UPS: Não pode apagar log de erro...
            vArquivos = IO.Directory.GetFiles(mLogDir)
            Dim vArquivo As String
            For Each vArquivo In vArquivos
                Dim tNome As String
                tNome = vArquivo.Substring(vArquivo.Length - 15)
                tNome = tNome.Substring(0, tNome.Length - 4)
                tData = Date.Parse(tNome)
                If Now.Subtract(tData).TotalDays > mLogDiasMantidos Then
                    IO.File.Delete(vArquivo)
                End If
            Next
        Catch Erro
            'Continue
        End Try
    End Sub

    ''' <summary>
    ''' Adds an error under IP plus type. The first error turns the panel red with image 1. A later
    ''' new key only updates the count, and a key already present changes nothing.
    ''' </summary>
    Public Sub insert_error(ByVal ErrorIP As String, ByVal ErrorType As String)
        merros.WaitOne()
        If erros.Count = 0 Then
            erros.Add(ErrorIP & ErrorType, 0)
            mfrmMain.UltraStatusBar1.Panels("Erros").Appearance.ForeColor = Color.Red
            mfrmMain.UltraStatusBar1.Panels("Erros").Appearance.Image = mfrmMain.ImageList1.Images(1)
            mfrmMain.UltraStatusBar1.Panels("Erros").Text = "  " & erros.Count & "  Erro!"
        Else
            If Not erros.ContainsKey(ErrorIP & ErrorType) Then
                erros.Add(ErrorIP & ErrorType, 0)
                mfrmMain.UltraStatusBar1.Panels("Erros").Text = "  " & erros.Count & "  Erros!"
            End If
        End If
        merros.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Removes the key, doing nothing if it is absent, and shows the remaining count. At zero, the
    ''' panel goes back to black with image 0 and "Status: OK!".
    ''' </summary>
    Public Sub remove_error(ByVal ErrorIP As String, ByVal ErrorType As String)
        merros.WaitOne()
        erros.Remove(ErrorIP & ErrorType)
        If erros.Count = 0 Then
            mfrmMain.UltraStatusBar1.Panels("Erros").Appearance.ForeColor = Color.Black
            mfrmMain.UltraStatusBar1.Panels("Erros").Appearance.Image = mfrmMain.ImageList1.Images(0)
            mfrmMain.UltraStatusBar1.Panels("Erros").Text = "Status: OK!"
        ElseIf erros.Count = 1 Then
            mfrmMain.UltraStatusBar1.Panels("Erros").Text = "  " & erros.Count & "  Erro!"
        Else
            mfrmMain.UltraStatusBar1.Panels("Erros").Text = "  " & erros.Count & "  Erros!"
        End If
        merros.ReleaseMutex()
    End Sub

#End Region

End Module
