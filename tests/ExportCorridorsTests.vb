''' <summary>
''' Runs the corridor export command end to end through the harness. Each test opens a drawing given
''' by its lines, runs the command, and answers its dialogs in order: the job pick, the line
''' selector, then the save box. The assertions cover the ground plot file written into the job's
''' coordinate folder, dot decimals under a comma culture, the selector's bulk buttons, how the
''' coordinate folder is chosen, and the messages shown when nothing is written.
''' </summary>
Public Class ExportCorridorsTests

    <Fact>
    Public Sub WritesTheCheckedStringsPointsIntoTheJobsCoordinateFolder()
        Dim work = Fresh()
        Directory.CreateDirectory(Path.Combine(work, "Job A", "Survey"))
        ' The job's own ini names Survey under DEF COORD, so the export lands in Job A/Survey.
        File.WriteAllLines(Path.Combine(work, "Job A", "Job A.ini"), {"[FOLDERS]", "DEF COORD=Survey"})
        ' Pick("OK", 0) below chooses this first and only job.
        WriteIni("[JOBS]", "Job A=" & work & "/Job A")

        RunCommand("CORRIDOR Corridor 1" & vbLf & "BASELINE" & vbLf & "FEATURELINES" & vbLf &
                   "FEATURELINE EOP Left" & vbLf & "POINT 1000 2003.5 50.07" & vbLf & "POINT 1050 2003.5 51.07 BREAK" & vbLf &
                   "POINT 1060 2003.5 51.27" & vbLf & "FEATURELINE Crown" & vbLf & "POINT 1000 2000 50.1" & vbLf & "POINT 1050 2000 51.1",
                   "BELMETOExportCorridors",
                   Pick("OK", 0),
                   Sub(f)
                       Dim lines = CType(f, LineSelector).linesList
                       ' The selector lists feature line names upper-cased with spaces turned to
                       ' underscores, while the file keeps the drawing's case, as in EOP_Left.
                       Assert.Equal({"EOP_LEFT", "CROWN"}, lines.CheckedItems.Cast(Of String)())
                       ' Unchecking CROWN at index 1 leaves only EOP Left's three points in the
                       ' file.
                       lines.SetItemChecked(1, False)
                       Press(f, "OK")
                   End Sub,
                   Pick("OK", 0),
                   Type("ground.gpf", "Save"))

        ' Points are numbered from 1. The first point and the one after a BREAK carry /ST: point 2
        ' has BREAK and no suffix, and point 3 starts a new string.
        Assert.Equal({";BELMETO GROUND PLOT FILE VERSION 2", "1,""EOP_Left/ST"",1000,2003.5,50.07,",
                      "2,""EOP_Left"",1050,2003.5,51.07,", "3,""EOP_Left/ST"",1060,2003.5,51.27,"},
                     File.ReadAllLines(Path.Combine(work, "Job A", "Survey", "ground.gpf")))
    End Sub

    <Fact>
    Public Sub WritesDecimalPointsUnderACommaCulture()
        Dim work = Fresh()
        ' Under de-DE, 1000.5 must still be written with a dot, or the comma-separated row would
        ' gain extra fields.
        InCommaCulture(Sub() RunCommand("CORRIDOR C" & vbLf & "BASELINE" & vbLf & "FEATURELINES" & vbLf & "FEATURELINE Crown" & vbLf & "POINT 1000.5 2000.25 50.1",
                                        "BELMETOExportCorridors", Pick("OK", 0), Sub(f) Press(f, "OK"), Type(Path.Combine(work, "g.gpf"), "Save")))
        Assert.Equal({";BELMETO GROUND PLOT FILE VERSION 2", "1,""Crown/ST"",1000.5,2000.25,50.1,"}, File.ReadAllLines(Path.Combine(work, "g.gpf")))
    End Sub

    <Fact>
    Public Sub AllNoneAndInvertSetEveryLineBox()
        Using selector As New LineSelector
            selector.linesList.Items.AddRange({"A", "B", "C"})
            ' With only B checked, Invert gives A and C, which makes a wrong bulk action show up.
            selector.linesList.SetItemChecked(1, True)
            Dim checkedAfter = Function(f As Form, button As String)
                                   Press(f, button)
                                   Return selector.linesList.CheckedIndices.Cast(Of Integer)()
                               End Function
            Answer(Sub() selector.ShowDialog(),
                   Sub(f)
                       Assert.Equal({0, 2}, checkedAfter(f, "Invert"))
                       Assert.Equal({0, 1, 2}, checkedAfter(f, "All"))
                       Assert.Empty(checkedAfter(f, "None"))
                       Press(f, "Cancel")
                   End Sub)
            ' Cancel leaves OK False.
            Assert.False(selector.OK)
        End Using
    End Sub

    <Fact>
    Public Sub CoordinateFolderIsDefCoordElseTheFirstGuessedFolderElseTheJob()
        Dim work = Fresh()
        For Each folder In {"Def/Survey", "Def/Models", "Guess1/Models", "Guess1/Coord", "Guess2/Processed Surveys", "Guess2/Models", "Bare/Coord"}
            Directory.CreateDirectory(Path.Combine(work, folder))
        Next
        ' This key is matched regardless of case and needs no [FOLDERS] header.
        File.WriteAllLines(Path.Combine(work, "Def", "Def.ini"), {"Def Coord=Survey"})
        ' DEF COORD names a folder that does not exist, so the guessed folders decide: Models wins
        ' over Coord.
        File.WriteAllLines(Path.Combine(work, "Guess1", "Guess1.ini"), {"DEF COORD=Missing"})
        ' With no DEF COORD, Processed Surveys wins over Models. Bare has only Coord, which is not
        ' guessed, so the job folder itself is used.
        File.WriteAllLines(Path.Combine(work, "Guess2", "Guess2.ini"), {"[FOLDERS]"})
        WriteIni("[JOBS]", "Def=" & work & "/Def", "Guess1=" & work & "/Guess1", "Guess2=" & work & "/Guess2", "Bare=" & work & "/Bare")

        For Each expected In {"Def/Survey", "Guess1/Models", "Guess2/Processed Surveys", "Bare"}
            Dim found = ""
            ' The job index comes from the expected path's first part, for example
            ' Guess2/Processed Surveys gives Guess2, which is index 2.
            Answer(Sub() found = GetCoordDirectory(), Pick("OK", Array.IndexOf({"Def", "Guess1", "Guess2", "Bare"}, expected.Split("/"c)(0))))
            Assert.Equal(work & "/" & expected, found.Replace("\", "/"))
        Next
    End Sub

    <Fact>
    Public Sub SaysWhyNothingIsWritten()
        Fresh()
        ' A drawing with only an alignment gets the message without any job pick.
        RunCommand("ALIGNMENT Road", "BELMETOExportCorridors", Says("No corridors found in the current drawing"))
        RunCommand("CORRIDOR Empty" & vbLf & "BASELINE" & vbLf & "FEATURELINES" & vbLf & "FEATURELINE Crown",
                   "BELMETOExportCorridors", Pick("OK", 0), Says("No feature lines were found in the corridors in this drawing."))
    End Sub

End Class
