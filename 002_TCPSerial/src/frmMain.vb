' Declares part of the main Windows Forms window: fixed string identifiers for a configuration
' section and its keys, a few fields of form state, and the designer-generated constructor,
' disposal and control declarations. The key constants fall into parallel groups that repeat the
' same suffixes (HAB, TEXTO, INICIO, FIM, MSGTYPE, EVENTQUALIFIER, EVENTCODE, GROUP, ORIGEM, ZONE,
' ISCONTACTID, ACCT), so a new key belongs in every group. The state fields start with the form
' not activated, in view mode, with no port error and with the wake event already signaled.
' Controls are declared WithEvents, so handlers elsewhere in the class can attach to them through
' Handles clauses.
Imports System.Threading
Imports System.Data.SqlClient
Imports Solrimex.Communications
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The application name and section name are plain literals; editing the quoted text, not just
    ''' the constant name, changes the identifier wherever these constants are used.
    ''' </summary>
    Private Const APPNAME As String = "TCPSerial"
    Private Const SEC_CFG As String = "Configuracoes"

    ''' <summary>
    ''' Each key is a distinct literal, so every constant names a separate setting; two constants
    ''' with the same text would name one shared setting.
    ''' </summary>
    Private Const KEY_PORTA As String = "Porta"
    Private Const KEY_IPRemoto As String = "IPRemoto"
    Private Const KEY_PortaRemota As String = "PortaRemota"
    Private Const KEY_BAUD As String = "Baud"
    Private Const KEY_PARITY As String = "Parity"
    Private Const KEY_DATABITS As String = "Data"
    Private Const KEY_STOPBITS As String = "Stop"
    Private Const KEY_FLOW As String = "Flow"
    Private Const KEY_WaitBeforeTx As String = "WaitBeforeTx"
    Private Const KEY_TCP_MODE As String = "TCPMODE"
    Private Const KEY_TCP_VIAS As String = "TCPVIAS"
    Private Const KEY_ACK As String = "ACK"
    Private Const KEY_LOCAL As String = "LOCALHOST"
    Private Const KEY_PROTOCOLO As String = "PROTOCOLO"
    Private Const KEY_RECEIVER As String = "RECEIVER"
    Private Const KEY_LINECARD As String = "LINECARD"
    Private Const KEY_TIMEOUTFALHA As String = "TIMEOUTFALHA"
    Private Const KEY_MAXMSG As String = "MAXMSG"
    Private Const KEY_FMF_HAB As String = "FMF_HAB"
    Private Const KEY_FMF_TEXTO As String = "FMF_TEXTO"
    Private Const KEY_FMF_INICIO As String = "FMF_INICIO"
    Private Const KEY_FMF_FIM As String = "FMF_FIM"
    Private Const KEY_FMF_MSGTYPE As String = "FMF_MSGTYPE"
    Private Const KEY_FMF_EVENTQUALIFIER As String = "FMF_EVENTQUALIFIER"
    Private Const KEY_FMF_EVENTCODE As String = "FMF_EVENTCODE"
    Private Const KEY_FMF_GROUP As String = "FMF_GROUP"
    Private Const KEY_FMF_ORIGEM As String = "FMF_ORIGEM"
    Private Const KEY_FMF_ZONE As String = "FMF_ZONE"
    Private Const KEY_FMF_ISCONTACTID As String = "FMF_ISCONTACTID"
    Private Const KEY_FMF_ACCT As String = "FMF_ACCT"
    Private Const KEY_FMR_HAB As String = "FMR_HAB"
    Private Const KEY_FMR_TEXTO As String = "FMR_TEXTO"
    Private Const KEY_FMR_INICIO As String = "FMR_INICIO"
    Private Const KEY_FMR_FIM As String = "FMR_FIM"
    Private Const KEY_FMR_MSGTYPE As String = "FMR_MSGTYPE"
    Private Const KEY_FMR_EVENTQUALIFIER As String = "FMR_EVENTQUALIFIER"
    Private Const KEY_FMR_EVENTCODE As String = "FMR_EVENTCODE"
    Private Const KEY_FMR_GROUP As String = "FMR_GROUP"
    Private Const KEY_FMR_ORIGEM As String = "FMR_ORIGEM"
    Private Const KEY_FMR_ZONE As String = "FMR_ZONE"
    Private Const KEY_FMR_ISCONTACTID As String = "FMR_ISCONTACTID"
    Private Const KEY_FMR_ACCT As String = "FMR_ACCT"

    ''' <summary>
    ''' The constant names in this group use FMFALTA, but from TEXTO on the key strings use the
    ''' FMFFALTA prefix; code refers to the constant, so the quoted text is what identifies the
    ''' setting.
    ''' </summary>
    Private Const KEY_FMFALTA_HAB As String = "FMFALTA_HAB"
    Private Const KEY_FMFALTA_TEXTO As String = "FMFFALTA_TEXTO"
    Private Const KEY_FMFALTA_INICIO As String = "FMFFALTA_INICIO"
    Private Const KEY_FMFALTA_FIM As String = "FMFFALTA_FIM"
    Private Const KEY_FMFALTA_MSGTYPE As String = "FMFFALTA_MSGTYPE"
    Private Const KEY_FMFALTA_EVENTQUALIFIER As String = "FMFFALTA_EVENTQUALIFIER"
    Private Const KEY_FMFALTA_EVENTCODE As String = "FMFFALTA_EVENTCODE"
    Private Const KEY_FMFALTA_GROUP As String = "FMFFALTA_GROUP"
    Private Const KEY_FMFALTA_ORIGEM As String = "FMFFALTA_ORIGEM"
    Private Const KEY_FMFALTA_ZONE As String = "FMFFALTA_ZONE"
    Private Const KEY_FMFALTA_ISCONTACTID As String = "FMFFALTA_ISCONTACTID"
    Private Const KEY_FMFALTA_ACCT As String = "FMFFALTA_ACCT"

    Private Const KEY_FMRETLINHA_HAB As String = "FMRETLINHA_HAB"
    Private Const KEY_FMRETLINHA_TEXTO As String = "FMRETLINHA_TEXTO"
    Private Const KEY_FMRETLINHA_INICIO As String = "FMRETLINHA_INICIO"
    Private Const KEY_FMRETLINHA_FIM As String = "FMRETLINHA_FIM"
    Private Const KEY_FMRETLINHA_MSGTYPE As String = "FMRETLINHA_MSGTYPE"
    ''' <summary>
    ''' The key text here uses the FMRET_ prefix rather than FMRETLINHA_; it is still distinct from
    ''' the FMR_ group's FMR_EVENTQUALIFIER key.
    ''' </summary>
    Private Const KEY_FMRETLINHA_EVENTQUALIFIER As String = "FMRET_EVENTQUALIFIER"
    Private Const KEY_FMRETLINHA_EVENTCODE As String = "FMRETLINHA_EVENTCODE"
    Private Const KEY_FMRETLINHA_GROUP As String = "FMRETLINHA_GROUP"
    Private Const KEY_FMRETLINHA_ORIGEM As String = "FMRETLINHA_ORIGEM"
    Private Const KEY_FMRETLINHA_ZONE As String = "FMRETLINHA_ZONE"
    Private Const KEY_FMRETLINHA_ISCONTACTID As String = "FMRETLINHA_ISCONTACTID"
    Private Const KEY_FMRETLINHA_ACCT As String = "FMRETLINHA_ACCT"

    ''' <summary>
    ''' Created signaled, so a WaitOne on it returns immediately until Reset is called; as a
    ''' manual-reset event it then stays unsignaled, and after Set it releases every waiter at once.
    ''' </summary>
    Private mAcordaTaskConexao As New System.Threading.ManualResetEvent( _
        True)
    ''' <summary>
    ''' The form starts in view mode.
    ''' </summary>
    Private mModoEdit As enModosEdit = enModosEdit.View
    ''' <summary>
    ''' False until the form is activated.
    ''' </summary>
    Private mAtivado As Boolean = False
    ''' <summary>
    ''' Starts False, meaning no port-open error has been recorded yet.
    ''' </summary>
    Private mOpenPortErro As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The base Form constructor runs before InitializeComponent, so the control fields are only
    ''' usable once this constructor has finished.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call; on the finalizer path the managed
        ' components are skipped.
        If disposing Then
            ' components can be Nothing when no designer component needing disposal was created.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths so the base Form releases its own resources whether or not managed
        ' cleanup happened.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Tab control that hosts the page controls declared below; the shared-controls page holds
    ''' controls shown on every tab.
    ''' </summary>
    Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents lblPortaSerial1 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' Port, baud, parity, data, stop and flow combos each have a matching KEY_ constant above
    ''' (KEY_PORTA, KEY_BAUD, KEY_PARITY, KEY_DATABITS, KEY_STOPBITS, KEY_FLOW).
    ''' </summary>
    Friend WithEvents cboPorta1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboBaud1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboParity1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared WithEvents, so a Click handler can attach through a Handles clause instead of
    ''' AddHandler.
    ''' </summary>
    Friend WithEvents btnAtivar As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cboData1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboStop1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboFlow1 As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents opModo As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UltraStatusBar1 As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents cboConfigs As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents btnEliminar As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnSalvar As Infragistics.Win.Misc.UltraButton
    ''' <summary>
    ''' A plain text editor, so nothing in this declaration limits the remote address to a valid IP
    ''' format.
    ''' </summary>
    Friend WithEvents txtIpRemoto As Infragistics.Win.UltraWinEditors.UltraTextEditor
#End Region

End Class
