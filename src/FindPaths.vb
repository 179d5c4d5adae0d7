Imports System.IO

Module FindPaths

    ''' <summary>
    ''' Returns the chosen job's folder, or its Alignment Strings subfolder when that exists. The
    ''' result is empty when there is no ini file or no jobs, when the dialog is cancelled or
    ''' nothing is selected, or when the job folder is missing.
    ''' </summary>
    Public Function GetStringPath() As String

        'Subroutine helps to find the appropriate string directory to place the newly exported
        'strings in. It uses the Job selection list to provide a user with a selction dialogue and 
        'then it returns with the alignment directory if found.

        Dim BELMETOIniPath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\BELMETO Surveys"
        Dim JobName As String = ""
        Dim currentjob As String = ""
        Dim i As Integer = 0
        Dim NUMJOBS As Integer = 0
        Dim projsel As New projectSelector
        Dim selection As Integer = 0
        Dim MyString As String = ""
        Dim Jobs() As String
        Dim Paths() As String
        Dim CoordDirectory As String = ""
        'Check the Documents directory first for an BELMETO directory
        If Directory.Exists(BELMETOIniPath) = False Then
            'look for an belmeto directory under ProgramData
            BELMETOIniPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BELMETO Surveys"
        End If
        ' ProgramData is tried only when the Documents folder is missing, not when that folder
        ' exists without belmeto.ini.
        If Directory.Exists(BELMETOIniPath) AndAlso _
            File.Exists(BELMETOIniPath & "\belmeto.ini") Then
            'We have an belmeto.ini file so lets suck out the jobs
            
            ReDim Jobs(10)
            ReDim Paths(10)
            Call GetJobsList(BELMETOIniPath & "\belmeto.ini", Jobs, Paths, NUMJOBS, currentjob)
            If NUMJOBS > 0 Then
              
                With projsel
                    'Fill in the selection list with the possible jobs
                    For i = 1 To NUMJOBS

                        .projectList.Items.Add(Jobs(i))
                        ' Jobs and Paths are 1-based while the list is 0-based, hence i - 1. A job
                        ' picked earlier in this session takes priority over the ini file's
                        ' current job. With no match, nothing is preselected.
                        If LastProject = "" Then
                            If currentjob = Jobs(i) Then
                                .projectList.SelectedIndex = i - 1
                            End If
                        Else
                            If LastProject = Jobs(i) Then
                                .projectList.SelectedIndex = i - 1
                            End If
                        End If
                    Next i
                    'Show the dialogue
                    .ShowDialog()
                    If .OK Then
                        ' With no selection, SelectedIndex is -1, so selection becomes 0 and fails
                        ' the range check below.
                        selection = .projectList.SelectedIndex + 1
                        If selection > 0 And selection <= NUMJOBS Then
                            LastProject = Jobs(selection)
                            If Directory.Exists(Paths(selection)) Then
                                CoordDirectory = Paths(selection)
                                If Directory.Exists(Paths(selection) & "\Alignment Strings") Then
                                    CoordDirectory = CoordDirectory & "\Alignment Strings"

                                End If
                            End If
                        End If
                    End If

                End With
            End If

        End If
        projsel.Dispose()

        Return CoordDirectory

    End Function
    ''' <summary>
    ''' Collects each Name=Path line under [JOBS] into jobs and paths from index 1, leaving index 0
    ''' unused. It sets currentjob from [WHEN LAST SEEN]. The arrays passed in are replaced.
    ''' </summary>
    Private Sub GetJobsList(ByVal iniPath As String, ByRef jobs() As String, ByRef paths() As String, ByRef numjobs As Integer, ByRef currentjob As String)

        'This subroutien is working through the belmeto.ini file to find the current job name as
        'opposed to the background drawing name. The current job is job selected within the belmeto 
        'program. The array of paths is details the job files and the corresponding paths. With this
        'information the background linework will be exported.

        Dim goodline() As String

        Dim inJobSection As Boolean
        Dim inWhenLastSeenSection As Boolean
        Dim myline As String


        myline = ""
        inJobSection = False
        inWhenLastSeenSection = False
        'We need to get the current job we are looking at.
        'Do this by
        'first getting the last time at [JOBS] in the .ini file
        'then getting all the items immediately subsequent to that entry
        'until we hit another [] section.
        'We will always output some element so check the array size when
        'initializing. However, limitneed to make sure e.g A=
        ReDim jobs(10)
        ReDim paths(10)
        numjobs = 0

        If iniPath <> "" Then
            If File.Exists(iniPath) = True Then
                Using inp As New StreamReader(iniPath)
                    ' ReadLine returns Nothing at end of file, and that Nothing still passes
                    ' through the body once before the loop ends.
                    Do While myline IsNot Nothing
                        myline = inp.ReadLine
                        ' The section tag may appear anywhere in the line and matches in any case.
                        ' Any other line holding both brackets starts a new section.
                        If InStr(UCase(myline), "[JOBS]") > 0 Then
                            inJobSection = True
                        Else
                            If InStr(myline, "[") > 0 And InStr(myline, "]") > 0 Then
                                ' New Section header
                                inJobSection = False
                                If InStr(UCase(myline), "[WHEN LAST SEEN]") > 0 Then
                                    inWhenLastSeenSection = True
                                Else
                                    inWhenLastSeenSection = False
                                End If
                            Else
                                If inJobSection = True Then
                                    ReDim goodline(1)
                                    ' Only the text up to a second equals sign is kept as the
                                    ' path. Lines with an empty name or path are skipped.
                                    goodline = Split(myline, "=")
                                    'Check that the array is correctly sized
                                    If UBound(goodline) >= 1 Then
                                        If goodline(0) <> "" And goodline(1) <> "" Then
                                            numjobs += 1

                                            ' The arrays grow ten slots at a time: when the 10th
                                            ' job arrives with UBound 10, both become UBound 20.
                                            If numjobs >= UBound(jobs) Then
                                                ReDim Preserve jobs(numjobs + 10)
                                                ReDim Preserve paths(numjobs + 10)
                                            End If
                                            jobs(numjobs) = goodline(0)
                                            paths(numjobs) = goodline(1)
                                        End If
                                    End If
                                ElseIf inWhenLastSeenSection = True Then
                                    ' Any line containing CONTRACT= matches, and a later match
                                    ' overwrites an earlier one.
                                    If InStr(UCase(myline), "CONTRACT=") Then
                                        ReDim goodline(1)
                                        goodline = Split(myline, "=")
                                        If UBound(goodline) >= 1 Then
                                            currentjob = goodline(1)
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    Loop

                    inp.Close()
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the same job selection as GetStringPath but resolves the coordinate folder through the
    ''' job's own ini file.
    ''' </summary>
    Public Function GetCoordDirectory() As String

        'This function calls the selection list and gets the cordinate directory for the 
        'just selected job. The selected user choice is used to get the list of jobs and paths.
        'This is to allow messages to be looked at. 

        Dim BELMETOIniPath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\BELMETO Surveys"
        Dim JobName As String = ""
        Dim currentjob As String = ""
        Dim i As Integer = 0
        Dim NUMJOBS As Integer = 0
        Dim projsel As New projectSelector
        Dim selection As Integer = 0
        Dim MyString As String = ""
        Dim Jobs() As String
        Dim Paths() As String
        Dim CoordDirectory As String = ""
        'Check the Documents directory first for an BELMETO directory
        If Directory.Exists(BELMETOIniPath) = False Then
            'look for an belmeto directory under ProgramData
            BELMETOIniPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BELMETO Surveys"
        End If
        If Directory.Exists(BELMETOIniPath) AndAlso _
            File.Exists(BELMETOIniPath & "\belmeto.ini") Then
            'We have an belmeto.ini file so lets suck out the jobs

            ReDim Jobs(10)
            ReDim Paths(10)
            Call GetJobsList(BELMETOIniPath & "\belmeto.ini", Jobs, Paths, NUMJOBS, currentjob)
            If NUMJOBS > 0 Then

                With projsel
                    'Fill in the selection list with the possible jobs
                    For i = 1 To NUMJOBS

                        .projectList.Items.Add(Jobs(i))
                        If LastProject = "" Then
                            If currentjob = Jobs(i) Then
                                .projectList.SelectedIndex = i - 1
                            End If
                        Else
                            If LastProject = Jobs(i) Then
                                .projectList.SelectedIndex = i - 1
                            End If
                        End If
                    Next i
                    'Show the dialogue
                    .ShowDialog()
                    If .OK Then
                        selection = .projectList.SelectedIndex + 1
                        If selection > 0 And selection <= NUMJOBS Then
                            LastProject = Jobs(selection)
                            CoordDirectory = GetCoordDirFromPath(Paths(selection), Jobs(selection))
                            ' GetCoordDirFromPath can return the bare job path, so this check is
                            ' what turns a missing folder into an empty string.
                            If Not Directory.Exists(CoordDirectory) Then
                                'No background drawing directory. Should never happen
                                CoordDirectory = ""
                            End If
                        End If
                    End If

                End With
            End If

        End If
        projsel.Dispose()

        Return CoordDirectory

    End Function


    ''' <summary>
    ''' Reads path\job.ini for a DEF COORD entry that names a subfolder of the job folder. Example:
    ''' path C:\Jobs\A with Def Coord=Coord gives C:\Jobs\A\Coord. Without that ini file the job
    ''' path comes back unchanged and no folder is guessed.
    ''' </summary>
    Private Function GetCoordDirFromPath(ByVal path As String, ByVal job As String) As String

        'This function obtains the coordinate directory from the job file details and
        'creates the new path. It reads the .ini file for the selectedjob and looks for 
        'the coordiante directory. If it is not found then it usses trial and error to get
        'a directory (processed surveys, coord and Models being the ones to try).

        Dim newDirectory As String = path
        Dim coordDir As String
        Dim mybuff As String = ""
        Dim cline() As String
        Dim jobfound As Boolean = False

        coordDir = ""
        If File.Exists(path & "\" & job & ".ini") Then
            Using inp As New StreamReader(path & "\" & job & ".ini")

                'The job folder exists, check if the def coord directory is present and what it is
                Do While mybuff IsNot Nothing
                    'read the .ini file until we hit the end, EOF is Nothing
                    mybuff = inp.ReadLine()
                    ' Matching ignores case. The entry is kept only if that subfolder exists, and
                    ' a later matching line replaces an earlier one.
                    If InStr(UCase(mybuff), "DEF COORD") > 0 Then
                        'HurrahCoord directory found
                        ReDim cline(1)
                        cline = Split(mybuff, "=")
                        If UBound(cline) >= 1 Then
                            If Directory.Exists(path & "\" & cline(1)) Then
                                coordDir = cline(1)
                            End If
                        End If
                    End If

                Loop
                inp.Close()
            End Using

            'If we get to here without ever finding a Coord Directory i.e. it is set to ""
            'attempt to guess it
            If coordDir = "" Then

                ' The first of these folders that exists wins, so the order matters.
                If Directory.Exists(path & "\Processed Surveys") Then
                    coordDir = "Processed Surveys"
                ElseIf Directory.Exists(path & "\Models") Then
                    coordDir = "Models"
                ElseIf Directory.Exists(path & "\Coord") Then
                    coordDir = "Coord"
                End If
            End If

            If coordDir <> "" Then
                newDirectory = newDirectory & "\" & coordDir
            End If
        End If

        ' When no subfolder is found, this is the bare job path.
        Return newDirectory

    End Function

End Module
