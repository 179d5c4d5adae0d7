Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports LorleNo.LorleNo

Public Class ExportAlignmentsTests

    ''' <summary>
    ''' A quarter circle of radius 100 is 100 × π / 2 ≈ 157.0796327 long, so Road 1's arc, starting
    ''' at station 100, ends at this station.
    ''' </summary>
    Private Const QuarterArc = 257.0796327

    <Fact>
    Public Sub WritesEachPickedAlignmentIntoTheCurrentJob()
        Dim work = Fresh()
        Directory.CreateDirectory(Path.Combine(work, "Job B", "Alignment Strings"))
        ' The assertions expect both files in Job B's Alignment Strings folder, made beforehand,
        ' though Job B is named only by the CONTRACT entry under [WHEN LAST SEEN] and its dialog
        ' is answered with a bare OK.
        WriteIni("[JOBS]", "Job A=" & work & "/Job A", "Job B=" & work & "/Job B", "[WHEN LAST SEEN]", "CONTRACT=Job B")

        ' The arc entity comes before the line in the drawing, yet the rows come out by station:
        ' the line from 0 to 100 heading north, then the arc turning counter-clockwise from (0,
        ' 100) to (-100, 200), hence its radius -100 and bearing 2π rather than 0.
        RunCommand("ALIGNMENT Road 1" & vbLf & "ENTITY" & vbLf & "ARC 100 257.0796327 0 100 -100 200 100 CCW" & vbLf &
                   "ENTITY" & vbLf & "LINE 0 100 0 0 0 100" & vbLf &
                   "PROFILE Design" & vbLf & "TANGENT 0 10 100 11" & vbLf & "TANGENT 100 11 257.0796327 9.4292" & vbLf &
                   "ALIGNMENT Road 2" & vbLf & "ENTITY" & vbLf & "LINE 0 50 0 0 50 0",
                   "BELMETOExportAlignments",
                   Pick("OK", 0, 1), Pick("OK", 0), Sub(f) Press(f, "OK"), Type("Road1", "OK"), Type("Road2", "OK"))

        ' Rows begin at index 4; index 3 is not checked. The closing row repeats the end station
        ' at the end point with bearing π/2 and zero radius, as in the other tests.
        Dim lines = File.ReadAllLines(Path.Combine(work, "Job B", "Alignment Strings", "Road1", "Road1.NST"))
        Assert.Equal({"FORMAT - BELMETO NEW STRING FILE VERSION 1.0", " ", "[HORIZONTAL ALIGNMENT]"}, lines.Take(3))
        AssertRow(lines(4), 0, 0, 0, 0, 0, 0, 0)
        AssertRow(lines(5), 100, 100, 0, 100, 2 * Math.PI, -100, 0)
        AssertRow(lines(6), QuarterArc, QuarterArc, -100, 200, Math.PI / 2, 0, 0)
        Assert.Equal("[LEFT VERTICAL ALIGNMENT]", lines(7))
        AssertRow(lines(8), 0, 10, 0)
        AssertRow(lines(9), 100, 11, 0)
        AssertRow(lines(10), QuarterArc, 9.4292, 0)
        ' Four header lines, three horizontal rows, the vertical header and three vertical rows
        ' make 11 lines.
        Assert.Equal(11, lines.Length)
        lines = File.ReadAllLines(Path.Combine(work, "Job B", "Alignment Strings", "Road2", "Road2.NST"))
        AssertRow(lines(5), 50, 50, 50, 0, Math.PI / 2, 0, 0)
        ' Road 2 has no profile, so its file stops after the horizontal rows: four header lines
        ' and two rows.
        Assert.Equal(6, lines.Length)
    End Sub

    <Fact>
    Public Sub WritesDecimalPointsUnderACommaCulture()
        Dim work = Fresh()
        ' The drawing's 2.5 and 10.5 must come back unchanged from the file written under a comma
        ' decimal culture; the straight from (0, 0) to (1.5, 2) has bearing atan(1.5 / 2) =
        ' atan(0.75).
        InCommaCulture(Sub() RunCommand("ALIGNMENT R" & vbLf & "ENTITY" & vbLf & "LINE 0 2.5 0 0 1.5 2" & vbLf & "PROFILE P" & vbLf & "TANGENT 0 10.5 2.5 11",
                                        "BELMETOExportAlignments", Pick("OK", 0), Pick("OK", 0), Type(Path.Combine(work, "r.nst"), "Save")))
        Dim lines = File.ReadAllLines(Path.Combine(work, "r.nst"))
        AssertRow(lines(4), 0, 0, 0, 0, Math.Atan(0.75), 0, 0)
        AssertRow(lines(5), 2.5, 2.5, 1.5, 2, Math.PI / 2, 0, 0)
        AssertRow(lines(7), 0, 10.5, 0)
        AssertRow(lines(8), 2.5, 11, 0)
    End Sub

    <Fact>
    Public Sub WritesAnAlignmentOfMoreThanAHundredElements()
        Dim work = Fresh()
        ' 120 straights of 10 heading north give stations 0 to 1200; with the closing row that is
        ' 121 rows after four header lines, and with no profile there is no vertical section.
        RunCommand("ALIGNMENT Long" & vbLf & "ENTITY" & String.Concat(Enumerable.Range(0, 120).Select(Function(i) $"{vbLf}LINE {i * 10} {i * 10 + 10} 0 {i * 10} 0 {i * 10 + 10}")),
                   "BELMETOExportAlignments", Pick("OK", 0), Type(Path.Combine(work, "long.nst"), "Save"))
        Dim lines = File.ReadAllLines(Path.Combine(work, "long.nst"))
        Assert.Equal(4 + 121, lines.Length)
        ' Row 4 + 119 holds the last straight, starting at 1190 with bearing 0 (north); row 124 is
        ' the closing row at 1200.
        AssertRow(lines(123), 1190, 1190, 0, 1190, 0, 0, 0)
        AssertRow(lines(124), 1200, 1200, 0, 1200, Math.PI / 2, 0, 0)
    End Sub

    <Fact>
    Public Sub StringPathIsThePickedJobsAlignmentStringsFolderOrElseTheJobFolder()
        Dim work = Fresh()
        Directory.CreateDirectory(Path.Combine(work, "A"))
        Directory.CreateDirectory(Path.Combine(work, "B", "Alignment Strings"))
        ' The entry with no name and the one with no folder are left out of the list, and B is
        ' preselected from the Contract entry; section and key differ in case from the first test
        ' and are still read.
        WriteIni("[Jobs]", "A=" & work & "/A", "=" & work & "/Nameless", "Empty=", "B=" & work & "/B", "Gone=" & work & "/Gone",
                 "[WHEN LAST SEEN]", "Contract=B")
        Dim found = ""
        Answer(Sub() found = GetStringPath(),
               Sub(f)
                   Dim list = Find(Of ListBox)(f).Single()
                   Assert.Equal({"A", "B", "Gone"}, list.Items.Cast(Of String)())
                   Assert.Equal(1, list.SelectedIndex)
                   Press(f, "OK")
               End Sub)
        ' B has an Alignment Strings folder, so that folder is returned; its separators can differ
        ' from the INI's, hence the replace before comparing.
        Assert.Equal(work & "/B/Alignment Strings", found.Replace("\", "/"))
        Answer(Sub() found = GetStringPath(), Pick("OK", 0))
        ' A has no Alignment Strings folder, so the job folder itself comes back as the INI wrote
        ' it.
        Assert.Equal(work & "/A", found)
        Answer(Sub() found = GetStringPath(), Pick("OK", 2))
        ' Gone's folder was never made, so the result is empty.
        Assert.Equal("", found)
    End Sub

    <Fact>
    Public Sub CoordsToGeometryGivesEachElementInOriginForm()
        ' Each call passes an element type (0 straight, 1 arc, 2 spiral), its start and end
        ' points, its start station, then the arc radius, the spiral radius and the spiral length;
        ' the outputs follow in the order asserted.
        Dim chOrigin, east, north, bearing, radius, rl As Double
        ' A straight keeps its start, with the bearing to its end.
        coordsToGeometry(0, 0, 0, 3, 4, 10, 0, 0, 0, chOrigin, east, north, bearing, radius, rl)
        AssertNumbers({10, 0, 0, Math.Atan(0.75), 0, 0}, {chOrigin, east, north, bearing, radius, rl})
        ' A clockwise quarter circle of radius 100 starts heading north; counter-clockwise, the radius is negative.
        coordsToGeometry(1, 0, 100, 100, 200, 100, 100, 0, 0, chOrigin, east, north, bearing, radius, rl)
        AssertNumbers({100, 0, 100, 0, 100, 0}, {chOrigin, east, north, bearing, radius, rl})
        coordsToGeometry(1, 0, 100, -100, 200, 100, -100, 0, 0, chOrigin, east, north, bearing, radius, rl)
        ' Counter-clockwise, the same northward start is expected as 2π rather than 0.
        AssertNumbers({100, 0, 100, 2 * Math.PI, -100, 0}, {chOrigin, east, north, bearing, radius, rl})
        ' A chord longer than the diameter is written as a straight along the chord.
        coordsToGeometry(1, 0, 0, 30, 0, 5, 10, 0, 0, chOrigin, east, north, bearing, radius, rl)
        AssertNumbers({5, 0, 0, Math.PI / 2, 0, 0}, {chOrigin, east, north, bearing, radius, rl})
        ' A transition from a straight into radius 200 over 40 has its origin at its start, heading east.
        coordsToGeometry(2, 1100, 2000, 1139.960018514329, 1998.667618745471, 100, 0, 200, 40, chOrigin, east, north, bearing, radius, rl)
        AssertNumbers({100, 1100, 2000, Math.PI / 2, 0, 8000}, {chOrigin, east, north, bearing, radius, rl})
        ' A transition of no length is written as a zero element at its start.
        coordsToGeometry(2, 7, 8, 7, 8, 50, 0, 200, 0, chOrigin, east, north, bearing, radius, rl)
        AssertNumbers({50, 7, 8, 0, 0, 0}, {chOrigin, east, north, bearing, radius, rl})
    End Sub

    <Fact>
    Public Sub RPC2GivesBearingsClockwiseFromNorthInEachQuadrant()
        Dim bearing, dist As Double
        ' Each case is (east offset, north offset, bearing): bearings run clockwise from north
        ' within 0 to 2π, so due west is 3π/2 and north-west 7π/4.
        For Each c In {({1.0, 1.0, Math.PI / 4}), ({1.0, -1.0, 3 * Math.PI / 4}), ({-1.0, -1.0, 5 * Math.PI / 4}),
                       ({-1.0, 1.0, 7 * Math.PI / 4}), ({2.0, 0.0, Math.PI / 2}), ({-2.0, 0.0, 3 * Math.PI / 2})}
            RPC2(10, 20, 10 + c(0), 20 + c(1), bearing, dist)
            Assert.Equal(c(2), bearing, 9)
            Assert.Equal(Math.Sqrt(c(0) ^ 2 + c(1) ^ 2), dist, 9)
        Next
    End Sub

    <Fact>
    Public Sub SortByStationMovesEveryRowInStep()
        ' Index 0 of every array lies outside the sorted range 1 to 5 and stays put; ch is 5 × 6
        ' but only its row 0, the stations, is filled.
        Dim types = {0, 2, 1, 0, 1, 2}
        Dim ch(4, 5) As Double
        Dim stations = {0, 300, 100, 200, 0, 50}
        For i = 1 To 5
            ch(0, i) = stations(i)
        Next
        ' Each array's values at 1 to 5 rise with the station at the same index, e.g. station 300
        ' pairs with 3, -3, 30 and 3, so any array left out of step with the stations breaks the
        ' order asserted below.
        Dim e = {0.0, 3, 1, 2, 0, 0.5}, n = {0.0, -3, -1, -2, 0, -0.5}, rad = {0.0, 30, 10, 20, 0, 5}, len = {0.0, 3, 1, 2, 0, 0.5}
        ' Reached by reflection as a non-public instance method under this exact name, so renaming
        ' it or changing its parameters fails only when the test runs.
        GetType(BELMETO_Main).GetMethod("QSortAlignment", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(New BELMETO_Main, {types, ch, e, n, rad, len, 1L, 5L})
        Assert.Equal({0.0, 50, 100, 200, 300}, Enumerable.Range(1, 5).Select(Function(i) ch(0, i)))
        Assert.Equal({0.0, 0.5, 1, 2, 3}, e.Skip(1))
        Assert.Equal({0.0, -0.5, -1, -2, -3}, n.Skip(1))
        Assert.Equal({0.0, 5, 10, 20, 30}, rad.Skip(1))
        Assert.Equal({0.0, 0.5, 1, 2, 3}, len.Skip(1))
        ' Types follow their stations: 0 gets 1, 50 gets 2, 100 gets 1, 200 gets 0 and 300 gets 2.
        Assert.Equal({1, 2, 1, 0, 2}, types.Skip(1))
    End Sub

    <Fact>
    Public Sub RowsComeFromTheSubEntitiesAndProfileEntitiesInStationOrder()
        ' Entities are out of station order: the spiral and arc share the first entity, the line
        ' from 0 to 100 is in the second, and the profile lists its parabola at 300 before the
        ' tangent and circular curve.
        Open(String.Join(vbLf, {"ALIGNMENT A", "ENTITY", "SPIRAL 100 140 1100 2000 1139.960018514329 1998.667618745471 Infinity 40",
                                "ARC 140 200 1139.960018514329 1998.667618745471 1197.8770036472365 1983.878984490304 200 CW",
                                "ENTITY", "LINE 0 100 1000 2000 1100 2000", "PROFILE P",
                                "PARABOLA 300 11 100 -0.01 0.02", "TANGENT 0 10 120 11.2", "CIRCULAR 150 11.5 60 3000 0.01 -0.01"}))
        Dim alg As Alignment = CivilApplication.ActiveDocument.GetAlignmentIds()(0).GetObject(OpenMode.ForRead)
        Dim prof = alg.GetProfileIds()(0).GetObject(OpenMode.ForRead)
        ' Also found by reflection under this exact name; its results are read back from ChStart,
        ' Level and the other arrays at first index 0.
        GetType(BELMETO_Main).GetMethod("createBELMETOAlignemnt", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(New BELMETO_Main, {alg, prof, True})

        ' A spiral leaving a straight has an infinite in-radius, written as 0: its origin is its start.
        Assert.Equal(4, NumHoriz(0))
        AssertNumbers({0, 100, 140, 200}, Enumerable.Range(1, 4).Select(Function(i) ChStart(0, i)))
        AssertNumbers({100, 1100, 2000, Math.PI / 2, 0, 8000}, {ChOrigin(0, 2), EastOrigin(0, 2), NorthOrigin(0, 2), BrgOrigin(0, 2), radius(0, 2), RL(0, 2)})
        ' Five vertical rows: the tangent at 0, the circular curve's ends at 150 ∓ 60 / 2 = 120
        ' and 180, the parabola's start at 300 and its end at 400.
        Assert.Equal(5, Numvert(0))
        ' The circular curve's ends lie half its length either side of the PVI, along its grades; its
        ' start row has its radius, negative for a crest.
        Dim tangentLength = 3000 * Math.Tan(0.01)
        ' The parabola's start row holds length over grade change, 100 / (0.02 - (-0.01)) ≈
        ' 3333.33; its end at 400 lies at 11 - 0.01 × 100 + 0.03 × 100² / 200 = 11.5.
        Dim rows = {({0.0, 10, 0}), ({120, 11.5 - Math.Sin(0.01) * tangentLength, -3000}),
                    ({180, 11.5 - Math.Sin(0.01) * tangentLength, 0}), ({300, 11, 100 / 0.03}), ({400, 11.5, 0})}
        For i = 1 To 5
            AssertNumbers(rows(i - 1), {LevChs(0, i), Level(0, i), LevRadius(0, i)})
        Next
    End Sub

End Class
