Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents rbtnDividerNone As System.Windows.Forms.RadioButton

    Friend WithEvents lstDividerFor As System.Windows.Forms.ListBox
    Friend WithEvents grpDividerLineAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents clrDividerLine As Belvenex.ColorPicker.ColorPicker
    Friend WithEvents lblDividerColor As System.Windows.Forms.Label
    Friend WithEvents lblLineThickness As System.Windows.Forms.Label
    Friend WithEvents cboDividerLines As System.Windows.Forms.ComboBox

    Friend WithEvents tbMain_Watermark As System.Windows.Forms.TabPage
    Friend WithEvents grpWatermarks As System.Windows.Forms.GroupBox
    Friend WithEvents chkRenderWatermark As System.Windows.Forms.CheckBox
    Friend WithEvents lblWatermarkBitmapFilename As System.Windows.Forms.Label
    Friend WithEvents txtWatermarkBitmapFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdWatermarkBitmapFile As System.Windows.Forms.Button

    Friend WithEvents tbMain_Coversheet As System.Windows.Forms.TabPage
    Friend WithEvents grpCoversheet As System.Windows.Forms.GroupBox
    Friend WithEvents chkRenderCoversheet As System.Windows.Forms.CheckBox
    Friend WithEvents lblCoversheetFilename As System.Windows.Forms.Label
    Friend WithEvents cmdCoversheetFileName As System.Windows.Forms.Button
    Friend WithEvents txtCoversheetFileName As System.Windows.Forms.TextBox

    Friend WithEvents tbMain_Line_Spacing As System.Windows.Forms.TabPage
    Friend WithEvents fraLineSpacing As System.Windows.Forms.GroupBox
    Friend WithEvents optLineSpacingPoint5 As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacingDouble As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacing1Point5 As System.Windows.Forms.RadioButton
    Friend WithEvents optLineSpacingSingle As System.Windows.Forms.RadioButton

    Friend WithEvents tbMain_JSharp_Indenting As System.Windows.Forms.TabPage
    Friend WithEvents grpJSharpIndenting As System.Windows.Forms.GroupBox
    Friend WithEvents grpJSharpIndentingCurrentSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtJSharpNotice As System.Windows.Forms.TextBox
    Friend WithEvents txtJSharpTabSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtJSharpIndentSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblJSharpTabSize As System.Windows.Forms.Label
    Friend WithEvents lblJSharpIndentSize As System.Windows.Forms.Label
    Friend WithEvents optJSharpIndentStyleSmart As System.Windows.Forms.RadioButton
    Friend WithEvents optJSharpIndentStyleBlock As System.Windows.Forms.RadioButton
    Friend WithEvents optJSharpIndentStyleNone As System.Windows.Forms.RadioButton
    Friend WithEvents chkJSharpFormatSourceCode As System.Windows.Forms.CheckBox

    Friend WithEvents tbMain_Misc As System.Windows.Forms.TabPage
    Friend WithEvents grpProcedures As System.Windows.Forms.GroupBox
    Friend WithEvents chkOutputCodeInClosedOutlines As System.Windows.Forms.CheckBox
    Friend WithEvents grpProduceIndex As System.Windows.Forms.GroupBox
    Friend WithEvents optIndexEndofPrintout As System.Windows.Forms.RadioButton
    Friend WithEvents optIndexEndOfSolution As System.Windows.Forms.RadioButton
    Friend WithEvents optIndexEndOfProject As System.Windows.Forms.RadioButton
    Friend WithEvents optIndexEndOfProjectItem As System.Windows.Forms.RadioButton
    Friend WithEvents optIndexNone As System.Windows.Forms.RadioButton
    Friend WithEvents chkKeepProcLinesTogether As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintTOC As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintGeneratedCode As System.Windows.Forms.CheckBox

    Friend WithEvents tbMain_Basic_Indenting As System.Windows.Forms.TabPage
    Friend WithEvents grpBasicIndenting As System.Windows.Forms.GroupBox
    Friend WithEvents chkBasicFormatSourceCode As System.Windows.Forms.CheckBox
    Friend WithEvents grpBasicIndentingCurrentSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents lblBasicIndentSize As System.Windows.Forms.Label
    Friend WithEvents lblBasicTabSize As System.Windows.Forms.Label
    Friend WithEvents txtBasicIndentSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents optBasicIndentStyleBlock As System.Windows.Forms.RadioButton
    Friend WithEvents txtBasicTabSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents optBasicIndentStyleNone As System.Windows.Forms.RadioButton
    Friend WithEvents optBasicIndentStyleSmart As System.Windows.Forms.RadioButton

End Class
