Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices

Partial Public Class NETRC

    ''' <summary>
    ''' Where the application runs from and who called whom. The Logger uses these to place
    ''' its log folder and to title its entries.
    ''' </summary>
    Public Class _APP

        ''' <summary>
        ''' The application folder, with no trailing slash.
        ''' </summary>
        Public Shared Function REF_PATH() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        End Function

        ''' <summary>
        ''' The file name of the running exe, e.g. "talvedexBRIBELIO.exe".
        ''' </summary>
        Public Shared Function REF_EXENAME() As String
            Dim ENTRY_ASSEMBLY As Assembly = Assembly.GetEntryAssembly()
            If ENTRY_ASSEMBLY Is Nothing Then Return AppDomain.CurrentDomain.FriendlyName
            Return Path.GetFileName(ENTRY_ASSEMBLY.Location)
        End Function

        ''' <summary>
        ''' The method DEPTH frames above the method that calls this one: 1 is that method's
        ''' caller. Blank when the stack is not that deep.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function REF_CALLER_NAME(ByVal DEPTH As Integer) As String
            Dim CALLER_FRAME As New StackFrame(DEPTH + 1, False)
            If CALLER_FRAME.GetMethod Is Nothing Then Return ""
            Return CALLER_FRAME.GetMethod.Name
        End Function

        ''' <summary>
        ''' The source file of that frame; blank when no debug symbols tell it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function REF_CALLER_FILE(ByVal DEPTH As Integer) As String
            Dim CALLER_FRAME As New StackFrame(DEPTH + 1, True)
            Return If(CALLER_FRAME.GetFileName, "")
        End Function

        ''' <summary>
        ''' The source line of that frame; blank when no debug symbols tell it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function REF_CALLER_FILE_LINE(ByVal DEPTH As Integer) As String
            Dim CALLER_FRAME As New StackFrame(DEPTH + 1, True)
            If CALLER_FRAME.GetFileLineNumber <= 0 Then Return ""
            Return CStr(CALLER_FRAME.GetFileLineNumber)
        End Function

    End Class

End Class
