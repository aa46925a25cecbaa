' A plain stand-in for the print/preview library's units and enums, written for this project;
' it is not that library's code.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace C1.C1Preview

    ''' <summary>Units a bare number in a unit string is read in.</summary>
    Public Enum UnitTypeEnum
        Twip
        Point
        Inch
        Mm
        Cm
        Document
    End Enum

    ''' <summary>Unit strings ("2mm", "0.125in", "10pt", "1cm", "1440tw") to points.</summary>
    Friend Module Units

        Private ReadOnly s_Pattern As New Regex("^\s*([-+]?[0-9]*[.,]?[0-9]+)\s*([a-zA-Z]*)\s*$")

        Friend Function ToPoints(ByVal text As String, ByVal defaultUnit As UnitTypeEnum) As Single
            If text Is Nothing OrElse text.Trim() = "" Then Return 0
            Dim m As Match = s_Pattern.Match(text)
            If Not m.Success Then Return 0
            Dim value As Single = Single.Parse(m.Groups(1).Value.Replace(","c, "."c), CultureInfo.InvariantCulture)
            Select Case m.Groups(2).Value.ToLowerInvariant()
                Case "in", "inch", "inches" : Return value * 72.0F
                Case "mm" : Return value * 72.0F / 25.4F
                Case "cm" : Return value * 72.0F / 2.54F
                Case "pt", "point", "points" : Return value
                Case "tw", "twip", "twips" : Return value / 20.0F
                Case "px" : Return value * 0.75F
                Case Else
                    Select Case defaultUnit
                        Case UnitTypeEnum.Twip : Return value / 20.0F
                        Case UnitTypeEnum.Inch : Return value * 72.0F
                        Case UnitTypeEnum.Mm : Return value * 72.0F / 25.4F
                        Case UnitTypeEnum.Cm : Return value * 72.0F / 2.54F
                        Case Else : Return value
                    End Select
            End Select
        End Function

    End Module

End Namespace
