Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class _SYNC
            Partial Public Class _SALES

            End Class

        End Class

    End Class

End Class
