' Shows a waiting form with an animated sign while one supplied function runs on a background
' thread, then closes the form. A constructor takes either a WorkFunction or a SQLCheckFunction.
' The worker thread calls it, shows an error or warning message box when needed, and records the
' outcome in DialogResultCustom; for the SQL check it also stores the checked instance in
' SQLInstance. The timer tick animates the sign and, unless the start was delayed, launches the
' worker after two animation cycles; a delayed start needs a call to StartDelayedOperation
' instead. The worker sets _isCompleted, which the next tick reads to stop the timer and close the
' form.
Imports System.Threading
Imports System.ComponentModel.ComponentResourceManager
Imports SetupAllComponents.SQL
Imports SetupAllComponents.SQL.ExistingInstances

Public Class frmLongOperation

#Region "Declarations"

    Public Delegate Function WorkFunction() As Common.OperationResult
    Private _workFunction As WorkFunction
    Public Delegate Function SQLCheckFunction() As SQL.ExistingInstances.Instance
    Private _sqlCheckFunction As SQLCheckFunction
    ''' <summary>
    ''' When True, the timer never launches the worker; only StartDelayedOperation does.
    ''' </summary>
    Private _operationStartDelayed As Boolean
    ''' <summary>
    ''' Set when the worker is launched; each start path checks it so it does not launch a second
    ''' thread.
    ''' </summary>
    Private _threadStarted As Boolean
    ''' <summary>
    ''' Stays Ok unless the worker meets an error (Cancel) or the user answers a warning box.
    ''' </summary>
    Public Property DialogResultCustom As MsgBoxResult
    ''' <summary>
    ''' Written by the worker thread and polled by the timer on the UI thread.
    ''' </summary>
    Private _isCompleted As Boolean = False


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Falls back to a built-in text when the description is null or empty.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal work As WorkFunction, ByVal delayOperation As Boolean)
        InitializeComponent()

        _operationStartDelayed = delayOperation
        _workFunction = work

        If Not String.IsNullOrEmpty(description) Then
            lblDescription.Text = description
        Else
            lblDescription.Text = "Выполняется операция, подождите..."
        End If
    End Sub
    ''' <summary>
    ''' Same as the other constructor, but the worker calls this check, and _workFunction stays
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal work As SQLCheckFunction, ByVal delayOperation As Boolean)
        InitializeComponent()

        _operationStartDelayed = delayOperation
        _sqlCheckFunction = work

        If Not String.IsNullOrEmpty(description) Then
            lblDescription.Text = description
        Else
            lblDescription.Text = "Выполняется операция, подождите..."
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Set by the worker only on the SQL-check path.
    ''' </summary>
    Public Property SQLInstance As Instance
    Public Sub StartDelayedOperation()
        ' Does nothing unless the form was built with delayOperation True, and ignores later calls
        ' once the thread is started.
        If _operationStartDelayed And Not _threadStarted Then
            _threadStarted = True
            Dim SignThread As New Thread(AddressOf _threadFunction)
            SignThread.Start()
        End If
    End Sub
    Private Sub tmrSign_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSign.Tick
        ' Static locals keep the frame index and the count of completed cycles across ticks.
        Static i As Integer
        Static loop_ctr As Integer

        ' With 4 images, ticks 1 to 4 show frames 0 to 3, and tick 5 wraps i to 0 and counts one
        ' loop.
        If i > imlSign.Images.Count - 1 Then
            i = 0
            loop_ctr += 1

            ' loop_ctr first exceeds 1 on the ninth tick with 4 images, so the worker starts only
            ' after two full cycles have been shown.
            If loop_ctr > 1 And Not _threadStarted And Not _operationStartDelayed Then
                Dim SignThread As New Thread(AddressOf _threadFunction)
                SignThread.Start()
                _threadStarted = True
            End If
        End If

        pbSign.Image = imlSign.Images(i)
        i = i + 1

        ' The form closes on the first tick after the worker sets the flag, because the worker
        ' never closes it.
        If _isCompleted Then
            tmrSign.Stop()
            Me.Close()
        End If
    End Sub

    Private Sub _threadFunction()
        _isCompleted = False
        DialogResultCustom = MsgBoxResult.Ok

        If _workFunction IsNot Nothing Then
            Dim result As Common.OperationResult = _workFunction.Invoke
            ' Success leaves the result as Ok.
            Select Case result.Result
                Case Common.OperationResult.ResultType.Success

                Case Common.OperationResult.ResultType.Error
                    ' SendToBack runs on the UI thread through Invoke, before the message box is
                    ' shown from this worker thread.
                    Me.Invoke(MeSendToBackSub)
                    MsgBox(result.Description & _
                                                        vbCrLf & _
                                                        "Нажмите кнопку ""OK"" для возврата", _
                                                        MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Ошибка")
                    DialogResultCustom = MsgBoxResult.Cancel
                Case Common.OperationResult.ResultType.Warning
                    Me.Invoke(MeSendToBackSub)
                    ' The OK or Cancel answer to the warning box becomes the result.
                    DialogResultCustom = MsgBox(result.Description & _
                                                        vbCrLf & _
                                                        "Нажмите кнопку ""OK"" для подтверждения операции или кнопку ""Отмена"" для возврата", _
                                                        MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "Предупреждение")

            End Select

        ElseIf _sqlCheckFunction IsNot Nothing Then
            Dim checkedInstance As Instance = _sqlCheckFunction.Invoke
            SQLInstance = checkedInstance
            ' An error takes precedence, and a warning is checked only when IsError is False.
            If checkedInstance.IsError Then
                Me.Invoke(MeSendToBackSub)
                MsgBox(checkedInstance.ErrorDescription & _
                                                        vbCrLf & _
                                                        "Нажмите кнопку ""OK"" для возврата", _
                                                        MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Ошибка")
                DialogResultCustom = MsgBoxResult.Cancel
            Else
                If checkedInstance.IsWarning Then
                    Me.Invoke(MeSendToBackSub)
                    DialogResultCustom = MsgBox(checkedInstance.WarningDescription & _
                                                        vbCrLf & _
                                                        "Нажмите кнопку ""OK"" для подтверждения операции или кнопку ""Отмена"" для возврата", _
                                                        MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "Предупреждение")
                End If
            End If
        End If

        ' Set last, after any message box is closed, so the form stays open while the user
        ' answers.
        _isCompleted = True
    End Sub

    Public Delegate Sub MeSendToBack()
    Private Sub _MeSendToBack()
        MyBase.SendToBack()
    End Sub
    ''' <summary>
    ''' The same delegate instance serves every Invoke call above.
    ''' </summary>
    Private MeSendToBackSub As New MeSendToBack(AddressOf _MeSendToBack)

#End Region

End Class
