' Holds the designer-side part of the main window form: the constructor runs InitializeComponent,
' and Dispose releases the component container before handing off to the base form. WithEvents
' fields expose labels, combo boxes, text boxes and a help button so handlers can bind to their
' events. Byte buffers and small counters give the form its own state.
Imports System.Threading
Imports System.IO.Ports
Imports System.Runtime.InteropServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base form's Dispose run even if disposing the container throws.
        Try
            ' Managed components are released only on explicit disposal (disposing True) and only
            ' if the container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses bind to these controls; assigning a new control
    ''' to a field moves those bindings to it.
    ''' </summary>
    Friend WithEvents labWtCnt As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents labRdCnt As System.Windows.Forms.Label
    Friend WithEvents labPeriod As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbCurrPlc As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents butMainHelp As System.Windows.Forms.Button
    Friend WithEvents cmbWtExWord As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbWtExByte As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbRdExWord As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbRdExByte As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtStation As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cmbWriteArea As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtServerPort As System.Windows.Forms.TextBox
    Friend WithEvents txtServerIP As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label

    ''' <summary>
    ''' VB array bounds are inclusive, so 0 To 16 gives 17 bytes.
    ''' </summary>
    Dim GUID(0 To 16) As Byte
    ''' <summary>
    ''' 0 To 100 gives each of these buffers 101 bytes.
    ''' </summary>
    Dim SvrName(0 To 100) As Byte
    Dim SvrDesc(0 To 100) As Byte
    Dim ExePath(0 To 100) As Byte
    Dim Tagbyte(0 To 100) As Byte
    Dim VendorInfo(0 To 100) As Byte
    Dim RunSaveTime As ULong
    Dim FrmClsCmd As Int16  '主窗口退出命令
    ''' <summary>
    ''' Int16 holds -32768 to 32767; with default overflow checking, going past that range throws.
    ''' </summary>
    Dim IcoDisp As Int16    '图标状态显示
    Dim RestoreCnt As Int16    '恢复显示计时
End Class
