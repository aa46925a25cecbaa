''' <summary>
''' Checks that every group of options survives a save and reload. Snapshot flattens fonts (sorted
''' by key), margins, header and footer codes, line numbering, excluded files and line spacing into
''' "|"-joined lines, so two states compare as plain strings. The test round-trips the shipped
''' values, then changes at least one field in each group and round-trips again. It then reads one
''' saved value straight from the file. Last, it starts a new IDE whose options XML has a blank top
''' margin. Snapshot reads the global g_objOptions, so it is only meaningful after StartIDE has
''' loaded it.
''' </summary>
Public Class OptionsFileTests

    Private Shared Function Snapshot() As String
        Dim s As New Text.StringBuilder
        ' Keys are sorted so the snapshot does not depend on the order in which the font
        ' collection enumerates them.
        For Each key As String In g_objOptions.Fonts.Keys.Cast(Of String).OrderBy(Function(k) k)
            Dim f As clsFont = g_objOptions.Fonts.Font(key)
            s.AppendLine(String.Join("|", key, f.Name, f.Size, f.Foreground, f.Bold, f.Italic, f.Underline))
        Next
        With g_objOptions.PageLayout
            s.AppendLine(String.Join("|", .Margins.MeasuringSystem, .Margins.Top, .Margins.Bottom, .Margins.Left, .Margins.Right))
            s.AppendLine(String.Join("|", .HeaderCodes.Left, .HeaderCodes.Center, .HeaderCodes.Right, .FooterCodes.Left, .FooterCodes.Center, .FooterCodes.Right))
        End With
        With g_objOptions.LineNumbers
            s.AppendLine(String.Join("|", .Required, .Reset, .ResetOn, .LineStep))
        End With
        s.AppendLine(g_objOptions.General.ExcludeFiles & "|" & g_objOptions.Printer.LineSpacing)
        Return s.ToString
    End Function

    <Fact>
    Public Sub SavedOptionsLoadBackTheSame()
        Dim ide As devenv.IDE = StartIDE()
        Dim shipped As String = Snapshot()

        g_objOptions.SaveOptions()
        ' The shipped values must come back unchanged before any edited value is tested.
        g_objOptions.LoadOptions(OptionsFile, True)
        Assert.Equal(shipped, Snapshot())

        ' The edits cover a decimal, header and footer texts, an enum, a font size, a flag, a
        ' colour string, a multi-line text and an integer, so each kind of value goes through the
        ' save.
        With g_objOptions
            .PageLayout.Margins.Top = 1.25D
            .PageLayout.HeaderCodes.Left = "{Date}"
            .PageLayout.FooterCodes.Right = "{Page Number}"
            .LineNumbers.LineStep = 5
            .LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROCEDURE
            .Fonts.Font("KEYWORD").Size = 12
            .Fonts.Font("KEYWORD").Bold = True
            .Fonts.Font("COMMENT").Foreground = "#123456"
            .General.ExcludeFiles = "bin" & vbCrLf & "obj"
            .Printer.LineSpacing = 150
        End With
        Dim changed As String = Snapshot()
        ' Without this guard, edits that never reached the options would let the later equality
        ' pass trivially.
        Assert.NotEqual(shipped, changed)
        g_objOptions.SaveOptions()
        g_objOptions.LoadOptions(OptionsFile, True)
        Assert.Equal(changed, Snapshot())
        ' In memory the excluded names are separated by CRLF, but the file stores them joined by
        ' ";".
        Assert.Equal("bin;obj", ReadOption("Options/General", "ExcludeFiles"))
        ide.DisconnectAddIn()

        ' A margin the file leaves empty takes the default of the file's own measuring system.
        ide = StartIDE(Sub(xml)
                           SetOption(xml, "Options/PageLayout/Margins", "MeasuringSystem", "cm")
                           SetOption(xml, "Options/PageLayout/Margins", "Top", "")
                       End Sub)
        ' Within a cm measuring system, the blank Top comes back as 1.
        Assert.Equal(1D, g_objOptions.PageLayout.Margins.Top)
        ide.DisconnectAddIn()
    End Sub

End Class
