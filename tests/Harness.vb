Imports System.Reflection
Imports Xunit.Sdk

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the plug-in's commands as the host program does, and answers each dialog they show with the
''' next of the given actions. The test run's $HOME is a temporary folder (see README), where the
''' tests make their own BELMETO Surveys folder.
''' </summary>
Friend Module Harness

    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly unexpected As New List(Of String)
    Private answered As Form

    Friend ReadOnly Home As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments

    ''' <summary>Loads the plug-in once, as the host does at its start.</summary>
    Sub New()
        HostProgram.LoadPlugin(GetType(Global.LorleNo.LorleNo.BELMETO_Main).Assembly)
    End Sub

    ''' <summary>Starts a test afresh: no BELMETO Surveys folder, no job picked earlier.</summary>
    Friend Function Fresh() As String
        If Not Home.StartsWith(Path.GetTempPath()) Then Throw New XunitException("Run the tests with HOME in a temporary folder.")
        Dim work = Path.Combine(Home, Guid.NewGuid().ToString())
        Directory.CreateDirectory(work)
        If Directory.Exists(Path.Combine(Home, "BELMETO Surveys")) Then Directory.Delete(Path.Combine(Home, "BELMETO Surveys"), True)
        LastProject = ""
        Return work
    End Function

    ''' <summary>Writes $HOME/BELMETO Surveys/belmeto.ini.</summary>
    Friend Sub WriteIni(ParamArray lines() As String)
        Directory.CreateDirectory(Path.Combine(Home, "BELMETO Surveys"))
        File.WriteAllLines(Path.Combine(Home, "BELMETO Surveys", "belmeto.ini"), lines)
    End Sub

    ''' <summary>Opens the drawing given by its lines, through a drawing file as the host program does.</summary>
    Friend Sub Open(drawing As String)
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, drawing)
        HostProgram.OpenDrawing(file)
        IO.File.Delete(file)
    End Sub

    ''' <summary>Opens the drawing given by its lines and types the command.</summary>
    Friend Sub RunCommand(drawing As String, command As String, ParamArray dialogs() As Action(Of Form))
        Open(drawing)
        Answer(Sub() HostProgram.RunLine(command), dialogs)
    End Sub

    ''' <summary>Runs the code, answering its dialogs in order; a dialog left over fails the test.</summary>
    Friend Sub Answer(code As Action, ParamArray dialogs() As Action(Of Form))
        answers.Clear()
        unexpected.Clear()
        answered = Nothing
        For Each dialog In dialogs
            answers.Enqueue(dialog)
        Next
        Using ticker As New Timer With {.Interval = 50}
            AddHandler ticker.Tick, AddressOf Tick
            ticker.Start()
            code()
        End Using
        Assert.Empty(unexpected)
        Assert.Empty(answers)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim shown = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        If shown Is Nothing OrElse shown Is answered Then Return
        answered = shown
        Try
            If answers.Count = 0 Then Throw New XunitException("Dialog not expected: " & shown.Text)
            answers.Dequeue()(shown)
        Catch ex As Exception
            unexpected.Add(ex.Message)
            shown.Close()
        End Try
    End Sub

    ''' <summary>Selects the list entries and presses the button.</summary>
    Friend Function Pick(button As String, ParamArray indices() As Integer) As Action(Of Form)
        Return Sub(f)
                   Dim list = Find(Of ListBox)(f).Single()
                   For Each i In indices
                       list.SetSelected(i, True)
                   Next
                   Press(f, button)
               End Sub
    End Function

    ''' <summary>Types into the input box's text, or the file dialog's file name, and presses the button.</summary>
    Friend Function Type(text As String, button As String) As Action(Of Form)
        Return Sub(f)
                   Dim box As Control = Find(Of TextBox)(f).FirstOrDefault()
                   If box Is Nothing Then box = Find(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   box.Text = text
                   Press(f, button)
               End Sub
    End Function

    ''' <summary>Checks that a message box says the text, and closes it.</summary>
    Friend Function Says(text As String) As Action(Of Form)
        Return Sub(f)
                   Dim fields = f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                   Assert.Contains(text, fields.Select(Function(field) TryCast(field.GetValue(f), String)))
                   Press(f, "OK")
               End Sub
    End Function

    Friend Sub Press(f As Form, button As String)
        Find(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
    End Sub

    Friend Function Find(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Dim children = parent.Controls.Cast(Of Control)()
        Return children.OfType(Of T)().Concat(children.SelectMany(Function(c) Find(Of T)(c)))
    End Function

    ''' <summary>Runs the code with a decimal comma in the current culture.</summary>
    Friend Sub InCommaCulture(code As Action)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            code()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>Checks a comma-separated row of numbers, to six decimals.</summary>
    Friend Sub AssertRow(line As String, ParamArray expected() As Double)
        AssertNumbers(expected, line.Split(","c).Select(Function(v) Double.Parse(v)))
    End Sub

    Friend Sub AssertNumbers(expected As IEnumerable(Of Double), actual As IEnumerable(Of Double))
        Assert.Equal(expected, actual, New RoundedComparer)
    End Sub

    Private Class RoundedComparer
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(a As Double, b As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(a - b) < 0.000001
        End Function
        Public Overloads Function GetHashCode(a As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            Return 0
        End Function
    End Class

End Module
