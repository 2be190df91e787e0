Namespace Global.Install.Core
    ''' <summary>
    ''' The wizard's texts, read from the key=value files embedded in the exe, one a language.
    ''' </summary>
    Friend Module Localization
        ''' <summary>
        ''' "" follows the system's UI language (German where it is German, else English), "en"
        ''' and "de" pick one.
        ''' </summary>
        Friend Language As String = ""

        Private LoadedLanguage As String
        Private Texts As Dictionary(Of String, String)

        Friend Function GetString(ByVal key As String) As String
            Dim wanted As String = Language
            If wanted = "" Then wanted = If(Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "de", "de", "en")
            If wanted <> LoadedLanguage Then
                Texts = New Dictionary(Of String, String)
                Using reader As New IO.StreamReader(New IO.MemoryStream(Resources.GetFile("Install.Lang." & wanted & ".txt")))
                    Do While reader.Peek() >= 0
                        Dim line As String = reader.ReadLine()
                        Dim split As Integer = line.IndexOf("="c)
                        If split > 0 Then Texts(line.Substring(0, split)) = line.Substring(split + 1)
                    Loop
                End Using
                LoadedLanguage = wanted
            End If
            Return Texts(key)
        End Function
    End Module
End Namespace
