Rem a remark
Dim s As String = "it's ' no comment" ' a comment
dim t as STRING = "say ""hi""" : REM again
Dim c As Char = "x"c, [End] As Integer = &HFF
#Region "R"
Dim Remark As Integer = 1 ' Remark is no REM
