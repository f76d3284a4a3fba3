' Partial Windows Forms form holding private working state (an integer, a BindingSource,
' DataTables, strings, a task scheduler service and a DateTime) beside its controls, all usable
' from its other partial declarations.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmCfg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Class-level Dim fields are Private and start at their defaults: 0 here, and Nothing for the
    ''' object and String fields until code assigns them.
    ''' </summary>
    Dim intCve As Integer
    Dim bsSucTkt As BindingSource
    Dim dtReps As DataTable
    Dim CurrentDir As String
    Dim dtCFDIVer As DataTable
    Dim tomcatURL As String
    Dim ts As Microsoft.Win32.TaskScheduler.TaskService
    Dim strNombreTarea As String
    ''' <summary>
    ''' Being a structure, this never holds Nothing; until assigned it is DateTime.MinValue.
    ''' </summary>
    Dim taskStartTime As DateTime

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods bind to control events through Handles; assigning another control to
    ''' the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents TxbCerSvr As TextBox
    Friend WithEvents label1 As Label
    Friend WithEvents TxbPdvSvr As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents BtnCardex As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents BtnApp_Cer As Button
    Friend WithEvents ChkUsuario_Rec As CheckBox
    Friend WithEvents ChkWebOrdersDemo As CheckBox
    Friend WithEvents Label47 As Label
    Friend WithEvents TxbBDAppCer As TextBox
    Friend WithEvents BtnApp As Button
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents BtnPdv_PdvApi As Button
    Friend WithEvents GroupBox12 As GroupBox
    Friend WithEvents ChkWebOrdersDemoPdvApi As CheckBox
    Friend WithEvents TxbPrefNomCtaPdvApi As TextBox
    Friend WithEvents Label51 As Label
    Friend WithEvents ChkPdvApiServerSignOn As CheckBox
    Friend WithEvents Label48 As Label
    Friend WithEvents TxbSQLTimeout As TextBox
    Friend WithEvents ChkDailyStats As CheckBox
    Friend WithEvents ChkRfcErrorMsg As CheckBox
End Class
