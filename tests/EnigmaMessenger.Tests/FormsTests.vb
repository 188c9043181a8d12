' Tests the desktop program through its real forms.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class FormsTests

    <Test>
    Public Sub SplashShowsTitleVersionAndCopyright()
        ' This is a new instance rather than the default one, and it is closed at the end.
        Dim splash As New fp.ENIGMA()
        splash.Show()
        Assert.That(splash.ApplicationTitle.Text, [Is].EqualTo("Enigma Messenger"))
        Assert.That(splash.Version.Text, [Is].EqualTo("Version 1.00"))
        Assert.That(splash.Copyright.Text, [Is].EqualTo("Copyright © 2016"))
        splash.Close()
    End Sub

    <Test>
    Public Sub WelcomeOpensDenigmateAndBackReturns()
        ' Default instances are needed because WELCOME's Button1 shows the default Denigmate,
        ' which this test then inspects.
        Dim welcome = My.MyProject.Forms.WELCOME
        welcome.Show()
        welcome.Button1.PerformClick()
        Dim denigmate = My.MyProject.Forms.Denigmate
        Assert.That(denigmate.Visible, [Is].True)
        Assert.That(welcome.Visible, [Is].False)
        denigmate.Button2.PerformClick()
        Assert.That(welcome.Visible, [Is].True)
        Assert.That(denigmate.Visible, [Is].False)
    End Sub

    <Test>
    Public Sub ExportToTextWritesTheMessageOfTheImage()
        Dim folder = Path.GetDirectoryName(GetType(FormsTests).Assembly.Location)
        ' Deleting any earlier message.txt stops the wait loop from passing on a previous run's
        ' file.
        File.Delete(Path.Combine(folder, "message.txt"))
        Dim message = Text.Encoding.ASCII.GetBytes("meet at noon")
        ' The bytes are a start marker, an empty FF E0 segment of length 4, and a comment whose
        ' length byte is 12 + 2 = 14 for "meet at noon". CByte overflows past 253 message bytes.
        Dim jpeg As New List(Of Byte) From {&HFF, &HD8, &HFF, &HE0, 0, 4, 0, 0, &HFF, &HFE, 0, CByte(message.Length + 2)}
        jpeg.AddRange(message)
        jpeg.AddRange({&HFF, &HD9})
        File.WriteAllBytes(Path.Combine(folder, "de-enigmate.jpg"), jpeg.ToArray())
        ' Runs this assembly's Main under mono in the test folder.
        Dim start As New ProcessStartInfo("mono", """" & GetType(FormsTests).Assembly.Location & """") With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim program = Process.Start(start)
        ' Output is read before WaitForExit, so the redirected pipe cannot block the child.
        Assert.That(program.StandardOutput.ReadToEnd().Trim(), [Is].EqualTo("place it in the working directory named " & folder))
        program.WaitForExit()
        Dim waited = 0
        ' Polls every 200 ms, at most 100 times, because message.txt may appear after the child
        ' exits.
        While Not File.Exists(Path.Combine(folder, "message.txt")) AndAlso waited < 20000
            Threading.Thread.Sleep(200)
            waited += 200
        End While
        ' An existing file may still be being written.
        Threading.Thread.Sleep(200)
        Assert.That(File.ReadAllText(Path.Combine(folder, "message.txt")), [Is].EqualTo("meet at noon"))
    End Sub
End Class

' Run from the program's folder by ExportToTextWritesTheMessageOfTheImage: clicks Denigmate's Export to Text there.
Module ExportToText
    Sub Main()
        Dim denigmate As New fp.Denigmate()
        Console.WriteLine(denigmate.Label3.Text)
        denigmate.Show()
        denigmate.Button1.PerformClick()
    End Sub
End Module
