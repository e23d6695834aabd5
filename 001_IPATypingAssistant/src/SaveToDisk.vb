''' <summary>
''' Copies an embedded manifest resource out to a file on disk. It scans the assembly's resource
''' names in order, writes the first one whose name contains the given text (ignoring case), and
''' then stops; if no name matches, no file is written.
''' </summary>
Public Class SaveToDisk
    Public Shared Sub ExtractResourceToFile(ByVal resourceName As String, ByVal fileName As String)
        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim _names As String() = assem.GetManifestResourceNames()
        For Each _name As String In _names
            ' This is a substring match, so a short search text can match a longer resource name
            ' that happens to come first.
            If _name.ToLower().IndexOf(resourceName.ToLower()) <> -1 Then
                Using stream As System.IO.Stream = assem.GetManifestResourceStream(_name)
                    If stream IsNot Nothing Then
                        Using reader As System.IO.BinaryReader = New System.IO.BinaryReader(stream)
                            Dim buffer As Byte() = reader.ReadBytes(CInt(stream.Length))
                            ' FileMode.Create overwrites any existing file at fileName.
                            Using fileStream As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Create)
                                Using writer As System.IO.BinaryWriter = New System.IO.BinaryWriter(fileStream)
                                    writer.Write(buffer)
                                End Using
                            End Using
                        End Using
                    End If
                End Using
                ' The loop ends after the first match even when its stream was Nothing.
                Exit For
            End If
        Next
    End Sub

End Class
