Imports System.Threading

Partial Public Class NETRC

    ''' <summary>
    ''' Delayed calls. The caller returns at once and the callback runs once, after the delay:
    ''' on the UI thread of the given control (or form). With no control it runs where the
    ''' caller's Await would resume (as Logger.REF_POST_DELAYED_LOG does): on the UI thread when
    ''' called from one, else on a worker thread.
    ''' </summary>
    Public Class _THREAD

        Public Shared Sub REF_POST_DELAYED(ByVal CALLBACK_METHOD As Action, ByVal DELAY_IN_MILLISECONDS As Integer, ByVal PARENT_CONTROL As Control)
            Dim CALLER_CONTEXT As SynchronizationContext = SynchronizationContext.Current
            Dim RUN_CALLBACK As SendOrPostCallback =
                Sub(STATE)
                    Try
                        CALLBACK_METHOD()
                    Catch ex As Exception
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    End Try
                End Sub
            Task.Delay(DELAY_IN_MILLISECONDS).ContinueWith(
                Sub(DELAY_TASK)
                    Try
                        If PARENT_CONTROL IsNot Nothing Then
                            ' BeginInvoke queues the call on the thread that owns the control.
                            PARENT_CONTROL.BeginInvoke(RUN_CALLBACK, New Object() {Nothing})
                        ElseIf CALLER_CONTEXT IsNot Nothing Then
                            CALLER_CONTEXT.Post(RUN_CALLBACK, Nothing)
                        Else
                            RUN_CALLBACK(Nothing)
                        End If
                    Catch ex As Exception
                        Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    End Try
                End Sub)
        End Sub

        Public Shared Sub REF_POST_DELAYED(Of T)(ByVal CALLBACK_METHOD As Action(Of T), ByVal CALLBACK_ARGUMENT As T, ByVal DELAY_IN_MILLISECONDS As Integer, ByVal PARENT_CONTROL As Control)
            REF_POST_DELAYED(Sub() CALLBACK_METHOD(CALLBACK_ARGUMENT), DELAY_IN_MILLISECONDS, PARENT_CONTROL)
        End Sub

    End Class

End Class
