' Stand-in for PageAsyncTask's constructor taking a Func(Of Task), which Mono lacks: it hands the task
' on through the begin/end constructor.
Public Class PageAsyncTask
    Private ReadOnly handler As Func(Of Task)

    Public Sub New(handler As Func(Of Task))
        Me.handler = handler
    End Sub

    Public Shared Widening Operator CType(pageTask As PageAsyncTask) As System.Web.UI.PageAsyncTask
        Return New System.Web.UI.PageAsyncTask(
            Function(sender, e, callback, state)
                Dim started = pageTask.handler()
                ' Mono ends no task on the request's thread: a failure, not Redirect's abort, is raised here.
                If started.IsFaulted AndAlso Not TypeOf started.Exception.InnerException Is Threading.ThreadAbortException Then
                    started.GetAwaiter().GetResult()
                End If
                started.ContinueWith(Sub(done) callback(done))
                Return started
            End Function,
            Sub(result) DirectCast(result, Task).Wait(), Nothing, Nothing)
    End Operator
End Class
