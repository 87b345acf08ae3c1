Partial Public Class Toolkit
    ''' <summary>
    ''' Checks on single values. It inherits _ARRAY so that VariableChecks.VAR_EMPTY and
    ''' _ARRAY.VAR_EMPTY are one method, and files importing both classes see no ambiguity.
    ''' </summary>
    Public Class VariableChecks
        Inherits _ARRAY

        ''' <summary>
        ''' False for Nothing, DBNull and a value type left at its default (0, False,
        ''' FontStyle.Regular, PixelFormat.Undefined, Date.MinValue, Color.Empty); True otherwise,
        ''' blank strings included.
        ''' </summary>
        Public Shared Function VAR_ISSET(ByVal VALUE As Object) As Boolean
            If VALUE Is Nothing OrElse IsDBNull(VALUE) Then Return False
            If VALUE.GetType.IsValueType AndAlso VALUE.Equals(Activator.CreateInstance(VALUE.GetType)) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Returns REPLACEMENT when VALUE is not set (see VAR_ISSET), otherwise VALUE.
        ''' </summary>
        Public Shared Function VAR_REPLACE_NULL(ByVal VALUE As Object, ByVal REPLACEMENT As Object) As Object
            If VAR_ISSET(VALUE) Then Return VALUE
            Return REPLACEMENT
        End Function

        ''' <summary>
        ''' Full type name, such as "System.String[]"; "" for Nothing.
        ''' </summary>
        Public Shared Function VAR_TYPE(ByVal VALUE As Object) As String
            If VALUE Is Nothing Then Return ""
            Return VALUE.GetType.FullName
        End Function

        Public Shared Function VAR_IS_DATETIME(ByVal VALUE As Object) As Boolean
            Return TypeOf VALUE Is DateTime
        End Function

    End Class
End Class
