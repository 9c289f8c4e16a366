Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs test steps on one thread with a message loop, where VB's default form instances live, and
''' answers the modal windows that the steps open.
''' </summary>
Public Module Ui

    Private _Invoker As Control
    Private ReadOnly _Lock As New Object

    ''' <summary>
    ''' Runs action on the UI thread and waits for it; an exception in it is thrown here.
    ''' </summary>
    Public Sub Run(ByVal action As Action)
        SyncLock _Lock
            If _Invoker Is Nothing Then
                Dim ready As New ManualResetEvent(False)
                Dim uiThread As New Thread(Sub()
                                               _Invoker = New Control()
                                               _Invoker.CreateControl()
                                               ready.Set()
                                               Do
                                                   Application.Run()
                                               Loop
                                           End Sub)
                uiThread.SetApartmentState(ApartmentState.STA)
                uiThread.IsBackground = True
                uiThread.Start()
                ready.WaitOne()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        _Invoker.Invoke(New MethodInvoker(Sub()
                                              Try
                                                  action()
                                              Catch ex As Exception
                                                  failure = ex
                                              End Try
                                          End Sub))
        If failure IsNot Nothing Then
            ExceptionDispatchInfo.Capture(failure).Throw()
        End If
    End Sub

    ''' <summary>
    ''' Pumps messages until condition holds; False after the timeout.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 15) As Boolean
        Dim limit As DateTime = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > limit Then
                Return False
            End If
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Calls answer with the next open window whose type is named typeName, from a timer that also
    ''' runs inside modal loops. Call it on the UI thread before the step that opens the window.
    ''' </summary>
    Public Function WhenOpens(ByVal typeName As String, ByVal answer As Action(Of Form)) As System.Windows.Forms.Timer
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = typeName AndAlso f.Visible Then
                                           timer.Stop()
                                           answer(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>
    ''' Answers the next message box with result and returns a function that gives its text.
    ''' </summary>
    Public Function AnswerMessageBox(ByVal result As DialogResult) As Func(Of String)
        Dim text As String = Nothing
        WhenOpens("MessageBoxForm", Sub(f)
                                        text = CStr(Field(f, "msgbox_text"))
                                        f.DialogResult = result
                                    End Sub)
        Return Function() text
    End Function

    ''' <summary>
    ''' Answers the next open or save dialog of dialog with fileName, typed into its file name box.
    ''' </summary>
    Public Sub AnswerFileDialog(ByVal dialog As FileDialog, ByVal fileName As String)
        WhenOpens("DialogForm", Sub(f)
                                    DirectCast(Field(dialog, "fileNameComboBox"), ComboBox).Text = fileName
                                    DirectCast(Field(dialog, "openSaveButton"), Button).PerformClick()
                                End Sub)
    End Sub

    ''' <summary>
    ''' Reads a private field, e.g. a form's control or a designer field.
    ''' </summary>
    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim t As Type = target.GetType()
        Do
            Dim fi As FieldInfo = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            If fi IsNot Nothing Then
                Return fi.GetValue(target)
            End If
            t = t.BaseType
        Loop While t IsNot Nothing
        Throw New MissingFieldException(target.GetType().Name, name)
    End Function

    ''' <summary>
    ''' Calls a private method, e.g. an event handler.
    ''' </summary>
    Public Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

End Module
