Partial Public Class Toolkit
    Partial Public Class _ARRAY
        Partial Public Class MAPPED_ARRAY

            Friend TOTAL_RECORD_COUNT As Long = 0

            ''' <summary>
            ''' For a map made from a server response by NETCC._HTTP_BRIDGE: the number of records
            ''' in this page's DATA (0 ends a paged import). Not VAR_COUNT, which counts keys.
            ''' </summary>
            Public ReadOnly Property VAR_TOTAL_RECORD As Long
                Get
                    Return TOTAL_RECORD_COUNT
                End Get
            End Property

        End Class
    End Class
End Class
