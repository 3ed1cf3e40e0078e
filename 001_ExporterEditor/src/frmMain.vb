' Holds the designer half of the main form: the control fields, the form-wide data holders and the
' form's teardown. The constructor builds the controls first, and every other member reads or
' fills the shared DataSets, tables, views and string fields declared here.
Imports System.Data
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports GenericParsing
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that handlers can attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents tabSQLParameters As System.Windows.Forms.TabPage
    Friend WithEvents btnSaveParams As System.Windows.Forms.Button
    Friend WithEvents dgSqlParams As System.Windows.Forms.DataGridView
    Friend WithEvents btnMainApplyAll As System.Windows.Forms.Button
    Friend WithEvents btnSqlParamApplyAll As System.Windows.Forms.Button
    Friend WithEvents btnReplacApplyAll As System.Windows.Forms.Button
    Friend WithEvents btnFormatApplyAll As System.Windows.Forms.Button
    Friend WithEvents btnClients As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnDeleteSettings As System.Windows.Forms.Button
    Friend WithEvents btnChangeName As System.Windows.Forms.Button
    Friend WithEvents btnAddSettings As System.Windows.Forms.Button
    Friend WithEvents btnGeneral As System.Windows.Forms.Button

    ''' <summary>
    ''' These fields have no New, so they stay Nothing until code assigns them and must be set
    ''' before use.
    ''' </summary>
    Dim dsSettings As DataSet
    Dim dtSettings As DataTable
    Dim dvSettings As DataView

    Dim dtGeneral As DataTable
    Dim dvGeneral As DataView

    ''' <summary>
    ''' Fields declared As New are created along with the form, so they start empty but never
    ''' Nothing.
    ''' </summary>
    Dim dsChanger As New DataSet
    Dim dtChanger As DataTable

    Dim dsJoin As New DataSet
    Dim dsExp As New DataSet
    Dim dsExpFirst As New DataSet
    Dim dsReplace As New DataSet
    Dim dsMainSettings As New DataSet
    Dim dsFormat As New DataSet
    Dim dsSQL As New DataSet
    Dim dsUnion As New DataSet
    Dim dsPivot As New DataSet
    Public dsGeneral As New DataSet
    Dim dsSettingsGeneral As DataSet
    Dim dsSplit As New DataSet
    Dim dsSqlParams As New DataSet

    ''' <summary>
    ''' One Dim gives every name here the String type, and each starts as Nothing.
    ''' </summary>
    Dim sFile, sXMLChanger, sXMLJoin, sXMLExp, sXMLExplFirst, sXMLReplace, sXMLMainSettings, sXMLFormat, sXMLSQL, sXMLUnion, sXMLPivot, sXMLSplit, sXMLSqlParams As String

    Dim sCurrentFile As String

    Public dsFileSettings As New DataSet
    ''' <summary>
    ''' Hashtable is not generic, so its keys and values are typed only as Object.
    ''' </summary>
    Public colDataset As New Hashtable

    Dim parser As New GenericParserAdapter()

    Dim cmb As DataGridViewComboBoxColumn
    Dim cmbApiFields As DataGridViewComboBoxColumn
    Private dgCurrent As DataGridView
    Dim curFileSettings As String

    ''' <summary>
    ''' InitializeComponent must run first so the control fields exist before any other code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the component list throws.
        Try
            ' Components are released only on an explicit Dispose call, not from the finalizer
            ' path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
