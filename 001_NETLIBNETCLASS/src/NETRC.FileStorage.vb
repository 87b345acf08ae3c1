Imports System.IO

Partial Public Class NETRC

    ''' <summary>
    ''' File and folder helpers. Paths may be built with "\" (they are written for Windows);
    ''' the name and folder parts are split on "\" and "/" alike.
    ''' </summary>
    Public Class FileStorage

        Public Class _FILE

            Public Shared Sub REF_DELETE(ByVal FILE_PATH As String)
                File.Delete(FILE_PATH)
            End Sub

            ''' <summary>
            ''' FOLDER_PATH already ends with its separator; the two parts are joined as they are.
            ''' </summary>
            Public Shared Sub REF_DELETE(ByVal FOLDER_PATH As String, ByVal FILE_NAME As String)
                File.Delete(FOLDER_PATH & FILE_NAME)
            End Sub

            Public Shared Function REF_IS_EXISTS(ByVal FILE_PATH As String) As Boolean
                Return File.Exists(FILE_PATH)
            End Function

            ''' <summary>
            ''' The file-name part of a path, without its extension when STRIP_EXTENSION is True.
            ''' </summary>
            Public Shared Function REF_FILENAME(ByVal FILE_PATH As String, ByVal STRIP_EXTENSION As Boolean) As String
                FILE_PATH = Replace(FILE_PATH, "\", Path.DirectorySeparatorChar)
                If STRIP_EXTENSION Then Return Path.GetFileNameWithoutExtension(FILE_PATH)
                Return Path.GetFileName(FILE_PATH)
            End Function

            ''' <summary>
            ''' The extension with its dot, e.g. ".exe"; blank when there is none.
            ''' </summary>
            Public Shared Function REF_EXTENSION(ByVal FILE_PATH As String) As String
                Return Path.GetExtension(Replace(FILE_PATH, "\", Path.DirectorySeparatorChar))
            End Function

            ''' <summary>
            ''' FOLDER_PATH already ends with its separator; the two parts are joined as they are.
            ''' </summary>
            Public Shared Sub REF_WRITE_BYTES_ALL(ByVal FILE_BYTES As Byte(), ByVal FOLDER_PATH As String, ByVal FILE_NAME As String)
                File.WriteAllBytes(FOLDER_PATH & FILE_NAME, FILE_BYTES)
            End Sub

            Public Shared Function REF_TO_BYTE_ARRAY(ByVal FILE_PATH As String) As Byte()
                Return File.ReadAllBytes(FILE_PATH)
            End Function

            ''' <summary>
            ''' Creates an empty text file (an existing one is emptied).
            ''' </summary>
            Public Shared Sub REF_CREATE_TEXTFILE(ByVal FILE_PATH As String)
                File.CreateText(FILE_PATH).Close()
            End Sub

            Public Shared Sub REF_TEXTFILE_WRITE(ByVal FILE_PATH As String, ByVal FILE_TEXT As String, ByVal APPEND As Boolean)
                If APPEND Then
                    File.AppendAllText(FILE_PATH, FILE_TEXT)
                Else
                    File.WriteAllText(FILE_PATH, FILE_TEXT)
                End If
            End Sub

            ''' <summary>
            ''' True when the file exists and is read-only.
            ''' </summary>
            Public Shared Function REF_READONLY(ByVal FILE_PATH As String) As Boolean
                Return File.Exists(FILE_PATH) AndAlso (File.GetAttributes(FILE_PATH) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
            End Function

        End Class

        Public Class _DIRECTORY

            ''' <summary>
            ''' The folder part of a file path, with no trailing separator.
            ''' </summary>
            Public Shared Function REF_PATH(ByVal FILE_PATH As String) As String
                Return Path.GetDirectoryName(Replace(FILE_PATH, "\", Path.DirectorySeparatorChar))
            End Function

            Public Shared Function REF_IS_EXISTS(ByVal FOLDER_PATH As String) As Boolean
                Return Directory.Exists(FOLDER_PATH)
            End Function

            ''' <summary>
            ''' True when the folder exists and is read-only (the same check as
            ''' _FILE.REF_READONLY, for a folder).
            ''' </summary>
            Public Shared Function REF_IS_READ_ONLY(ByVal FOLDER_PATH As String) As Boolean
                Return Directory.Exists(FOLDER_PATH) AndAlso (File.GetAttributes(FOLDER_PATH) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
            End Function

        End Class

    End Class

End Class
