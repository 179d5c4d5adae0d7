' Keeps module-level arrays that describe several alignment strings, each indexed first by string
' number, and provides routines that size them, export one string to a text file, and turn element
' end points into origin-based geometry. setupglobalarrays must run before anything indexes the
' dynamic arrays, because until then they are Nothing, and each later call discards everything
' they hold. WriteOutString only reads the horizontal and left vertical arrays of one string, and
' writes them to a file found either inside a project path or through a save dialog.
' coordsToGeometry itself assigns only its ByRef parameters, so its results reach the module
' arrays only if a caller stores them there.
Imports System.IO

Module BELMETO_Strings
#Region "String Reading"
    ''' <summary>
    ''' Fixed-size per-string arrays with upper bound 4, giving indices 0 to 4 to match
    ''' MaxNumberOfStrings; they are allocated at declaration, and setupglobalarrays neither resizes
    ''' nor clears them.
    ''' </summary>
    Public StringReadIn(4) As Short
    Public StringNames(4) As String
    Public StringLocks(4) As Short


    ''' <summary>
    ''' Defaults to 1, the neutral value for a multiplier; no routine in this module reads it or
    ''' DontApplyScaleFactor.
    ''' </summary>
    Public ScaleFactor As Double = 1
    Public DontApplyScaleFactor As Short
    ''' <summary>
    ''' The bounds that setupglobalarrays gives the string arrays.
    ''' </summary>
    Public Const MaxNumberOfStrings As Short = 4
    ''' <summary>
    ''' Upper bound of the element dimension for the horizontal, cross-fall, width, verge and offset
    ''' arrays; ReDim bounds are inclusive, so each string gets 51 slots, 0 to 50, and
    ''' WriteOutString reads from slot 1.
    ''' </summary>
    Public Const MaxNumberOfStringElements As Short = 50
    ''' <summary>
    ''' Used instead for the left and right vertical arrays, giving 101 slots per string.
    ''' </summary>
    Public Const MaxNumberOfVerticalElements As Short = 100

    Public ChainageName As String
    Public PluralChainageName As String
    Public ShortChainageName As String

    'add global string arrays here
    Public NumHoriz() As Short
    ''' <summary>
    ''' Horizontal element table: NumHoriz(s) counts the rows used for string s, and row c of these
    ''' arrays holds one element, read from c = 1 up to that count by WriteOutString. Every name in
    ''' one declaration takes the closing As type, so all seven are Double.
    ''' </summary>
    Public ChStart(,), ChOrigin(,), EastOrigin(,), NorthOrigin(,), BrgOrigin(,), radius(,), RL(,) As Double
    ''' <summary>
    ''' Left vertical table: Numvert(s) rows, each holding a chainage, level and radius, exported as
    ''' the [LEFT VERTICAL ALIGNMENT] section.
    ''' </summary>
    Public Numvert() As Short
    Public LevChs(,), Level(,), LevRadius(,) As Double
    ''' <summary>
    ''' Same layout as the left vertical table but for the right side; WriteOutString does not
    ''' export it.
    ''' </summary>
    Public NumRVert() As Short
    Public RLevChs(,), RLevel(,), RLevRadius(,) As Double
    Public NumCross() As Short
    Public CrossChs(,) As Double
    Public Cfl(,) As Single, AlternateL(,) As String, Cfr(,) As Single, AlternateR(,) As String
    Public Super(,) As Short
    Public NumWidth() As Short
    Public WidthChs(,) As Double
    Public WidthL1(,), WidthL2(,), WidthR1(,), WidthR2(,) As Single
    Public NumLverge() As Short
    Public VlChs(,) As Double
    Public VlWidth(,), VlFOVdiff(,), VlBOVdiff(,), VlSlope(,), Vldist(,) As Single
    Public VlAlternate(,) As String
    Public NumRverge() As Short
    Public VrChs(,) As Double
    Public VrWidth(,), VrFOVdiff(,), VrBOVdiff(,), VrSlope(,), Vrdist(,) As Single
    Public VrAlternate(,) As String
    Public VertAlignCh(,) As Double
    ''' <summary>
    ''' Declared As Object, so after setupglobalarrays each element holds Nothing until it is
    ''' assigned.
    ''' </summary>
    Public LVertAlignOffset(,), LEdgeOffset(,), RVertAlignOffset(,), REdgeOffset(,) As Object
    Public NumAlignChs() As Short
    Public XFallInterpollateOpt As Short
    Public lowRail() As Short
    Public LVertOffset(,), RVertOffset(,) As Object
    Public LBatterChs(,), LVergeChs(,), LCarrChs(,), RCarrChs(,), RVergeChs(,), RBatterChs(,) As Double
    ''' <summary>
    ''' Three dimensions: string, then a middle index sized 0 to 5 by setupglobalarrays, then
    ''' element.
    ''' </summary>
    Public LBatterXfall(,,) As Object
    Public RBatterXfall(,,) As Object
    Public LVergeXfall(,,) As Object
    Public RVergeXfall(,,) As Object
    Public LCarriageXfall(,,) As Object
    Public RCarriageXfall(,,) As Object
    Public LBatterWidth(,,) As Object
    Public RBatterWidth(,,) As Object
    Public LVergeWidth(,,) As Object
    Public RVergeWidth(,,) As Object
    Public LCarriageWidth(,,) As Object
    Public RCarriageWidth(,,) As Object
    Public NumLBatterChs(), NumLVergeChs(), NumLCarrChs(), NumRBatterChs(), NumRVergeChs(), NumRCarrChs() As Short
    Public LineFileForString() As String
    Public LBatResoil(,,), RBatResoil(,,), LVrgResoil(,,), RVrgResoil(,,) As Object
    Public NumCtrVergeChs() As Short
    Public CtrVergeChs(,) As Double
    Public CtrVergeXfall(,,) As Object
    Public CtrVergeWidth(,,) As Object
    Public CtrVrgResoil(,,) As Object
    Public alignmentOnlyRead() As Short
    ''' <summary>
    ''' Set to 0 for every string by setupglobalarrays.
    ''' </summary>
    Public StringFileDateTimes() As Integer
    Public StringReadFromSTG() As Short
    ''' <summary>
    ''' Allocates every dynamic per-string array with bounds taken from the constants above. ReDim
    ''' without Preserve creates new arrays filled with zero, or with Nothing for String and Object
    ''' elements, so calling this after strings are loaded wipes them. It must run before
    ''' WriteOutString, which indexes NumHoriz and the horizontal arrays directly.
    ''' </summary>
    Public Sub setupglobalarrays()
        'Increase chs to maxpoints +1
        ReDim NumHoriz(MaxNumberOfStrings), ChStart(MaxNumberOfStrings, MaxNumberOfStringElements), ChOrigin(MaxNumberOfStrings, MaxNumberOfStringElements), EastOrigin(MaxNumberOfStrings, MaxNumberOfStringElements), NorthOrigin(MaxNumberOfStrings, MaxNumberOfStringElements), BrgOrigin(MaxNumberOfStrings, MaxNumberOfStringElements), radius(MaxNumberOfStrings, MaxNumberOfStringElements), RL(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim Numvert(MaxNumberOfStrings), LevChs(MaxNumberOfStrings, MaxNumberOfVerticalElements), Level(MaxNumberOfStrings, MaxNumberOfVerticalElements), LevRadius(MaxNumberOfStrings, MaxNumberOfVerticalElements)
        ReDim NumRVert(MaxNumberOfStrings), RLevChs(MaxNumberOfStrings, MaxNumberOfVerticalElements), RLevel(MaxNumberOfStrings, MaxNumberOfVerticalElements), RLevRadius(MaxNumberOfStrings, MaxNumberOfVerticalElements)
        ReDim NumCross(MaxNumberOfStrings), CrossChs(MaxNumberOfStrings, MaxNumberOfStringElements), Cfl(MaxNumberOfStrings, MaxNumberOfStringElements), AlternateL(MaxNumberOfStrings, MaxNumberOfStringElements), Cfr(MaxNumberOfStrings, MaxNumberOfStringElements), AlternateR(MaxNumberOfStrings, MaxNumberOfStringElements), Super(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim NumWidth(MaxNumberOfStrings), WidthChs(MaxNumberOfStrings, MaxNumberOfStringElements), WidthL1(MaxNumberOfStrings, MaxNumberOfStringElements), WidthL2(MaxNumberOfStrings, MaxNumberOfStringElements), WidthR1(MaxNumberOfStrings, MaxNumberOfStringElements), WidthR2(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim NumLverge(MaxNumberOfStrings), VlChs(MaxNumberOfStrings, MaxNumberOfStringElements), VlWidth(MaxNumberOfStrings, MaxNumberOfStringElements), VlFOVdiff(MaxNumberOfStrings, MaxNumberOfStringElements), VlBOVdiff(MaxNumberOfStrings, MaxNumberOfStringElements), VlSlope(MaxNumberOfStrings, MaxNumberOfStringElements), Vldist(MaxNumberOfStrings, MaxNumberOfStringElements), VlAlternate(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim NumRverge(MaxNumberOfStrings), VrChs(MaxNumberOfStrings, MaxNumberOfStringElements), VrWidth(MaxNumberOfStrings, MaxNumberOfStringElements), VrFOVdiff(MaxNumberOfStrings, MaxNumberOfStringElements), VrBOVdiff(MaxNumberOfStrings, MaxNumberOfStringElements), VrSlope(MaxNumberOfStrings, MaxNumberOfStringElements), Vrdist(MaxNumberOfStrings, MaxNumberOfStringElements), VrAlternate(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim VertAlignCh(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim LVertAlignOffset(MaxNumberOfStrings, MaxNumberOfStringElements), LEdgeOffset(MaxNumberOfStrings, MaxNumberOfStringElements), RVertAlignOffset(MaxNumberOfStrings, MaxNumberOfStringElements), REdgeOffset(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim NumAlignChs(MaxNumberOfStrings), lowRail(MaxNumberOfStrings), LVertOffset(MaxNumberOfStrings, MaxNumberOfStringElements), RVertOffset(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim LBatterChs(MaxNumberOfStrings, MaxNumberOfStringElements), LVergeChs(MaxNumberOfStrings, MaxNumberOfStringElements), LCarrChs(MaxNumberOfStrings, MaxNumberOfStringElements), RCarrChs(MaxNumberOfStrings, MaxNumberOfStringElements), RVergeChs(MaxNumberOfStrings, MaxNumberOfStringElements), RBatterChs(MaxNumberOfStrings, MaxNumberOfStringElements)
        ' The middle bound 5 is a literal here, not a named constant, so changing it means editing
        ' each of these three-dimensional ReDim lines the same way.
        ReDim LBatterXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RBatterXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), LVergeXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RVergeXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), LCarriageXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RCarriageXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements)
        ReDim LBatterWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RBatterWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), LVergeWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RVergeWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), LCarriageWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RCarriageWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements)
        ReDim NumLBatterChs(MaxNumberOfStrings), NumLVergeChs(MaxNumberOfStrings), NumLCarrChs(MaxNumberOfStrings), NumRBatterChs(MaxNumberOfStrings), NumRVergeChs(MaxNumberOfStrings), NumRCarrChs(MaxNumberOfStrings), LineFileForString(MaxNumberOfStrings)
        ReDim LBatResoil(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RBatResoil(MaxNumberOfStrings, 5, MaxNumberOfStringElements), LVrgResoil(MaxNumberOfStrings, 5, MaxNumberOfStringElements), RVrgResoil(MaxNumberOfStrings, 5, MaxNumberOfStringElements)
        ReDim NumCtrVergeChs(MaxNumberOfStrings), CtrVergeChs(MaxNumberOfStrings, MaxNumberOfStringElements)
        ReDim CtrVergeXfall(MaxNumberOfStrings, 5, MaxNumberOfStringElements), CtrVergeWidth(MaxNumberOfStrings, 5, MaxNumberOfStringElements), CtrVrgResoil(MaxNumberOfStrings, 5, MaxNumberOfStringElements)
        ReDim alignmentOnlyRead(MaxNumberOfStrings), StringFileDateTimes(MaxNumberOfStrings)
        Dim a As Short
        For a = 0 To MaxNumberOfStrings
            StringFileDateTimes(a) = 0
        Next
        ReDim StringReadFromSTG(MaxNumberOfStrings)
    End Sub

    ''' <summary>
    ''' Writes string number stringnum as a text file with a horizontal section and, when rows
    ''' exist, a left vertical section. The destination comes from ProjectName, else from
    ''' FindPaths.GetStringPath, else from a save dialog. Because ProjectName is ByRef, the caller
    ''' gets back the folder used in the project case. Nothing is written if the user cancels the
    ''' name prompt, declines an overwrite or cancels the dialog.
    ''' </summary>
    Public Sub WriteOutString(ByVal stringnum As Integer, Optional ByVal DefaultName As String = "", Optional ByRef ProjectName As String = "")
        Dim vFileName, FileName As String, c As Integer
        Dim SaveFileDialog1 As New SaveFileDialog
        Dim writetofile As Boolean

        'new vars required
        Dim BELMETOPath As String, LineString As String
        FileName = ""
        LineString = ""
        BELMETOPath = ""
        writetofile = False

        ' A string with no horizontal elements is skipped before any prompt appears, and no file
        ' is created.
        If NumHoriz(stringnum) <= 0 Then
            Exit Sub
        End If

        ' Only the dialog path uses this preset; the project path passes DefaultName to InputBox
        ' as its default instead.
        If DefaultName <> "" Then
            SaveFileDialog1.FileName = DefaultName
        End If

        If ProjectName = "" Then
            BELMETOPath = FindPaths.GetStringPath
        Else
            BELMETOPath = ProjectName
        End If

        ' Project case: the file goes in a subfolder named after the alignment, e.g. path P and
        ' name Road1 give P\Road1\Road1.NST, and the subfolder is created when absent.
        If BELMETOPath <> "" Then
            'this bit is for valid BELMETO projects
            'BELMETOPath is as set for stdDataPath
            ProjectName = BELMETOPath
            'look for existing string files
            vFileName = InputBox("Please enter a name for the new alignment.", "Export Alignment", DefaultName)
            ' InputBox returns an empty string on Cancel, and VB treats Nothing as equal to an
            ' empty string here, so Cancel or a blank entry ends the export with nothing written.
            If vFileName <> Nothing Then
                BELMETOPath = BELMETOPath & "\" & vFileName
                If Not Directory.Exists(BELMETOPath) Then
                    Directory.CreateDirectory(BELMETOPath)
                End If
                ' Checked before the file is opened, since File.CreateText below replaces an
                ' existing file without asking.
                If File.Exists(BELMETOPath & "\" & vFileName & ".NST") Then
                    If MsgBox(vFileName & " already exists. Do you want to overwrite the existing file?", MsgBoxStyle.YesNo, "Export Alignment") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                FileName = BELMETOPath & "\" & vFileName & ".NST"
                writetofile = True
            End If

        Else
            'just copy the normal SaveAs Dialog
            SaveFileDialog1.Filter = "BELMETO Alignment Files(*.nst)|*.NST|All Files (*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                writetofile = True
                FileName = SaveFileDialog1.FileName
            End If
        End If

        If writetofile Then
            'Now Create file
            Using sw As StreamWriter = File.CreateText(FileName)
                sw.WriteLine("FORMAT - BELMETO NEW STRING FILE VERSION 1.0")
                sw.WriteLine(" ")
                sw.WriteLine("[HORIZONTAL ALIGNMENT]")
                ' The semicolon line lists the column order of the comma-separated rows that
                ' follow.
                sw.WriteLine(";CH START     CH ORIGIN     EASTING       NORTHING      BEARING       RADIUS        RL")
                For c = 1 To NumHoriz(stringnum)
                    ' InvariantCulture keeps the period as decimal separator whatever the regional
                    ' settings, so the commas between the seven values stay unambiguous.
                    LineString = String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5},{6}", ChStart(stringnum, c), ChOrigin(stringnum, c), EastOrigin(stringnum, c), NorthOrigin(stringnum, c), BrgOrigin(stringnum, c), radius(stringnum, c), RL(stringnum, c))
                    sw.WriteLine(LineString)
                Next
                'write out Vertical Alignment Data
                If Numvert(stringnum) > 0 Then
                    sw.WriteLine("[LEFT VERTICAL ALIGNMENT]")
                    ' In each row the first separator is " , " with spaces, while the others, like
                    ' those in the horizontal rows, are bare commas.
                    For c = 1 To Numvert(stringnum)
                        'LevChs, Level, LevRadius
                        sw.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0} , {1},{2}", LevChs(stringnum, c), Level(stringnum, c), LevRadius(stringnum, c)))
                    Next
                End If

                sw.Close()
            End Using
        End If
    End Sub


    ''' <summary>
    ''' Turns one element, given by start point (X1, Y1), end point (X2, Y2), start chainage and
    ''' radii, into origin form: origin chainage, easting, northing and bearing, plus a radius and,
    ''' for transitions, rl. eleType 0 is a straight, 1 a constant-radius curve and 2 a transition;
    ''' any other value leaves every output unchanged. The ByRef names match module arrays, but they
    ''' are parameters, so only the caller's variables change.
    ''' </summary>
    Public Sub coordsToGeometry( _
        ByVal eleType As Integer, _
        ByVal X1 As Double, _
        ByVal Y1 As Double, _
        ByVal X2 As Double, _
        ByVal Y2 As Double, _
        ByVal StartCh As Double, _
        ByVal startRadius As Double, _
        ByVal nextRadius As Double, _
        ByVal Length As Double, _
        ByRef ChOrigin As Double, _
        ByRef eastOrigin As Double, _
        ByRef northOrigin As Double, _
        ByRef BrgOrigin As Double, _
        ByRef radius As Double, _
        ByRef rl As Double _
        )

        Dim startCentreAngle As Double
        Dim startCentreChanged As Double, nextCentreChanged As Double
        Dim offsetNorth As Double, alongEast As Double, offsetWest As Double, alongNorth As Double, chordAngle As Double
        Dim chordLength As Double, chordBearing As Double

' Target of the GoTo in the transition case, which re-enters the Select with eleType changed to 0
' or 1.
Start:

        Select Case eleType
            ' The origin is the start point, and RPC2 supplies the bearing and distance between
            ' the two points, which the cases below use as chord bearing and chord length.
            Case 0  'straight
                ChOrigin = StartCh
                radius = 0
                rl = 0
                ' Length is ByVal, so any length obtained here stays local; a straight stores
                ' radius and rl as 0.
                RPC2(X1, Y1, X2, Y2, BrgOrigin, Length)
                eastOrigin = X1
                northOrigin = Y1
            Case 1  'curve of constant radius
                ChOrigin = StartCh
                radius = startRadius
                rl = 0
                RPC2(X1, Y1, X2, Y2, chordBearing, chordLength)
                ' A chord longer than the diameter has no arc through both points, because Asin
                ' would receive a value above 1, so the element falls back to a straight with
                ' radius 0.
                If chordLength > Math.Abs(2 * startRadius) Then
                    BrgOrigin = chordBearing
                    Length = chordLength
                    radius = 0
                Else
                    ' Half the central angle from the chord: e.g. chord 10 and radius 100 give
                    ' Asin(0.05) ≈ 0.05002, so the start tangent is turned 0.05002 from the chord
                    ' and the arc length is 2 × 0.05002 × 100 ≈ 10.004. A negative radius gives a
                    ' negative angle and turns the tangent the other way.
                    startCentreAngle = Math.Asin(chordLength / (2 * startRadius))
                    BrgOrigin = chordBearing - startCentreAngle
                    Length = 2 * startCentreAngle * startRadius
                End If
                eastOrigin = X1
                northOrigin = Y1
            Case 2  'transition
                ' Radii smaller than 0.0001 in size are treated as infinite and replaced by 1E+20,
                ' so a straight end enters the formulas below without a division by zero.
                If Math.Abs(nextRadius) < 0.0001 Then
                    nextRadius = 1.0E+20
                End If
                If Math.Abs(startRadius) < 0.0001 Then
                    startRadius = 1.0E+20
                End If
                ' if radii the samme just call it curve!! (a straight when both are zero)
                If FNEquals(nextRadius, startRadius) Then
                    ' Equal end radii make no transition: above 1E+8 both were infinite and the
                    ' element becomes a straight, otherwise a curve, and control restarts at
                    ' Start.
                    eleType = If(Math.Abs(startRadius) > 100000000, 0, 1)
                    GoTo Start
                End If
                'if the segment has zero length then just return an element with zero length.
                If FNEquals(Length, 0) Then
                    radius = 0
                    rl = 0
                    BrgOrigin = 0
                    eastOrigin = X1
                    northOrigin = Y1
                    ChOrigin = StartCh
                    Exit Sub
                End If

                'First work out change of centre
                startCentreChanged = (-Length * startRadius) / (startRadius - nextRadius)
                nextCentreChanged = startCentreChanged + Length  ' This can be negative

                If startCentreChanged <> 0 Then
                    rl = Math.Abs(startCentreChanged * nextRadius)
                Else
                    rl = Math.Abs(nextCentreChanged * startRadius)
                End If

                'Work out X&Y for shift/offset between original start and new start
                Dim t4 As Double, t3 As Double, t2 As Double

                ' t4 is a four-term series in startCentreChanged over nextRadius, and t3 the same
                ' series in nextCentreChanged over startRadius; a 1E+20 radius drives its series
                ' to about 0. For the first example, t4 ≈ 3.3333 - 0.0024 ≈ 3.331 and t3 = 0.
                t4 = startCentreChanged * startCentreChanged / (6 * nextRadius) - startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged / (336 * nextRadius * nextRadius * nextRadius) + startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged / (42240 * nextRadius * nextRadius * nextRadius * nextRadius * nextRadius) - startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged * startCentreChanged / (9676800 * nextRadius * nextRadius * nextRadius * nextRadius * nextRadius * nextRadius * nextRadius)
                t3 = nextCentreChanged * nextCentreChanged / (6 * startRadius) - nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged / (336 * startRadius * startRadius * startRadius) + nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged / (42240 * startRadius * startRadius * startRadius * startRadius * startRadius) - nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged * nextCentreChanged / (9676800 * startRadius * startRadius * startRadius * startRadius * startRadius * startRadius * startRadius)
                t2 = t4 - t3
                RPC2(X1, Y1, X2, Y2, chordBearing, chordLength)
                ' The difference over the chord length gives the angle between chord and origin
                ' bearing; BrgOrigin is in radians, since Math.Sin and Math.Cos consume it below.
                chordAngle = Math.Asin(t2 / chordLength)
                BrgOrigin = chordBearing - chordAngle

                ' t2 and t3 are reused as the along and across distances for startCentreChanged on
                ' nextRadius; e.g. -100 on 500 gives t2 ≈ -100 + 0.1 = -99.9 and t3 ≈ 3.331.
                t2 = startCentreChanged - Math.Pow(startCentreChanged, 3) / (40 * Math.Pow(nextRadius, 2)) + Math.Pow(startCentreChanged, 5) / (3456 * Math.Pow(nextRadius, 4)) - Math.Pow(startCentreChanged, 7) / (599040 * Math.Pow(nextRadius, 6))
                t3 = Math.Pow(startCentreChanged, 2) / (6 * nextRadius) - Math.Pow(startCentreChanged, 4) / (336 * Math.Pow(nextRadius, 3)) + Math.Pow(startCentreChanged, 6) / (42240 * Math.Pow(nextRadius, 5)) - Math.Pow(startCentreChanged, 8) / (9676800 * Math.Pow(nextRadius, 7))

                ' The east and north parts of the along-tangent distance t2 and of the offset t3.
                alongEast = Math.Sin(BrgOrigin) * t2
                alongNorth = Math.Cos(BrgOrigin) * t2
                offsetWest = Math.Cos(BrgOrigin) * t3
                offsetNorth = Math.Sin(BrgOrigin) * t3

                ' The origin is placed relative to the end point X2, Y2: along the origin bearing
                ' by t2 and sideways by t3, so with t2 ≈ -99.9 it lies about 99.9 back from the
                ' end.
                eastOrigin = X2 + alongEast - offsetWest
                northOrigin = Y2 + alongNorth + offsetNorth

                ' The stored radius is the start radius, and an infinite one of 1E+20 is stored as
                ' 0, the same convention used for straights.
                radius = startRadius

                If Math.Abs(radius) > 100000000 Then radius = 0
                ' This equals StartCh + nextCentreChanged, so the two earlier examples give
                ' StartCh and StartCh + 100.
                ChOrigin = StartCh + startCentreChanged + Length
            Case Else
        End Select
    End Sub

#End Region


#Region "SO Section Pick"

    ''' <summary>
    ''' Private to this module, so these section-pick arrays and counts can only be changed from
    ''' inside it; each array stays Nothing until it is ReDim'd.
    ''' </summary>
    Private secCoordX() As Double, secCoordY() As Double
    Private numSex As Short
    Private SOsecCoordX() As Double, SOsecCoordY() As Double
    Private numSOSex As Short
    Private SOLongSecX() As Double
    Private SOLongSecY() As Double, SOLongSecZ() As Double, SONumLongSecPts As Integer
    Private SecColour, SOSecColour As Integer
    Private SightX() As Double, SightY() As Double, NumberOfSightPts As Integer
    Private sectionMode As Single

    Private AbsMinX As Double, AbsMinY As Double, AbsMaxX As Double, AbsMaxY As Double
    Private SecDips() As Double
    Private CurMinX As Double, CurMaxX As Double, CurMinY As Double, CurMaxY As Double
    Private Zooming As Boolean
    Private secStartX As Double, secStartY As Double
    Private secEndX As Double, secEndY As Double
    ''' <summary>
    ''' Public Short codes 0, 1 and 2, each distinct, so a stored mode value can be compared against
    ''' them.
    ''' </summary>
    Public Const NO_SCALE_FAC As Short = 0
    Public Const OBS_SCALE_FAC As Short = 1
    Public Const STRING_SCALE_FAC As Short = 2

    ''' <summary>
    ''' Has no initializer, so it starts at 0, unlike ScaleFactor, which starts at 1.
    ''' </summary>
    Public StringScaleFactor As Double
#End Region

End Module
