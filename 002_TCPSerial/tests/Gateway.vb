Imports System.IO
Imports Solrimex.Communications

''' <summary>
''' Starts the gateway as its users do, through Sub Main on a thread of its own, in a working
''' folder where COM1 is one end of a socat pseudo-terminal pair; Receiver opens the other end,
''' COM2, as the alarm receiver. A second thread plays the user at the screen: it continues the
''' trial notice, notes the caption of each message box and answers it, and hands any other
''' dialog to OnDialog.
''' </summary>
Module Gateway
    Public Folder As String
    Public Receiver As SerialConnection
    Public Captions As New List(Of String)
    ''' <summary>The button each message box gets: the first of these that it has.</summary>
    Public Answers As String() = {"Yes", "OK"}
    Public OnDialog As Action(Of Form)

    Private mForm As frmMain
    Private mSocat As Process
    Private mUi As Thread
    Private mAnswered As New HashSet(Of Form)

    Public ReadOnly Property Form As frmMain
        Get
            If mForm Is Nothing Then Start()
            Return mForm
        End Get
    End Property

    Private Sub Start()
        Folder = Path.Combine(Path.GetTempPath(), "gateway-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        mSocat = Process.Start("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=COM2")
        Do Until File.Exists("COM2")
            Thread.Sleep(50)
        Loop

        Dim user As New Thread(AddressOf PlayUser)
        user.IsBackground = True
        user.Start()

        mUi = New Thread(AddressOf modMain.Main)
        mUi.IsBackground = True
        mUi.SetApartmentState(ApartmentState.STA)
        mUi.Start()
        mForm = WaitFor(Function() OpenForms().OfType(Of frmMain)().FirstOrDefault(Function(f) f.Visible))

        Receiver = New SerialConnection()
        Receiver.Options = SerialOptions.FromString(Path.Combine(Folder, "COM2") & "@9600-none-8-1")
        Receiver.Open()
    End Sub

    ''' <summary>Closes the window, as a user ends the program, and the null-modem.</summary>
    Public Sub [Stop]()
        If mForm Is Nothing Then Return
        OnUi(Sub() mForm.Close())
        mUi.Join(5000)
        Receiver.Dispose()
        mSocat.Kill()
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub

    Private Function OpenForms() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form)().ToArray()
        Catch ex As InvalidOperationException
            Return New Form() {}
        End Try
    End Function

    Private Sub PlayUser()
        Do
            For Each dialog As Form In OpenForms()
                If TypeOf dialog Is frmMain OrElse Not dialog.Visible OrElse mAnswered.Contains(dialog) Then Continue For
                mAnswered.Add(dialog)
                Dim buttons = dialog.Controls.OfType(Of Button)()
                If dialog.GetType().Name = "TrialNoticeForm" Then
                    Click(dialog, buttons.First(Function(b) b.Text = "Continue"))
                ElseIf dialog.GetType().Name = "MessageBoxForm" Then
                    SyncLock Captions
                        Captions.Add(dialog.Text)
                    End SyncLock
                    Click(dialog, buttons.First(Function(b) Answers.Contains(b.Text)))
                ElseIf OnDialog IsNot Nothing Then
                    dialog.BeginInvoke(OnDialog, dialog)
                End If
            Next
            Thread.Sleep(50)
        Loop
    End Sub

    Private Sub Click(ByVal dialog As Form, ByVal button As Button)
        dialog.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    ''' <summary>Runs the action on the form's thread, as a user's click would.</summary>
    Public Sub OnUi(ByVal action As Action)
        Form.Invoke(action)
    End Sub

    Public Function OnUi(Of T)(ByVal read As Func(Of T)) As T
        Return CType(Form.Invoke(read), T)
    End Function

    ''' <summary>Waits up to ten seconds for a value that is not Nothing or False.</summary>
    Public Function WaitFor(Of T)(ByVal probe As Func(Of T)) As T
        Dim limit As Date = Now.AddSeconds(10)
        Do
            Dim value As T = probe()
            If value IsNot Nothing AndAlso Not value.Equals(False) Then Return value
            If Now > limit Then Assert.Fail("Timed out waiting")
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>Captions of the message boxes shown while the action ran.</summary>
    Public Function MessagesDuring(ByVal action As Action) As String()
        SyncLock Captions
            Captions.Clear()
        End SyncLock
        OnUi(action)
        SyncLock Captions
            Return Captions.ToArray()
        End SyncLock
    End Function

    ''' <summary>What the receiver on COM2 gets, until nothing more comes for half a second.</summary>
    Public Function ReceiverGets() As String
        Dim text As String = ""
        Receiver.ReadTimeOut = 3000
        Do
            Dim part As String = Receiver.Read(512)
            If part = "" Then Return text
            text &= part
            Receiver.ReadTimeOut = 500
        Loop
    End Function
End Module
