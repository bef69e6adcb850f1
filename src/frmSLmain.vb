' Designer half of the main form: it declares the form's controls as WithEvents fields so Handles
' clauses can bind to them, and it holds form-wide state such as helper objects, the Excel interop
' handles, import column positions and item setup values. It also disposes the designer component
' container. Instance field initializers run during construction, before the constructor body
' calls InitializeComponent, so every field created with New, including the Excel application,
' exists before any control does.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSLmain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base Dispose run even if disposing the component container
        ' throws.
        Try
            ' Components are released only on an explicit dispose; when disposing is False,
            ' managed objects are left alone, and the container can be Nothing if no designer
            ' component used it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Friend WithEvents btnBrandAssign As System.Windows.Forms.Button
    Friend WithEvents txtBrandAssign As System.Windows.Forms.TextBox
    Friend WithEvents lblBrandAssign As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents dgImport As System.Windows.Forms.DataGridView
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtImportPath As System.Windows.Forms.TextBox
    Friend WithEvents btnCreateQOHBatch As System.Windows.Forms.Button
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtDBServerName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents dgNewItems As System.Windows.Forms.DataGridView
    Friend WithEvents cboClass As System.Windows.Forms.ComboBox
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents btnCreateItem As System.Windows.Forms.Button
    Friend WithEvents cboExcelFiles As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCreateItems As System.Windows.Forms.Button
    Friend WithEvents btnUpdateNCLP As System.Windows.Forms.Button

    Private mstrError As String = ""
    Private mstrMessage As String = ""

    Private mstrLog As String = ""

    Private mobjInvSnapshot As New clsMelriVexSnapshot
    Private mobjCategory As clsSLCategory
    Private mobjClass As clsSLClass
    Private mobjManufacturer As clsSLManufacturer
    Private mobjBrand As clsSLBrand
    Private mobjItem As clsSLItem
    Private mblnGlobalChange As Boolean = False

    Private mobjInventory As clsSLInventory

    'Excel
    Private mdtExcel As DataTable = New DataTable
    ''' <summary>
    ''' Created as a field initializer, so an Excel Application instance is started every time this
    ''' form is constructed, even before any import is requested.
    ''' </summary>
    Private mappExcel As New Microsoft.Office.Interop.Excel.Application
    Private mstrFilePath As String = ""
    Private mclsExcel As New clsSLExcel

    Private mstrImportPathFile As String = ""
    Private mintSheetID As Integer = 1
    Private mintImportRowMax As Integer = 10000
    Private mintImportColMax As Integer = 6
    ''' <summary>
    ''' These positions index the same import row, with item number at 0, scancode at 1 and QOH at
    ''' 5; changing one must keep them distinct.
    ''' </summary>
    Private mintScancodeCol As Integer = 1
    Private mintItemNumCol As Integer = 0
    Private mintItemCol As Integer = 2
    Private mintNCCol As Integer = 3
    Private mintLPCol As Integer = 4
    Private mintQOHCol As Integer = 5
    Private mintItemOIDCol As Integer = 7
    Private mdtNewItems As DataTable

    Private mstrTabNames As String = "None,Data"
    ''' <summary>
    ''' Depends on mstrTabNames being declared above, because instance field initializers run in
    ''' textual order; the split gives two entries, index 0 "None" and index 1 "Data".
    ''' </summary>
    Private mstrTabName() As String = mstrTabNames.Split(",")
    Private mintBegCol As Integer = 1
    Private mintBegRow As Integer = 3
    Private mintEndCol As Integer = 1
    Private mintEndRow As Integer = 3

    Private mstrDataFile As String = ""
    Private mblnUseDataFile As String = False

    Private mstrReportName As String = "SupplyLogic - Quick Report"
    Private mstrFileName As String = ""


    Private mintDataStartRow As Integer = 1
    Private mintDataEndRow As Integer = 1

    'Item Setup
    Private mlngClassOID As Long = 0
    Private mintRow As Integer = 0
    Private mlngItemNum As Long = 999
    Private mstrItemName As String = ""
    Private mstrScancode As String = ""
    ''' <summary>
    ''' Single keeps only about seven significant digits, so prices such as 999.99 are stored
    ''' approximately.
    ''' </summary>
    Private mcurNC As Single = 999.99
    Private mcurLP As Single = 999.99
    Private mcurLPWOTax As Single = 999.99

    ''' <summary>
    ''' Field initializers have already run by this point, so none of them can refer to a control
    ''' built by InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
