Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents trwOptions As System.Windows.Forms.TreeView
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpPrinter As System.Windows.Forms.GroupBox
    Friend WithEvents cmbDevice As System.Windows.Forms.ComboBox
    Friend WithEvents stMain As System.Windows.Forms.StatusBar
    Friend WithEvents progress As System.Windows.Forms.StatusBarPanel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdResetDefaults As System.Windows.Forms.Button
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents dlgBrowseFolder As System.Windows.Forms.FolderBrowserDialog

    Friend WithEvents tbMain_ExcludeFiles As System.Windows.Forms.TabPage
    Friend WithEvents grpExcludeFiles As System.Windows.Forms.GroupBox
    Friend WithEvents rtfExcludeFiles As System.Windows.Forms.RichTextBox
    Friend WithEvents txtExcludeFiles As System.Windows.Forms.TextBox

    Friend WithEvents tbMain_PageMargins As System.Windows.Forms.TabPage
    Friend WithEvents grpPaperSize As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPaperSizes As System.Windows.Forms.ComboBox
    Friend WithEvents grpOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents optPortraitOrientation As System.Windows.Forms.RadioButton
    Friend WithEvents optLandscapeOrientation As System.Windows.Forms.RadioButton
    Friend WithEvents imgPortraitOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents imgLandscapeOrientation As System.Windows.Forms.PictureBox
    Friend WithEvents grpMargins As System.Windows.Forms.GroupBox
    Friend WithEvents lblMeasureIn As System.Windows.Forms.Label
    Friend WithEvents cboMeasuringSystem As System.Windows.Forms.ComboBox
    Friend WithEvents txtBottomMargin As ctrlDecimal.ctrlDecimal
    Friend WithEvents txtRightMargin As ctrlDecimal.ctrlDecimal
    Friend WithEvents txtLeftMargin As ctrlDecimal.ctrlDecimal
    Friend WithEvents txtTopMargin As ctrlDecimal.ctrlDecimal
    Friend WithEvents lblMarginBottom As System.Windows.Forms.Label
    Friend WithEvents lblMarginLegt As System.Windows.Forms.Label
    Friend WithEvents lblMarginRight As System.Windows.Forms.Label
    Friend WithEvents lblMarginTop As System.Windows.Forms.Label


    Friend WithEvents tbMain_Print_Quality As System.Windows.Forms.TabPage
    Friend WithEvents fraQuality As System.Windows.Forms.GroupBox
    Friend WithEvents optPrintQualityHigh As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintQualityMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintQualityLow As System.Windows.Forms.RadioButton
    Friend WithEvents optPrintQualityDraft As System.Windows.Forms.RadioButton

    Friend WithEvents tbMain_Connecting_Lines As System.Windows.Forms.TabPage
    Friend WithEvents grpLineAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents clrLines As Belvenex.ColorPicker.ColorPicker
    Friend WithEvents chkPrintConnections As System.Windows.Forms.CheckBox
    Friend WithEvents lblLineColor As System.Windows.Forms.Label
    Friend WithEvents lblThickness As System.Windows.Forms.Label
    Friend WithEvents cboLines As System.Windows.Forms.ComboBox

    Friend WithEvents tbMain_CSS_Indenting As System.Windows.Forms.TabPage
    Friend WithEvents grpCSSIndenting As System.Windows.Forms.GroupBox
    Friend WithEvents grpCSSIndentSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtCSSIndenting As System.Windows.Forms.TextBox
    Friend WithEvents lblCSSIndentSize As System.Windows.Forms.Label
    Friend WithEvents lblCSSTabsize As System.Windows.Forms.Label
    Friend WithEvents optCSSIndentStyleNone As System.Windows.Forms.RadioButton
    Friend WithEvents optCSSIndentStyleBlock As System.Windows.Forms.RadioButton
    Friend WithEvents optCSSIndentStyleSmart As System.Windows.Forms.RadioButton
    Friend WithEvents txtCSSIndentSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtCSSTabSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkCSSFormatSourceCode As System.Windows.Forms.CheckBox

    Friend WithEvents tbMain_XML_Indenting As System.Windows.Forms.TabPage
    Friend WithEvents grpXMLIndenting As System.Windows.Forms.GroupBox
    Friend WithEvents grpXMLCurrentSettings As System.Windows.Forms.GroupBox
End Class
