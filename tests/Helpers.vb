Imports System.Reflection
Imports Xunit

' Windows Forms wants one thread: the game tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The base of each game's tests: opens its Form1 as the start does, and after each test
''' closes it, answering Yes to whatever its closing asks.
''' </summary>
Public MustInherit Class GameTest
    Implements IDisposable
    Private ReadOnly opened As New List(Of Form)
    Private watchdog As Timer
    ''' <summary>Boxes that no step of the test answered: closed, and the test fails.</summary>
    Private ReadOnly unanswered As New List(Of String)

    ''' <summary>Creates a game's Form1 as its start does, and shows it so clicks work.</summary>
    Protected Function Open(Of T As {Form, New})() As T
        Dim game As New T()
        opened.Add(game)
        If watchdog Is Nothing Then
            watchdog = New Timer With {.Interval = 1000}
            AddHandler watchdog.Tick, Sub() If answering = 0 Then unanswered.AddRange(CloseBoxes({DialogResult.OK}))
            watchdog.Start()
        End If
        game.Show()
        Application.DoEvents()
        Return game
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each game In opened
            Boxes(Sub() game.Dispose(), DialogResult.Yes)
        Next
        watchdog?.Dispose()
        Assert.Empty(unanswered)
    End Sub
End Class

''' <summary>
''' What the game tests share: reaching a form's private members, clicking its controls, and
''' answering the message boxes a job shows.
''' </summary>
Public Module Helpers
    Friend answering As Integer
    Private Const Members As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>A private field, or the property a WithEvents field compiles to.</summary>
    Public Function GetF(target As Object, name As String) As Object
        Dim type As Type = target.GetType()
        Do
            Dim field = type.GetField(name, Members Or BindingFlags.DeclaredOnly)
            If field IsNot Nothing Then Return field.GetValue(target)
            Dim prop = type.GetProperty(name, Members Or BindingFlags.DeclaredOnly)
            If prop IsNot Nothing Then Return prop.GetValue(target)
            type = type.BaseType
        Loop
    End Function

    Public Sub SetF(target As Object, name As String, value As Object)
        Dim field = target.GetType().GetField(name, Members)
        If field IsNot Nothing Then field.SetValue(target, value) Else target.GetType().GetProperty(name, Members).SetValue(target, value)
    End Sub

    Public Function CallM(target As Object, name As String, ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, Members).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>A private button of a form, by its field's name.</summary>
    Public Function Btn(target As Object, name As String) As Button
        Return CType(GetF(target, name), Button)
    End Function

    ''' <summary>The items of a private list, whatever their type.</summary>
    Public Function Items(list As Object) As List(Of Object)
        Return CType(list, IEnumerable).Cast(Of Object).ToList()
    End Function

    ''' <summary>Clicks a control through its own wiring: a button's PerformClick, else OnClick.</summary>
    Public Sub Click(control As Control)
        If TypeOf control Is Button Then
            DirectCast(control, Button).PerformClick()
        Else
            CallM(control, "OnClick", EventArgs.Empty)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>The controls of a type below a container, at any depth.</summary>
    Public Function AllOf(Of T As Control)(parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then found.Add(DirectCast(child, T))
            found.AddRange(AllOf(Of T)(child))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Runs an action and answers each message box it shows with the next of the answers (the
    ''' last one repeats; OK by default). Returns each box as "caption|text".
    ''' </summary>
    Public Function Boxes(action As Action, ParamArray answers() As DialogResult) As List(Of String)
        Dim shown As New List(Of String)
        Dim ticker As New Timer With {.Interval = 20}
        AddHandler ticker.Tick, Sub() shown.AddRange(CloseBoxes(If(answers.Length = 0, {DialogResult.OK}, answers), shown.Count))
        answering += 1
        ticker.Start()
        Try
            action()
        Finally
            ticker.Dispose()
            answering -= 1
        End Try
        Return shown
    End Function

    ''' <summary>Closes the open message boxes with the answers, from the given count on.</summary>
    Friend Function CloseBoxes(answers() As DialogResult, Optional count As Integer = 0) As List(Of String)
        Dim closed As New List(Of String)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name <> "MessageBoxForm" OrElse Not box.Visible Then Continue For
            closed.Add(box.Text & "|" & CStr(GetF(box, "msgbox_text")))
            box.DialogResult = answers(Math.Min(count + closed.Count, answers.Length) - 1)
            box.Close()
        Next
        Return closed
    End Function
End Module
