' Exports surveyed points to a ground plot file and provides survey geometry helpers. WriteOutGPF
' collects string names from codes marked /ST into a ticked checklist. Once the user confirms, it
' starts the save dialog in the folder that GetCoordDirectory returns. LastProject is shared with
' FindPaths, which preselects that job and updates it on each accepted choice.
Imports System.IO
Imports System.Math

Module Globals

    Public pi As Double = Math.PI
    Public LastProject As String = ""

    ''' <summary>
    ''' Returns the bearing in radians, measured clockwise from north, and the plan distance.
    ''' Example: east offset -1, north offset 1 gives Atan(-1) = -pi/4, then minus pi, plus pi and
    ''' plus 2pi, giving 7pi/4.
    ''' </summary>
    Public Sub RPC2(ByVal Eocc As Double, ByVal Nocc As Double, ByVal er As Double, ByVal nr As Double, ByRef brg As Double, ByRef dist As Double)

        Dim east As Double
        Dim north As Double

        'the bearingand distance to the point number J from point number I is calcaulted
        east = (er - Eocc)
        north = (nr - Nocc)

        ' Zero north offsets are handled first to avoid dividing by zero, and two coincident
        ' points give pi/2.
        If (north = 0 And east >= 0) Then
            brg = pi / 2
        ElseIf (north = 0 And east < 0) Then
            brg = pi * 1.5
        Else
            'check for vertical line
            brg = Atan(east / north) - pi
            If (north > 0) Then brg = brg + pi
            If (brg < 0) Then brg = brg + 2 * pi
        End If
        dist = Sqrt((east ^ 2) + (north ^ 2))

    End Sub

    ''' <summary>
    ''' Returns -1, the Integer form of True, within 0.001, otherwise 0.
    ''' </summary>
    Public Function FNEquals(ByVal A As Double, ByVal b As Double) As Integer

        FNEquals = Math.Abs(A - b) < 0.001

    End Function


    Public Sub WriteOutGPF(ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal codes() As String, ByVal numpoints As Long)


        Dim GPFHandle As StreamWriter
        Dim fname As String = ""
        Dim outline As String = ""
        Dim curline As String = ""
        Dim i As Integer
        Dim j As Long
        Dim outputString As String = ""
        Dim sdiag As New SaveFileDialog
        Dim coordDir As String = ""
        Dim linesToMiss As New LineSelector
        Dim isInList As Boolean = False

        ' The arrays are read from index 1, and each distinct name is added only once.
        For j = 1 To numpoints
            If InStr(UCase(codes(j)), "/ST") > 0 Then
                outputString = TrimStart(codes(j))
                If linesToMiss.linesList.FindStringExact(outputString) < 0 Then
                    linesToMiss.linesList.Items.Add(outputString)
                    linesToMiss.linesList.SetItemChecked(linesToMiss.linesList.Items.Count - 1, True)
                End If
            End If
        Next

        linesToMiss.ShowDialog()

        If linesToMiss.OK Then

            coordDir = GetCoordDirectory()

            sdiag.InitialDirectory = coordDir

            sdiag.Filter = "BELMETO Coordinate Files(*.gpf)|*.gpf|All Files (*.*)|*.*"
            sdiag.FilterIndex = 1

            If sdiag.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Open the file to write to
                fname = sdiag.FileName
                GPFHandle = File.CreateText(fname)

                Using GPFHandle
                    With GPFHandle
                        .WriteLine(";BELMETO GROUND PLOT FILE VERSION 2")

                        For i = 1 To numpoints

                            ' A point without /ST keeps the ticked state of the last string start,
                            ' so whole strings are kept or dropped, and points before any string
                            ' start are skipped.
                            If InStr(UCase(codes(i)), "/ST") <> 0 Then
                                outputString = TrimStart(codes(i))
                                isInList = linesToMiss.linesList.GetItemChecked( _
                                    linesToMiss.linesList.FindStringExact(outputString))
                            End If

                            If isInList = True Then
                                ' The invariant culture always writes a point as the decimal
                                ' separator.
                                curline = String.Format(CultureInfo.InvariantCulture, "{0},""{1}"",{2},{3},{4},", _
                                    i, codes(i), x(i), y(i), z(i))
                                .WriteLine(curline)


                            End If
                        Next
                        .Close()
                    End With
                End Using

            End If
        End If

        linesToMiss.Dispose()

    End Sub

    ''' <summary>
    ''' Upper-cases the code and removes /ST, so "road/st" becomes "ROAD" and both loops build
    ''' matching keys.
    ''' </summary>
    Private Function TrimStart(ByVal txt As String) As String

        txt = Replace(UCase(txt), "/ST", "")

        TrimStart = txt
    End Function

    Public Sub ReadLinesToMiss()


    End Sub

End Module
