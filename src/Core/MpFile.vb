Namespace Global.Install.Core
    ''' <summary>
    ''' The payload that the installer carries: a ZIP archive of the program's files.
    ''' </summary>
    Friend Module MpFile
        ''' <summary>
        ''' Returns each file of the payload by its path relative to the install folder.
        ''' </summary>
        Friend Function UnpackPacketFile(ByVal stream As IO.Stream) As Dictionary(Of String, Byte())
            Dim files As New Dictionary(Of String, Byte())
            Using archive As New IO.Compression.ZipArchive(stream, IO.Compression.ZipArchiveMode.Read, True)
                For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                    ' Folders are entries without a name; the files' paths create them.
                    If entry.Name = "" Then Continue For
                    Using content As IO.Stream = entry.Open(), copy As New IO.MemoryStream
                        content.CopyTo(copy)
                        files(entry.FullName) = copy.ToArray()
                    End Using
                Next
            End Using
            Return files
        End Function
    End Module
End Namespace
