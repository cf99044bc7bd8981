''' <summary>
''' Copies an embedded resource of the running assembly byte for byte into a file on disk.
''' </summary>
Module Resource

    Public Sub SaveToDisk(resourceName As String, fileName As String)

        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        For Each resName In asm.GetManifestResourceNames()

            ' Matches by case-insensitive substring, so the first manifest name containing
            ' resourceName wins.
            If resName.ToLower().IndexOf(resourceName.ToLower()) <> -1 Then

                Using s As System.IO.Stream = asm.GetManifestResourceStream(resName)

                    If s IsNot Nothing Then

                        Using r As System.IO.BinaryReader = New System.IO.BinaryReader(s)

                            Dim data() As Byte = r.ReadBytes(s.Length)

                            ' FileMode.Create replaces any existing file at fileName.
                            Using fs As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Create)

                                Using w As System.IO.BinaryWriter = New System.IO.BinaryWriter(fs)

                                    w.Write(data)

                                End Using

                            End Using

                        End Using

                    End If

                End Using

                ' Only the first match is handled, even when its stream is Nothing; with no match
                ' no file is written.
                Exit For

            End If

        Next

    End Sub

End Module
