Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class _SYNC
#Region "SYNCHRONIZE_CUSTOMER_SHIFT"
            Partial Public Class _SHIFT
                ''' <summary>
                ''' Takes the same callback, progress, parent form and retry count parameters as the
                ''' sales synchronizer, so both are started the same way.
                ''' </summary>
                Public Shared Async Sub CUS_SYNCHRONIZER(ByVal CALLBACK_HANDLER As Action(Of Exception) _
                                              , ByVal PROGRESS_HANDLER As Action(Of String, String, DateTime) _
                                              , ByVal PARENT_FORM As Form _
                                              , ByVal RETRY_COUNT As Integer)
                End Sub

            End Class
#End Region
        End Class
    End Class
End Class
