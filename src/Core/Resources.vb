Namespace Global.Install.Core
    ''' <summary>
    ''' Reads the resources embedded in the exe by their manifest names.
    ''' </summary>
    Friend Module Resources
        Friend Function GetFile(ByVal name As String) As Byte()
            Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(name), copy As New IO.MemoryStream
                stream.CopyTo(copy)
                Return copy.ToArray()
            End Using
        End Function

        Friend Function GetIcon(ByVal name As String) As Icon
            Return New Icon(New IO.MemoryStream(GetFile(name)))
        End Function

        Friend Function GetBitmap(ByVal name As String) As Bitmap
            ' A Bitmap reads its stream as long as it lives, so the stream stays open.
            Return New Bitmap(New IO.MemoryStream(GetFile(name)))
        End Function
    End Module
End Namespace
