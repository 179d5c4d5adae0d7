' Stand-in for the host, AutoCAD Civil 3D: its program opens a drawing from a plain text file, loads a
' plug-in and runs the plug-in's commands and Lisp functions as they are typed at "Command: ".
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices

Public Module HostProgram

    Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly lispFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Usage: Civil3DHost DRAWING-FILE PLUGIN-DLL</summary>
    <STAThread>
    Public Sub Main(args As String())
        OpenDrawing(args(0))
        LoadPlugin(Assembly.LoadFrom(args(1)))
        Do
            Console.Write("Command: ")
            Dim line = Console.ReadLine()
            ' An empty or blank line ends the session, whereas in AutoCAD pressing Enter at the
            ' prompt repeats the last command.
            If String.IsNullOrWhiteSpace(line) Then Exit Do
            Try
                RunLine(line.Trim())
            Catch ex As TargetInvocationException
                Console.WriteLine("Error: " & ex.InnerException.Message)
            End Try
            ' Lets the hiding of the command's closed dialogs reach the screen before the prompt waits.
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Registers every public method of the plug-in that carries CommandMethod or LispFunction. The
    ''' assemblies that the plug-in needs and the host lacks are loaded from the plug-in's folder.
    ''' </summary>
    Public Sub LoadPlugin(plugin As Assembly)
        Dim folder = Path.GetDirectoryName(plugin.Location)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim file = Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
            End Function
        For Each pluginType In plugin.GetExportedTypes()
            For Each method In pluginType.GetMethods()
                For Each commandMethod In method.GetCustomAttributes(Of CommandMethodAttribute)()
                    commands(commandMethod.GlobalName) = method
                Next
                For Each lisp In method.GetCustomAttributes(Of LispFunctionAttribute)()
                    lispFunctions(lisp.GlobalName) = method
                Next
            Next
        Next
    End Sub

    ''' <summary>Runs a command by its global name, or a Lisp function written as (NAME), printing what it returns.</summary>
    Public Sub RunLine(line As String)
        Dim isLisp = line.StartsWith("(")
        Dim name = If(isLisp, line.Trim("("c, ")"c).Split(" "c)(0), line)
        Dim method As MethodInfo = Nothing
        If Not If(isLisp, lispFunctions, commands).TryGetValue(name, method) Then
            Console.WriteLine("Unknown command """ & name & """.")
            Return
        End If
        ' Non-shared methods get a new instance of their class on every call, so instance fields
        ' do not carry over between calls; AutoCAD instead keeps one instance per document for a
        ' class's instance commands.
        Dim target = If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType))
        ' Anything typed after a Lisp function's name is dropped and the function always gets an
        ' empty ResultBuffer; AutoCAD passes the typed arguments in it.
        Dim result = method.Invoke(target, If(isLisp, {New ResultBuffer()}, Nothing))
        If isLisp Then Console.WriteLine(result)
    End Sub

    ''' <summary>Reads a drawing file (its format is in the README) and makes it the working database.</summary>
    Public Sub OpenDrawing(path As String)
        Dim db As New Database
        Dim alg As Alignment = Nothing, entity As AlignmentEntity = Nothing, prof As Profile = Nothing
        Dim corr As Corridor = Nothing, base As Baseline = Nothing, lines As FeatureLineCollection = Nothing, featureLine As CorridorFeatureLine = Nothing
        For Each line In File.ReadAllLines(path)
            Dim parts = line.Trim().Split({" "c}, 2)
            Dim rest = If(parts.Length > 1, parts(1).Trim(), "")
            Dim words = rest.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim n = Function(i As Integer) Double.Parse(words(i), CultureInfo.InvariantCulture)
            Select Case parts(0).ToUpperInvariant()
                Case ""
                Case "ALIGNMENT"
                    alg = New Alignment(rest)
                    db.Alignments.Add(alg)
                Case "ENTITY"
                    entity = New AlignmentEntity
                    alg.Entities.Add(entity)
                Case "LINE"
                    entity.SubEntities.Add(New AlignmentSubEntityLine(n(0), n(1), New Point2d(n(2), n(3)), New Point2d(n(4), n(5))))
                Case "ARC"
                    entity.SubEntities.Add(New AlignmentSubEntityArc(n(0), n(1), New Point2d(n(2), n(3)), New Point2d(n(4), n(5)), n(6), words(7).ToUpperInvariant() = "CW"))
                Case "SPIRAL"
                    entity.SubEntities.Add(New AlignmentSubEntitySpiral(n(0), n(1), New Point2d(n(2), n(3)), New Point2d(n(4), n(5)), n(6), n(7)))
                Case "PROFILE"
                    prof = New Profile(rest)
                    alg.Profiles.Add(prof)
                Case "TANGENT"
                    prof.Entities.Add(New ProfileTangent(n(0), n(1), n(2), n(3)))
                Case "CIRCULAR"
                    prof.Entities.Add(New ProfileCircular(n(0), n(1), n(2), n(3), n(4), n(5)))
                Case "PARABOLA"
                    prof.Entities.Add(New ProfileParabolaSymmetric(n(0), n(1), n(2), n(3), n(4)))
                Case "ASYMPARABOLA"
                    prof.Entities.Add(New ProfileParabolaAsymmetric(n(0), n(1), n(2), n(3), n(4)))
                Case "CORRIDOR"
                    corr = New Corridor(rest)
                    db.Corridors.Add(corr.ObjectId)
                Case "BASELINE"
                    base = New Baseline
                    corr.Baselines.Add(base)
                Case "FEATURELINES"
                    lines = New FeatureLineCollection
                    base.MainBaselineFeatureLines.FeatureLineCollectionMap.Add(lines)
                Case "FEATURELINE"
                    featureLine = New CorridorFeatureLine(rest)
                    lines.Add(featureLine)
                Case "POINT"
                    featureLine.FeatureLinePoints.Add(New FeatureLinePoint(New Point3d(n(0), n(1), n(2)), words.Length > 3 AndAlso words(3).ToUpperInvariant() = "BREAK"))
                Case Else
                    Throw New InvalidDataException("Not a drawing line: " & line)
            End Select
        Next
        HostApplicationServices.WorkingDatabase = db
    End Sub

End Module
