Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Xml.XPath
Imports Belvenex.ColorPicker
Imports S1PrintPreviewControl
Imports VSNETcodePrint2005.FileFolderManipulation
Imports System.Reflection
Imports VSNETTools
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents tbMain_Fonts As System.Windows.Forms.TabPage
	Friend WithEvents fraFonts As System.Windows.Forms.GroupBox
	Friend WithEvents cmdCopyIDEEditorFonts As System.Windows.Forms.Button
	Friend WithEvents clrFonts As Belvenex.ColorPicker.ColorPicker
	Friend WithEvents chkHideASPNETFontItems As System.Windows.Forms.CheckBox
	Friend WithEvents chkUseEditorFonts As System.Windows.Forms.CheckBox
	Friend WithEvents lblColor As System.Windows.Forms.Label
	Friend WithEvents chkMonochromePrinting As System.Windows.Forms.CheckBox
	Friend WithEvents cboFontName As System.Windows.Forms.ComboBox
	Friend WithEvents cboFontSize As System.Windows.Forms.ComboBox
	Friend WithEvents lstFontFor As System.Windows.Forms.ListBox
	Friend WithEvents lblSize As System.Windows.Forms.Label
	Friend WithEvents lblFontsfor As System.Windows.Forms.Label
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents tbMain_Line_Numbers As System.Windows.Forms.TabPage
	Friend WithEvents grpGeneral As System.Windows.Forms.GroupBox
	Friend WithEvents grpResetLineNumbers As System.Windows.Forms.GroupBox
	Friend WithEvents lblLineInterval As System.Windows.Forms.Label
	Friend WithEvents txtLineNumberStep As ctrlDecimal.ctrlDecimal
	Friend WithEvents optResetLineNumbersStartOfProjectItem As System.Windows.Forms.RadioButton
	Friend WithEvents optResetLineNumbersStartOfProcedure As System.Windows.Forms.RadioButton
	Friend WithEvents optResetLineNumbersNever As System.Windows.Forms.RadioButton
	Friend WithEvents tbMain As System.Windows.Forms.TabControl
	''' <summary>
	''' The type is written with Global. because this field has the same name as the imported
	''' S1PrintPreviewControl namespace. Inside the class, an unqualified
	''' S1PrintPreviewControl.S1PrintPreviewControl would resolve to this field rather than the
	''' namespace, so the declaration would not compile without the prefix.
	''' </summary>
	Friend WithEvents S1PrintPreviewControl As Global.S1PrintPreviewControl.S1PrintPreviewControl
	Friend WithEvents imgOptions As System.Windows.Forms.ImageList
	Friend WithEvents imgToolbar As System.Windows.Forms.ImageList
	Friend WithEvents chkFontBold As System.Windows.Forms.CheckBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cboPreviewLanguage As System.Windows.Forms.ComboBox

#End Region

#Region  "Constants"

	''' <summary>
	''' The value matches the class name by hand. Renaming the class does not update it.
	''' </summary>
	Private Const COMPONENT_NAME As String = "frmOptions"

#End Region
#Region  "Tree Selection"

	''' <summary>
	''' The field is Nothing until a node has been selected. A node later removed from its tree
	''' stays referenced here, and its TreeView property then returns Nothing.
	''' </summary>
	Private LastSelectedNode As TreeNode

#End Region

#Region  "Private Fields"


#Region "Module Level Fields"

	''' <summary>
	''' This is a Microsoft.VisualBasic.Collection, so indexes start at 1. Keys compare without
	''' regard to case whatever Option Compare says. Adding a key that already exists, or reading a
	''' key that is absent, throws ArgumentException. InitialiseForm empties and refills it.
	''' </summary>
	Private m_FontKeys As New Collection

	''' <summary>
	''' This Boolean starts as False until code sets it.
	''' </summary>
	Private m_LoadingDivider As Boolean
	''' <summary>
	''' True while UpdatePreview draws, so a redraw asked for from inside that drawing is skipped.
	''' </summary>
	Private m_UpdatingPreview As Boolean

#End Region

#End Region
End Class
