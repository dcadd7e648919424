' Declares the controls and shared state of a Windows Forms window as one part of a
' designer-generated partial class. Option Explicit On makes every variable need a declaration
' before use. The controls are WithEvents fields, so methods with a Handles clause can receive
' their events. Public fields hold a server name, a fixed database name, a SQL Server connection
' and an SAP Business One company object. Three private flags track state between event handlers.
' The constructor only calls InitializeComponent, which must run before any control is touched.
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO
Imports IXVINOR_ClassLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPlanif
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is Nothing until InitializeComponent assigns it. Friend access lets other
    ''' code in the same assembly reach these controls directly. Reassigning a WithEvents field
    ''' moves its Handles bindings from the old object to the new one.
    ''' </summary>
    Friend WithEvents bNewExport As System.Windows.Forms.Button
    Friend WithEvents tbMailExp As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ParamétrageDesConnexionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbJours As System.Windows.Forms.GroupBox
    Friend WithEvents cbDimanche As System.Windows.Forms.CheckBox
    Friend WithEvents cbSamedi As System.Windows.Forms.CheckBox
    Friend WithEvents cbVendredi As System.Windows.Forms.CheckBox
    Friend WithEvents cbJeudi As System.Windows.Forms.CheckBox
    Friend WithEvents cbMercredi As System.Windows.Forms.CheckBox
    Friend WithEvents cbMardi As System.Windows.Forms.CheckBox
    Friend WithEvents cbLundi As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents bExeAll As System.Windows.Forms.Button
    ''' <summary>
    ''' The grid's columns, Fichier, Export and Delais, are separate fields, so code can refer to a
    ''' column without looking it up by name or index.
    ''' </summary>
    Friend WithEvents dgvSeq As System.Windows.Forms.DataGridView
    Friend WithEvents cbSeq As System.Windows.Forms.CheckBox
    Friend WithEvents Fichier As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Export As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Delais As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lRefresh2 As System.Windows.Forms.Label
    Friend WithEvents mtbRefreshHTML As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lRefresh1 As System.Windows.Forms.Label
    Friend WithEvents gbSupHTML As System.Windows.Forms.GroupBox
    Friend WithEvents tbHTML_URL As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents cbScriptOnSuccess As System.Windows.Forms.CheckBox
    Friend WithEvents tbScriptOnSuccess As System.Windows.Forms.TextBox
    Friend WithEvents tbScriptOnError As System.Windows.Forms.TextBox
    Friend WithEvents cbScriptOnError As System.Windows.Forms.CheckBox
    Friend WithEvents bParamsService As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mtbTimeOut As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cbCnxType As System.Windows.Forms.ComboBox
    Friend WithEvents lCnxType As System.Windows.Forms.Label
    Friend WithEvents tvTacheWait As System.Windows.Forms.TreeView
    Friend WithEvents cbForceBodyHTML As System.Windows.Forms.CheckBox
    Friend WithEvents cbBodyEncodingHTML As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents bAttachmentDel As System.Windows.Forms.Button
    Friend WithEvents bAttachmentsConsult As System.Windows.Forms.Button
    Friend WithEvents bAttachmentAdd As System.Windows.Forms.Button
    Friend WithEvents lvExpAttachment As System.Windows.Forms.ListView
    Friend WithEvents File As System.Windows.Forms.ColumnHeader
    Friend WithEvents Path As System.Windows.Forms.ColumnHeader
    Friend WithEvents AttachmentDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents OFD_Attachments As System.Windows.Forms.OpenFileDialog
    Friend WithEvents gbAttachmentsManual As System.Windows.Forms.GroupBox
    Friend WithEvents gbAttachmentsSQL As System.Windows.Forms.GroupBox
    Friend WithEvents tbAttachmentsSQL As System.Windows.Forms.TextBox
    Friend WithEvents cbAttachmentsSQL As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' This grid's columns are also declared as separate fields: one text column followed by three
    ''' check box columns.
    ''' </summary>
    Friend WithEvents dgvemail As System.Windows.Forms.DataGridView
    Friend WithEvents emaillabel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents destinataireEmail As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents destinatairecopie As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents destinatairecache As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents email_cc As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents email_cci As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cbService_ExeInThread As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' ServerName is a public, writable instance field starting at "localhost", so any code holding
    ''' the form can point it at another server before a connection is built.
    ''' </summary>
    Public ServerName As String = "localhost"
    ''' <summary>
    ''' The type of this Const is taken from its string literal. Being Const, it is fixed at compile
    ''' time and is the same for every instance, unlike ServerName.
    ''' </summary>
    Public Const DatabaseName = "IXVINOR_CrystalParams"
    ''' <summary>
    ''' The New clause means cnSQL is never Nothing. It starts with no connection string, though,
    ''' and SqlConnection.Open throws until one is set.
    ''' </summary>
    Public cnSQL As New SqlClient.SqlConnection
    ''' <summary>
    ''' oComp has no New clause, so it stays Nothing until something assigns it. Any member access
    ''' before then raises a NullReferenceException.
    ''' </summary>
    Public oComp As SAPbobsCOM.Company
    ''' <summary>
    ''' All three flags are per-instance and start False, so every new form begins with none of
    ''' these states set.
    ''' </summary>
    Private isAfter As Boolean = False 'Pour la gestion du ComboBox : si le SELECTED EVENT Est appellé apres un appel code
    Private jetonEnCours As Boolean = False 'Pour la gestion du jetonExecutionEnCours
    Private loadExport As Boolean = False 'Pour la gestion du Load des emails pour la premiere fois

    ''' <summary>
    ''' InitializeComponent must be the first call here, because code placed before it would find
    ''' every control field still Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
