' Stand-in for the System.IO.File and System.IO.Directory calls the program makes off Windows: its paths
' use "\" as separator, which MONO_IOMAP=all maps only for streams, so these turn "\" into "/" first.
' They work through FileInfo and DirectoryInfo (System.IO.File here would be this class).

Namespace Global.System.IO

    Friend NotInheritable Class File
        Private Shared Function Info(path As String) As FileInfo
            Return New FileInfo(path.Replace("\", "/"))
        End Function

        Public Shared Function Exists(path As String) As Boolean
            Return Not String.IsNullOrEmpty(path) AndAlso Info(path).Exists
        End Function

        Public Shared Sub Copy(sourceFileName As String, destFileName As String, overwrite As Boolean)
            Info(sourceFileName).CopyTo(destFileName.Replace("\", "/"), overwrite)
        End Sub

        Public Shared Sub Move(sourceFileName As String, destFileName As String)
            Info(sourceFileName).MoveTo(destFileName.Replace("\", "/"))
        End Sub

        Public Shared Sub Delete(path As String)
            Info(path).Delete()
        End Sub

        Public Shared Function ReadAllBytes(path As String) As Byte()
            Using s = Info(path).OpenRead(), m As New MemoryStream
                s.CopyTo(m)
                Return m.ToArray()
            End Using
        End Function
    End Class

    Friend NotInheritable Class Directory
        Public Shared Function Exists(path As String) As Boolean
            Return Not String.IsNullOrEmpty(path) AndAlso New DirectoryInfo(path.Replace("\", "/")).Exists
        End Function

        Public Shared Function CreateDirectory(path As String) As DirectoryInfo
            Dim d As New DirectoryInfo(path.Replace("\", "/"))
            d.Create()
            Return d
        End Function
    End Class

End Namespace
