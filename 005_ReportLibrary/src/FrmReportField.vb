' Declares the shared state and the control fields of a Windows Forms form, as one part of the
' partial class FrmReportField. Two public fields hold a ReportDocument and a SQL string, and both
' stay Nothing until something assigns them. Two constants hold .NET type names as plain text.
' Every control is declared WithEvents, so any method in the class can handle its events with a
' Handles clause. The controls include a tab control with five pages, three grids, seven check
' combos, eight checkboxes, several buttons, text boxes and a numeric up-down.
Imports System.ComponentModel
Imports KHCSharpLibrary
Imports KHPubliclibrary.Public
Imports KHPubliclibrary.DataSources
Imports KHPubliclibrary.Values
Imports KHPubliclibrary.DBFunctions
Imports KHPubliclibrary.Strings
Imports LordeVia.DataGridEx
Imports LordeVia.FormEx


Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Public, so code outside the form can set or read the report directly; it holds no instance
    ''' until one is assigned.
    ''' </summary>
    Public pd As ReportDocument
    ''' <summary>
    ''' Ordinary public string for SQL text; it starts as Nothing, so any reader must allow for that
    ''' until it has been assigned.
    ''' </summary>
    Public strSelectSql As String
    ''' <summary>
    ''' Five type names joined by commas with no spaces, matching the Name property of System.Int16,
    ''' Int32, Int64, Single and Decimal.
    ''' </summary>
    Public Const cstrDataTypeNameNumber As String = "Int16,Int32,Int64,Single,Decimal"
    ''' <summary>
    ''' A single type name written like the numeric list; as a Const, its value is compiled into any
    ''' code that reads it.
    ''' </summary>
    Public Const cstrDataTypeNameDataTime As String = "DateTime"

#Region "Windows 窗体设计器生成的代码 "

    ''' <summary>
    ''' WithEvents lets a method attach to this control's events through a Handles clause; assigning
    ''' a new object to the field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents chbisPDNeedSave As System.Windows.Forms.CheckBox
    Friend WithEvents chcGridChineseField As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridPaginationFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridRowToColFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridSortFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridStatisticsFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridSumFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chcGridTotalFields As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents chkGridIsDeleteColNull As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridIsDeleteRowNull As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridIsFillBlank As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridIsPageTotal As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridIsRowAutoNumber As System.Windows.Forms.CheckBox
    Friend WithEvents chkGridIsSumTotal As System.Windows.Forms.CheckBox
    Friend WithEvents chkPaperIsZoomIn As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents CmdAppply As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdCheck As System.Windows.Forms.Button
    Friend WithEvents CmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents cmdNewField As System.Windows.Forms.Button
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents grbBottom As System.Windows.Forms.GroupBox
    Friend WithEvents grbTop As System.Windows.Forms.GroupBox
    Friend WithEvents grdField As LordeVia.DataGridEx.DataGridEx
    Friend WithEvents grdHeader As LordeVia.DataGridEx.DataGridEx
    Friend WithEvents grdRowToCol As LordeVia.DataGridEx.DataGridEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents lblFooter As System.Windows.Forms.Label
    Friend WithEvents lblGridAdjuctFields As System.Windows.Forms.Label
    Friend WithEvents lblGridMaxColCharNumber As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal, so code that uses it as a character count must convert it
    ''' to an integer type.
    ''' </summary>
    Friend WithEvents nupGridMaxColCharNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents panCmd As System.Windows.Forms.Panel
    Friend WithEvents splRight As System.Windows.Forms.Splitter
    Friend WithEvents TabPSelectField As System.Windows.Forms.TabPage
    Friend WithEvents TabPSelectHeader As System.Windows.Forms.TabPage
    Friend WithEvents TabPSelectName As System.Windows.Forms.TabPage
    Friend WithEvents TabPSelectRowToCol As System.Windows.Forms.TabPage
    Friend WithEvents TabPSelectStatistic As System.Windows.Forms.TabPage
    Friend WithEvents TabSelect As System.Windows.Forms.TabControl
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents txtFooter As System.Windows.Forms.TextBox
    Friend WithEvents txtGridAdjuctFields As System.Windows.Forms.TextBox
    Friend WithEvents txtHeader As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtSubTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Typed as the IContainer interface and left Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region
End Class
