' Declares a Windows Forms window holding progress bars, text boxes, module check boxes and a
' four-column grid, alongside an ODBC connection, two SQL Server connections and the commands and
' readers for each. The constructor builds the controls and Dispose releases the designer's
' component container before the base form cleans up.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Runtime

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents prgRegistros As System.Windows.Forms.ProgressBar
    Friend WithEvents prgTablas As System.Windows.Forms.ProgressBar
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtServidor As System.Windows.Forms.TextBox
    Friend WithEvents txtBaseDestino As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    Friend WithEvents txtBaseFinal As System.Windows.Forms.TextBox

    Friend WithEvents grbModulos As System.Windows.Forms.GroupBox
    Friend WithEvents chbModuloAccesos As System.Windows.Forms.CheckBox
    Friend WithEvents chbGeneral As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloExpensas As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloContratistas As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloReservasInfracciones As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloCtaCte As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloCtaCteProv As System.Windows.Forms.CheckBox
    Friend WithEvents chbModuloSeguridad As System.Windows.Forms.CheckBox
    Friend WithEvents dgvTablas As System.Windows.Forms.DataGridView
    Friend WithEvents TablaOrigen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CantRegOrigen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CantRegMigrados As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Distintas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chbPersonasHuellas As System.Windows.Forms.CheckBox
    Friend WithEvents chbTipoDocControl As System.Windows.Forms.CheckBox
    Friend WithEvents chbProveedores As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Both SqlConnection objects are created when the form is constructed, unopened, so each form
    ''' instance owns two separate connections.
    ''' </summary>
    Private BaseDestino As New SqlConnection
    Private BaseFinal As New SqlConnection
    Private Comma As SqlCommand
    Private Reader As SqlDataReader
    ''' <summary>
    ''' Unlike ComaODBC, this command and reader start as Nothing and need assigning before use.
    ''' </summary>
    Private CommaODBC As OdbcCommand
    Private ReaderODBC As OdbcDataReader
    ''' <summary>
    ''' VB array bounds are inclusive, so this is 73 rows (0 to 72) by 2 columns (0 to 1).
    ''' </summary>
    Private arrTablas(72, 1) As String
    Private strExcluido As String
    ''' <summary>
    ''' Both counters start at 0.
    ''' </summary>
    Private CantTablasFOX As Int64
    Private CantTablasSQLServer As Int64

#Region "Variables"
    Private BaseOrigen As New OdbcConnection
    Private ComaODBC As New OdbcCommand
    Private TablaODBC As OdbcDataReader
    Private ComaSQL As New SqlCommand
    Private TablaListaDBFS As DataTable
    Private blnExiste As Boolean
    Private CancelarProceso As Boolean = False
    Private blnError As Boolean = False
    ''' <summary>
    ''' This starts as Nothing, since no instance is created here.
    ''' </summary>
    Private _sql As SQLServer

    ''' <summary>
    ''' This starts as an empty DataTable with no columns.
    ''' </summary>
    Private _TablasAMigrar As New DataTable

#End Region

    ''' <summary>
    ''' The WithEvents control fields stay Nothing until InitializeComponent runs, so it must come
    ''' first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components can be Nothing, and it is released only when disposing is True.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's cleanup runs on every call, whichever branch was taken.
        MyBase.Dispose(disposing)
    End Sub

End Class
