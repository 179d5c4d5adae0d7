' Defines AutoCAD Civil 3D commands that let the user pick corridors or alignments from a list
' dialog and export their geometry. Corridor export gathers the points of each feature line on the
' chosen corridors' main baselines into parallel 1-based coordinate and code arrays and hands them
' to WriteOutGPF. Alignment export asks for one profile for each chosen alignment.
' createBELMETOAlignemnt then fills row 0 of shared arrays such as ChStart, EastOrigin and LevChs
' with sorted horizontal elements and, when a profile was picked, vertical points, before
' WriteOutString is called for row 0. Both commands read objects through a transaction that is
' disposed and never committed, and both test the dialog's OK flag after ShowDialog returns.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.Geometry


Namespace LorleNo

''' <summary>
''' Declares no fields of its own. Data moves between the helpers through arguments or through the
''' shared arrays at string row 0.
''' </summary>
Public Class BELMETO_Main

    ''' <summary>
    ''' Lists every corridor, exports the feature line points of the selected ones, and shows a
    ''' message when there are no corridors, no feature lines, or an error.
    ''' </summary>
    <CommandMethod("BELMETOExportCorridors")> _
    Public Sub ExportCorridors()
        Dim i As Integer
        Dim cIds As ObjectIdCollection
        Dim corrArr() As Corridor
        Dim Corr As Corridor = Nothing
        Dim cd As CivilDocument
        Dim dlg As New AlignmentDlg
        Dim fc As FeatureLineCollection
        Dim fcMap As FeatureLineCollectionMap
        Dim fcPts As FeatureLinePointCollection
        Dim orient As String
        Dim objId As ObjectId
        Dim corridorsFound As Boolean = False
        Dim tr As Transaction


        Try
            'Get the civil Application        
            cd = CivilApplication.ActiveDocument
            Dim corrColl As CorridorCollection = cd.CorridorCollection
            Dim geoCount As Long
            Dim k As Long
            If corrColl.Count > 0 Then
                tr = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
                ' The cleanup after this Try resets and disposes the dialog, and disposes the
                ' transaction, only when this is set, that is when corridors existed and the dialog
                ' was filled.
                corridorsFound = True
                ' ReDim to Count gives Count + 1 slots. Filling from index 0 in collection order
                ' keeps list position i and corrArr(i) pointing at the same corridor, which the
                ' selection loop below relies on.
                ReDim corrArr(corrColl.Count)
                For Each objId In corrColl
                    ' ObjectId.GetObject opens through the top transaction, which is the one
                    ' started above, so the corridors stay readable until the cleanup disposes it.
                    corrArr(i) = objId.GetObject(OpenMode.ForRead)
                    dlg.stringList.Items.Add(objId.ToString & " : " & corrArr(i).Name)
                    i += 1
                Next
                dlg.Text = "Corridors"
                dlg.Label1.Text = "Select the corridors you wish to export from the list below:"
                dlg.ShowDialog()
                ' Exit Try goes straight to the cleanup block with corridorsFound already set, so
                ' a cancelled dialog is still disposed.
                If dlg.OK = False Then Exit Try
                dlg.Cursor = Cursors.WaitCursor
                ' The starting size does not matter. Each ReDim Preserve below resizes the arrays
                ' to exactly the rows filled so far. Rows are 1-based, and index 0 is never
                ' written.
                Dim xArr(1000) As Double
                Dim yArr(1000) As Double
                Dim zArr(1000) As Double
                Dim fArr(1000) As String
                Dim geoLine As Long
                For j = 0 To dlg.stringList.SelectedIndices.Count - 1
                    i = dlg.stringList.SelectedIndices(j)
                    objId = cd.CorridorCollection.Item(i)
                    Corr = corrArr(i)
                    For Each base As Baseline In Corr.Baselines

                        ' Only MainBaselineFeatureLines is read for each baseline. The map groups
                        ' feature lines into collections, and every line in every collection is
                        ' exported.
                        fcMap = base.MainBaselineFeatureLines.FeatureLineCollectionMap()
                        For Each fc In fcMap
                            For Each fl As CorridorFeatureLine In fc
                                fcPts = fl.FeatureLinePoints
                                ' Grows the arrays to hold this line's points after the existing
                                ' rows. Example: geoCount 5 and a line with 4 points gives an
                                ' upper bound of 9, and the points land in rows 6 to 9.
                                ReDim Preserve xArr(geoCount + fcPts.Count)
                                ReDim Preserve yArr(geoCount + fcPts.Count)
                                ReDim Preserve zArr(geoCount + fcPts.Count)
                                ReDim Preserve fArr(geoCount + fcPts.Count)
                                For k = 0 To fcPts.Count - 1
                                    geoCount += 1
                                    xArr(geoCount) = fcPts.Item(k).XYZ.X
                                    yArr(geoCount) = fcPts.Item(k).XYZ.Y
                                    zArr(geoCount) = fcPts.Item(k).XYZ.Z
                                    fArr(geoCount) = fl.CodeName
                                    ' A "/ST" suffix marks the first point of the line and any
                                    ' point that follows a break point, so each continuous run of
                                    ' points starts with a marked row.
                                    If k = 0 Then
                                        fArr(geoCount) += "/ST"
                                    Else
                                        If fcPts.Item(k - 1).IsBreak Then fArr(geoCount) += "/ST"
                                    End If
                                    ' Spaces become underscores after the suffix is added, so a
                                    ' code name such as "Edge Top" is written as "Edge_Top/ST".
                                    fArr(geoCount) = Replace(fArr(geoCount), " ", "_")
                                Next
                            Next
                        Next

                    Next
                Next
                If geoCount > 0 Then
                    ' geoCount is passed along with the arrays because the arrays are 1-based and
                    ' hold exactly rows 1 to geoCount.
                    WriteOutGPF(xArr, yArr, zArr, fArr, geoCount)
                Else
                    MsgBox("No feature lines were found in the corridors in this drawing.")
                End If

            Else
                MsgBox("No corridors found in the current drawing")
            End If
    
        Catch
            ' Err.Description gives the message of the exception caught here.
            MsgBox("An error occured while attempting to export corridors." + vbCrLf + Err.Description)
        End Try

        Try
            If corridorsFound = True Then
                dlg.Cursor = Cursors.Default
                dlg.Dispose()
                tr.Dispose()

            End If
            corrArr = Nothing

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lists the drawing's alignments. For each selected one, it offers that alignment's profiles,
    ''' builds the horizontal and optional vertical geometry, and writes it out under the
    ''' alignment's name.
    ''' </summary>
    <CommandMethod("BELMETOExportAlignments")> _
    Public Sub GetExportAlignments()
        Dim i As Integer
        Dim dlg As AlignmentDlg
        Dim dlgp As AlignmentDlg
        Dim al As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
        Dim pl As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
        Dim alg As Alignment
        Dim cd As CivilDocument
        Dim id As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim includeprof As Integer
        Dim check As Boolean = False
        Dim profs() As Profile
        Dim errorString As String = ""
        Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction
        Try
            'Get the civil application
            cd = CivilApplication.ActiveDocument

            'Get the alignment id collection to list alignments
            al = cd.GetAlignmentIds
            If al.Count > 0 Then
                dlg = New AlignmentDlg()
                check = True
                dlg.stringList.MultiColumn = False
                ' Alignments and profiles are opened for read through this transaction, which
                ' stays open until the Finally block.
                tr = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
                For Each id In al

                    alg = tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    dlg.stringList.Items.Add(id.ToString + " : " + alg.Name)
                Next
                dlg.ShowDialog()
                Dim cp As Long
                If dlg.OK = True Then

                    For cp = 0 To dlg.stringList.SelectedIndices.Count - 1

                        ' includeprof briefly holds the selected list index. The list was filled
                        ' in the order of al, so that index picks the same alignment from al.
                        includeprof = dlg.stringList.SelectedIndices(cp)
                        id = al(includeprof)
                        alg = tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        includeprof = -1
                        ' A single empty slot lets profs(0) be passed when the alignment has no
                        ' profiles. With dovert False, createBELMETOAlignemnt never reads it.
                        ReDim profs(0)
                        If alg.GetProfileIds.Count > 0 Then
                            ' Profiles are opened into indexes 0 to Count - 1 and listed in the
                            ' same order, so the list's SelectedIndex is also the profs index.
                            ReDim profs(alg.GetProfileIds.Count)
                            For j = 0 To alg.GetProfileIds.Count - 1

                                profs(j) = tr.GetObject(alg.GetProfileIds.Item(j), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                            Next

                            dlgp = New AlignmentDlg
                            dlgp.Label1.Text = "Select the required vertical alignment from the list below:"
                            dlgp.stringList.SelectionMode = System.Windows.Forms.SelectionMode.One
                            dlgp.stringList.Items.Clear()
                            For j = 0 To alg.GetProfileIds.Count - 1
                                dlgp.stringList.Items.Add(profs(j).Name)
                            Next

                            dlgp.ShowDialog()
                            ' SelectedIndex is -1 when nothing is selected, so a cancelled dialog
                            ' and an empty selection both lead to a horizontal-only export.
                            includeprof = -1
                            If dlgp.OK = True Then
                                includeprof = dlgp.stringList.SelectedIndex
                            End If
                            dlgp.Dispose()

                        End If
                        ' includeprof > -1 is true inside this branch, so the vertical section
                        ' runs only when a profile was picked.
                        If includeprof > -1 Then
                            createBELMETOAlignemnt(alg, profs(includeprof), includeprof > -1)
                        Else
                            createBELMETOAlignemnt(alg, profs(0), False)
                        End If
                        ' Row 0 of the shared arrays, which createBELMETOAlignemnt has just
                        ' filled, is written with the alignment's name.
                        WriteOutString(0, alg.Name, errorString)
                    Next cp

                End If
            Else
                MsgBox("No alignments found in the current drawing.")
            End If
        Catch
            MsgBox("An error occured while attempting to export alignments." + vbCrLf + Err.Description)
        Finally
            ' Which objects get disposed depends on whether alignments were listed. With none,
            ' only the id collection is disposed.
            If al.Count > 0 Then
                al.Dispose()
                cd.Dispose()
                tr.Dispose()
                alg.Dispose()
                profs = Nothing
                dlg.Dispose()
                If dlgp IsNot Nothing Then dlgp.Dispose()
            Else
                al.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns the alignment's sub-entities into rows 1 to NumHoriz(0) of row 0 of the shared
    ''' horizontal arrays, sorted by start station, plus a closing row. When dovert is set, it does
    ''' the same for profile points in the level arrays.
    ''' </summary>
    Private Sub createBELMETOAlignemnt(ByVal alg As Alignment, ByVal prof As Profile, ByVal dovert As Boolean)

        Dim halfAngle As Double
        Dim Currentlength As Double = 0
        Dim CurrentEndX As Double = 0
        Dim CurrentEndY As Double = 0
        Dim j As Integer
        Dim k As Integer
        Dim slope1 As Double
        Dim slope2 As Double
        Dim dist As Double
        Dim horizEntity As AlignmentEntity
        Dim direction As Integer
        Dim geoCount As Integer

        ' Rows are 1-based, and the closing row takes one more; these and the global rows grow
        ' below as sub-entities are added.
        Dim types(100) As Integer

        Dim northingOrigin(100) As Double
        Dim eastingOrigin(100) As Double
        Dim radiusOrigin(100) As Double
        Dim geoLen(100) As Double

        Call setupglobalarrays()

        ' NumHoriz(0) counts the rows of string 0. It is incremented before each row is written,
        ' so rows start at 1.
        NumHoriz(0) = 0
        Dim arc As AlignmentSubEntityArc
        Dim line As AlignmentSubEntityLine
        Dim spiral As AlignmentSubEntitySpiral

        For Each horizEntity In alg.Entities
            For j = 0 To horizEntity.SubEntityCount - 1
                NumHoriz(0) += 1
                ' Growth is keyed to the bound of ChStart. Example: a bound of 100 reached at row
                ' 100 resizes every array to 110.
                If NumHoriz(0) >= UBound(ChStart, 2) Then
                    ReDim Preserve types(NumHoriz(0) + 10), northingOrigin(NumHoriz(0) + 10), eastingOrigin(NumHoriz(0) + 10), radiusOrigin(NumHoriz(0) + 10), geoLen(NumHoriz(0) + 10)
                    ReDim Preserve ChStart(MaxNumberOfStrings, NumHoriz(0) + 10), ChOrigin(MaxNumberOfStrings, NumHoriz(0) + 10), EastOrigin(MaxNumberOfStrings, NumHoriz(0) + 10), NorthOrigin(MaxNumberOfStrings, NumHoriz(0) + 10), BrgOrigin(MaxNumberOfStrings, NumHoriz(0) + 10), radius(MaxNumberOfStrings, NumHoriz(0) + 10), RL(MaxNumberOfStrings, NumHoriz(0) + 10)
                End If
                ' Type codes: 0 is a line, 1 an arc and 2 a spiral. Other sub-entity types still
                ' take a row but leave its fields unset.
                Select Case horizEntity.Item(j).SubEntityType
                    Case AlignmentSubEntityType.Line
                        line = horizEntity.Item(j)
                        eastingOrigin(NumHoriz(0)) = line.StartPoint.X
                        northingOrigin(NumHoriz(0)) = line.StartPoint.Y
                        ChStart(0, NumHoriz(0)) = line.StartStation
                        radiusOrigin(NumHoriz(0)) = 0.0#
                        types(NumHoriz(0)) = 0
                        ' Keeps the sub-entity with the greatest end station, whatever order the
                        ' entities come in. CurrentEndX and CurrentEndY hold that end point's X
                        ' and Y; they become the closing row below.
                        If line.EndStation > Currentlength Then
                            Currentlength = line.EndStation
                            CurrentEndX = line.EndPoint.X
                            CurrentEndY = line.EndPoint.Y
                        End If

                    Case AlignmentSubEntityType.Arc
                        arc = horizEntity.Item(j)
                        eastingOrigin(NumHoriz(0)) = arc.StartPoint.X
                        northingOrigin(NumHoriz(0)) = arc.StartPoint.Y
                        ChStart(0, NumHoriz(0)) = arc.StartStation
                        ' Sign convention: a clockwise arc stores a positive radius and an
                        ' anticlockwise arc a negative one.
                        If arc.Clockwise = True Then
                            radiusOrigin(NumHoriz(0)) = Math.Abs(arc.Radius)
                        Else
                            radiusOrigin(NumHoriz(0)) = -Math.Abs(arc.Radius)
                        End If
                        types(NumHoriz(0)) = 1
                        If arc.EndStation > Currentlength Then
                            Currentlength = arc.EndStation
                            CurrentEndX = arc.EndPoint.X
                            CurrentEndY = arc.EndPoint.Y
                        End If

                    Case AlignmentSubEntityType.Spiral
                        spiral = horizEntity.Item(j)
                        eastingOrigin(NumHoriz(0)) = spiral.StartPoint.X
                        northingOrigin(NumHoriz(0)) = spiral.StartPoint.Y
                        ChStart(0, NumHoriz(0)) = spiral.StartStation
                        radiusOrigin(NumHoriz(0)) = spiral.RadiusIn
                        ' A spiral starting from an effectively infinite radius (above 1e11)
                        ' stores 0, the value lines use for no curvature.
                        If Math.Abs(radiusOrigin(NumHoriz(0))) > 99999999999.0# Then radiusOrigin(NumHoriz(0)) = 0.0#
                        ' Only spirals record a length. Lines and arcs leave geoLen at what the
                        ' array already holds.
                        geoLen(NumHoriz(0)) = spiral.Length
                        types(NumHoriz(0)) = 2
                        If spiral.EndStation > Currentlength Then
                            Currentlength = spiral.EndStation
                            CurrentEndX = spiral.EndPoint.X
                            CurrentEndY = spiral.EndPoint.Y
                        End If
                End Select
            Next
        Next

        ' Sorts rows 1 to NumHoriz(0) by start station, so the result does not depend on the order
        ' in which the entities were read.
        Call QSortAlignment(types, ChStart, eastingOrigin, northingOrigin, radiusOrigin, geoLen, 1, NumHoriz(0))

        'SECTION TO CREATE LISTING OF HORIZONTAL ALIGNMENT
        'CALCULATE LAST COORD DATA
        NumHoriz(0) += 1
        ' The closing row starts where the alignment ends, at the greatest end station and its
        ' point, with zero radius and zero length.
        ChStart(0, NumHoriz(0)) = Currentlength
        eastingOrigin(NumHoriz(0)) = CurrentEndX
        northingOrigin(NumHoriz(0)) = CurrentEndY
        radiusOrigin(NumHoriz(0)) = 0.0
        geoLen(NumHoriz(0)) = 0.0
        ' Each row is paired with the next row's start point and radius as its own end. The
        ' closing row has no successor, so its own values serve as both start and end.
        For j = 1 To NumHoriz(0)
            If j < NumHoriz(0) Then
                Call coordsToGeometry(types(j), _
                                  eastingOrigin(j), _
                                  northingOrigin(j), _
                                  eastingOrigin(j + 1), _
                                  northingOrigin(j + 1), _
                                  ChStart(0, j), _
                                  radiusOrigin(j), _
                                  radiusOrigin(j + 1), _
                                  geoLen(j), _
                                  ChOrigin(0, j), _
                                  EastOrigin(0, j), _
                                  NorthOrigin(0, j), _
                                  BrgOrigin(0, j), _
                                  radius(0, j), _
                                  RL(0, j))
            Else
                Call coordsToGeometry(types(j), _
                     eastingOrigin(j), _
                     northingOrigin(j), _
                     eastingOrigin(j), _
                     northingOrigin(j), _
                     ChStart(0, j), _
                     radiusOrigin(j), _
                     radiusOrigin(j), _
                     geoLen(j), _
                     ChOrigin(0, j), _
                     EastOrigin(0, j), _
                     NorthOrigin(0, j), _
                     BrgOrigin(0, j), _
                     radius(0, j), _
                     RL(0, j))

            End If
        Next
        'END OF SECTION TO CREATE LISTING OF HORIZONTAL ALIGNMENT
        If dovert = True Then
            Dim profents As ProfileEntityCollection

            Dim interval As Double
            Dim intervalChg As Double
            Dim p As Integer

            Dim stprof As Profile




            Dim vertCurveA As Double
            Dim vertCurveB As Double
            Dim vertCurveL As Double
            Dim cir As ProfileCircular
            Dim asym As ProfileParabolaAsymmetric
            Dim sym As ProfileParabolaSymmetric
            Dim slopein As Double
            Dim slopeout As Double
            Dim elevationVert As Double
            Dim tangent As ProfileTangent

            ' Each known profile entity type adds rows at its start station. A circular curve adds
            ' two rows, and any other entity type adds none.
            For j = 0 To prof.Entities.Count - 1
                ' The level arrays grow by the same +10 step as the horizontal ones, checked
                ' before each row is added.
                If Numvert(0) >= UBound(LevChs, 2) Then
                    ReDim Preserve LevChs(MaxNumberOfStrings, Numvert(0) + 10)
                    ReDim Preserve Level(MaxNumberOfStrings, Numvert(0) + 10)
                    ReDim Preserve LevRadius(MaxNumberOfStrings, Numvert(0) + 10)
                End If
                If prof.Entities.Item(j).EntityType = ProfileEntityType.Circular Then
                    Numvert(0) += 1
                    cir = prof.Entities.Item(j)
                    slope1 = cir.GradeIn
                    slope2 = cir.GradeOut

                    ' Length / Radius is the angle the arc subtends in radians, so halfAngle is
                    ' half of it and vertCurveL the tangent length from the PVI. Example: length
                    ' 100, radius 1000 gives 0.1, halfAngle 0.05 and vertCurveL about 50.04.
                    halfAngle = (cir.Length / cir.Radius) / 2
                    vertCurveL = cir.Radius * (Math.Tan(halfAngle))
                    ' A circular curve adds two rows, its start back along the grade in and its
                    ' end forward along the grade out, each half the curve length from the PVI
                    ' station. The start row takes the radius, signed by the grade change as a
                    ' parabola's is.
                    Level(0, Numvert(0)) = cir.PVIElevation - Math.Sin(slope1) * vertCurveL
                    LevChs(0, Numvert(0)) = cir.PVIStation - cir.Length / 2
                    LevRadius(0, Numvert(0)) = Math.Sign(slope2 - slope1) * cir.Radius
                    Numvert(0) += 1
                    If Numvert(0) >= UBound(LevChs, 2) Then
                        ReDim Preserve LevChs(MaxNumberOfStrings, Numvert(0) + 10)
                        ReDim Preserve Level(MaxNumberOfStrings, Numvert(0) + 10)
                        ReDim Preserve LevRadius(MaxNumberOfStrings, Numvert(0) + 10)
                    End If
                    LevChs(0, Numvert(0)) = cir.PVIStation + cir.Length / 2
                    LevRadius(0, Numvert(0)) = 0.0#
                    Level(0, Numvert(0)) = cir.PVIElevation + Math.Sin(slope2) * vertCurveL
                ElseIf prof.Entities.Item(j).EntityType = ProfileEntityType.ParabolaAsymmetric Then
                    Numvert(0) += 1
                    asym = prof.Entities.Item(j)

                    LevChs(0, Numvert(0)) = asym.StartStation
                    Level(0, Numvert(0)) = asym.StartElevation
                    ' Length divided by grade change gives the radius-like value for the parabola,
                    ' signed by the grade change. Example: length 120 and grade change 0.02 give
                    ' 6000.
                    LevRadius(0, Numvert(0)) = asym.Length / asym.GradeChange
                ElseIf prof.Entities.Item(j).EntityType = ProfileEntityType.ParabolaSymmetric Then
                    Numvert(0) += 1
                    sym = prof.Entities.Item(j)

                    LevChs(0, Numvert(0)) = sym.StartStation
                    Level(0, Numvert(0)) = sym.StartElevation
                    LevRadius(0, Numvert(0)) = sym.Length / sym.GradeChange
                ElseIf prof.Entities.Item(j).EntityType = ProfileEntityType.Tangent Then
                    ' A tangent adds a row at its start with zero radius.
                    Numvert(0) += 1
                    tangent = prof.Entities.Item(j)
                    LevChs(0, Numvert(0)) = tangent.StartStation
                    Level(0, Numvert(0)) = tangent.StartElevation
                    LevRadius(0, Numvert(0)) = 0.0#
                End If

            Next
            'Finally Add in last coord
            Numvert(0) += 1
            If Numvert(0) >= UBound(LevChs, 2) Then
                ReDim Preserve LevChs(MaxNumberOfStrings, Numvert(0) + 10)
                ReDim Preserve Level(MaxNumberOfStrings, Numvert(0) + 10)
                ReDim Preserve LevRadius(MaxNumberOfStrings, Numvert(0) + 10)
            End If
            LevChs(0, Numvert(0)) = prof.EndingStation
            Level(0, Numvert(0)) = prof.ElevationAt(LevChs(0, Numvert(0)))

            ' Sorts rows 1 to Numvert(0) by station. Circular curve rows and the final row were
            ' added out of station order.
            Call QSortVertical(LevChs, Level, LevRadius, 1, Numvert(0))


        End If

    End Sub
    ''' <summary>
    ''' Quicksorts rows lft to rght by the station in ch(0, row), moving the same rows of the five
    ''' other arrays with it. Arrays passed ByVal still share their elements with the caller, so the
    ''' sort changes the caller's arrays in place. Equal stations may swap places.
    ''' </summary>
    Private Sub QSortAlignment(ByVal types() As Integer, ByVal ch As Double(,), ByVal e() As Double, ByVal n() As Double, ByVal rad() As Double, ByVal spiralLen() As Double, ByVal lft As Long, ByVal rght As Long)
        Dim pivot, left, right, pt, z As Long

        If lft >= rght Then Exit Sub
        ' (lft + rght) / 2 is a Double, and converting it to Long rounds halves to even. Example:
        ' (1+4)/2 = 2.5 gives 2 and (2+5)/2 = 3.5 gives 4, both inside the range. The middle row
        ' is moved to lft to serve as the pivot.
        Call swap(ch(0, lft), ch(0, (lft + rght) / 2))
        Call swap(e(lft), e((lft + rght) / 2))
        Call swap(n(lft), n((lft + rght) / 2))
        Call swap(rad(lft), rad((lft + rght) / 2))
        Call swap(spiralLen(lft), spiralLen((lft + rght) / 2))
        Call swapInt(types(lft), types((lft + rght) / 2))
        pivot = lft
        ' Every row whose station is below the pivot's is moved into the block just after lft.
        ' pivot ends up as the last index of that block.
        For z = lft + 1 To rght
            If ch(0, lft) > ch(0, z) Then
                pivot += 1
                Call swap(ch(0, pivot), ch(0, z))
                Call swap(e(pivot), e(z))
                Call swap(n(pivot), n(z))
                Call swap(rad(pivot), rad(z))
                Call swap(spiralLen(pivot), spiralLen(z))
                Call swapInt(types(pivot), types(z))
            End If
        Next z
        ' Moving the pivot row to the end of the smaller block puts it in its final sorted place.
        ' Only the two sides around it are then sorted.
        Call swap(ch(0, lft), ch(0, pivot))
        Call swap(e(lft), e(pivot))
        Call swap(n(lft), n(pivot))
        Call swap(rad(lft), rad(pivot))
        Call swap(spiralLen(lft), spiralLen(pivot))
        Call swapInt(types(lft), types(pivot))
        Call QSortAlignment(types, ch, e, n, rad, spiralLen, lft, pivot - 1)
        Call QSortAlignment(types, ch, e, n, rad, spiralLen, pivot + 1, rght)

    End Sub


    ''' <summary>
    ''' The same middle-pivot quicksort as QSortAlignment, run on row 0 of the level arrays by
    ''' station, with level and radius moved alongside.
    ''' </summary>
    Private Sub QSortVertical(ByVal ch As Double(,), ByVal lev As Double(,), ByVal rad As Double(,), ByVal lft As Long, ByVal rght As Long)
        Dim pivot, left, right, pt, z As Long


        If lft >= rght Then Exit Sub
        ' The pivot index is rounded to Long in the same way as in QSortAlignment.
        Call swap(ch(0, lft), ch(0, (lft + rght) / 2))
        Call swap(lev(0, lft), lev(0, (lft + rght) / 2))
        Call swap(rad(0, lft), rad(0, (lft + rght) / 2))

        pivot = lft
        For z = lft + 1 To rght
            If ch(0, lft) > ch(0, z) Then
                pivot += 1
                Call swap(ch(0, pivot), ch(0, z))
                Call swap(lev(0, pivot), lev(0, z))
                Call swap(rad(0, pivot), rad(0, z))
            End If
        Next z
        Call swap(ch(0, lft), ch(0, pivot))
        Call swap(lev(0, lft), lev(0, pivot))

        Call swap(rad(0, lft), rad(0, pivot))
        Call QSortVertical(ch, lev, rad, lft, pivot - 1)
        Call QSortVertical(ch, lev, rad, pivot + 1, rght)

    End Sub

    ''' <summary>
    ''' Array elements passed ByRef are exchanged in place. This is how the sorts move rows in the
    ''' caller's arrays.
    ''' </summary>
    Private Sub swap(ByRef A As Double, ByRef b As Double)
        Dim t As Double
        t = A
        A = b
        b = t
        Exit Sub
    End Sub
    Private Sub swapInt(ByRef A As Integer, ByRef b As Integer)
        Dim t As Integer
        t = A
        A = b
        b = t
        Exit Sub
    End Sub
    Private Sub polyLines(ByVal alg As Alignment)
        Dim al As New ObjectIdCollection

        al = alg.GetProfileIds
        Dim tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction
        Dim ob As ObjectId
        Dim ob2 As DBObject
        Dim prof As Profile
        For Each ob In al
            prof = tr.GetObject(ob, OpenMode.ForRead)
        Next

    End Sub

    <CommandMethod("MyGroup", "MyCommand", "MyCommandLocal", CommandFlags.Modal)> _
    Public Sub MyCommand()
    End Sub

    <CommandMethod("MyGroup", "MySessionCmd", "MySessionCmdLocal", CommandFlags.Modal Or CommandFlags.Session)> _
    Public Sub MySessionCmd()
        ' This method can have any name

    End Sub

    ''' <summary>
    ''' Registered as an AutoLISP function. It ignores args and returns 1.
    ''' </summary>
    <LispFunction("MyLispFunction", "MyLispFunctionLocal")> _
    Public Function MyLispFunction(ByVal args As ResultBuffer) As Object

        Return (1)

    End Function

End Class

End Namespace
