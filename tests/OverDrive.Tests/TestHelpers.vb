Imports System.Reflection
Imports System.Linq

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the main window through the program's own start and reaches its private members.
''' </summary>
Public Module TestHelpers

    ''' <summary>
    ''' Matches instance members of any access, so private designer fields and event handlers can be
    ''' read and called; shared members are not matched.
    ''' </summary>
    Private Const AnyMember As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Function StartMainWindow() As Form
        ' The application class is looked up by name in the assembly that holds frmMain. Passing
        ' True to CreateInstance lets it be built even when its constructor is not public.
        Dim appType As Type = GetType(_OverDrive.frmMain).Assembly.GetType("_OverDrive.My.MyApplication")
        Dim app As Object = Activator.CreateInstance(appType, True)
        ' OnCreateMainForm must run first, because it is what sets the MainForm property read on
        ' the next line.
        appType.GetMethod("OnCreateMainForm", AnyMember).Invoke(app, Nothing)
        Dim form As Form = CType(appType.GetProperty("MainForm", AnyMember).GetValue(app), Form)
        form.Show()
        ' Pumping pending messages once lets Load and the first layout finish before a test
        ' inspects any control.
        Application.DoEvents()
        Return form
    End Function

    Public Function Ctl(form As Form, name As String) As Control
        Return CType(GetField(form, name), Control)
    End Function

    ''' <summary>
    ''' Fields are tried before properties, so controls declared WithEvents, which VB exposes as
    ''' properties, are still found. A name that matches neither throws NullReferenceException.
    ''' </summary>
    Public Function GetField(target As Object, name As String) As Object
        Dim field As FieldInfo = target.GetType().GetField(name, AnyMember)
        If field IsNot Nothing Then Return field.GetValue(target)
        Return target.GetType().GetProperty(name, AnyMember).GetValue(target)
    End Function

    Public Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, AnyMember).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Reflection wraps anything the method throws in TargetInvocationException, and rethrowing the
    ''' inner exception lets tests assert on the program's own exception type. An overloaded name
    ''' makes GetMethod throw AmbiguousMatchException.
    ''' </summary>
    Public Function CallMember(target As Object, name As String, ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, AnyMember).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Click(form As Form, button As MouseButtons, controlName As String, Optional down As Boolean = True)
        ' For example, "fraIfaceReverb" with down True calls fraIfaceReverb_MouseDown, passing the
        ' control as sender and one click at (1, 1).
        Dim handlerName As String = controlName & If(down, "_MouseDown", "_MouseUp")
        CallMember(form, handlerName, Ctl(form, controlName), New MouseEventArgs(button, 1, 1, 1, 0))
    End Sub

End Module

''' <summary>
''' Runs an action of the program that ends in message boxes, closing each box as it opens (a
''' closed box answers neither Yes nor OK). whileRunning runs once, at the first moment the
''' program lets events through.
''' </summary>
Public Class DialogCloser
    ''' <summary>
    ''' The timer's Tick only fires while messages are pumped, such as inside a modal box's loop
    ''' during action. The result is how many boxes were closed.
    ''' </summary>
    Public Shared Function Run(action As Action, Optional whileRunning As Action = Nothing) As Integer
        Dim closed As Integer = 0
        Using timer As New Timer With {.Interval = 10}
            AddHandler timer.Tick, Sub()
                                       ' whileRunning is cleared after its first call, so later
                                       ' ticks skip it.
                                       If whileRunning IsNot Nothing Then whileRunning() : whileRunning = Nothing
                                       ' OpenForms is copied first because closing a form changes
                                       ' the collection while it is being walked.
                                       For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If openForm.GetType().Name.Contains("MessageBox") Then openForm.Close() : closed += 1
                                       Next
                                   End Sub
            timer.Start()
            action()
            ' Stopping straight after action returns means no tick can close a window opened
            ' later.
            timer.Stop()
        End Using
        Return closed
    End Function
End Class
