' Stand-in for the outside decoder de-enigmate.exe: in its working directory it reads
' de-enigmate.jpg, takes the message carried in the JPEG's comment segment (FF FE)
' and writes it to message.txt.
Module Program
    Sub Main()
        Dim data = System.IO.File.ReadAllBytes("de-enigmate.jpg")
        Dim pos = 2 ' after the start-of-image marker FF D8
        While pos + 4 <= data.Length AndAlso data(pos) = &HFF
            Dim marker = data(pos + 1)
            Dim length = data(pos + 2) * 256 + data(pos + 3)
            If marker = &HFE Then
                System.IO.File.WriteAllBytes("message.txt", data.Skip(pos + 4).Take(length - 2).ToArray())
                Return
            End If
            If marker = &HDA Then Exit While ' the picture's data starts: no comment before it
            pos += 2 + length
        End While
        Console.Error.WriteLine("de-enigmate.jpg carries no message")
        Environment.ExitCode = 1
    End Sub
End Module
