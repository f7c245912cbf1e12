Imports System.Threading

''' <summary>The example host, started as the README starts it, in a process of its own.</summary>
Public Class ExampleHostTests

    <Fact>
    Public Sub TheMunsellDataFormClosesAndTheHostGoesOn()
        Dim start As New ProcessStartInfo("mono", "ExampleHost.exe") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            .RedirectStandardInput = True,
            .RedirectStandardOutput = True,
            .UseShellExecute = False}
        Using host As Process = Process.Start(start)
            host.StandardInput.WriteLine("ClrGuess.Path=" & AppDomain.CurrentDomain.BaseDirectory)
            host.StandardInput.WriteLine("ClrGuess.Show")
            host.StandardInput.WriteLine("ClrGuess.mode=4")
            Thread.Sleep(2000)
            ' A reading just before the close: the output thread, asleep before it reads the answer, must leave the closed pipes alone.
            host.StandardInput.WriteLine("ClrGuess.Input=g 400 380 300 1100")
            Thread.Sleep(200)
            host.StandardInput.WriteLine("ClrGuess.Close")
            ' The output thread sees the close when its 10 s wait ends.
            Thread.Sleep(12000)
            host.StandardInput.WriteLine("?ClrGuess.mode")
            host.StandardInput.Close()
            Assert.Equal("4", host.StandardOutput.ReadToEnd().Trim())
            host.WaitForExit()
            Assert.Equal(0, host.ExitCode)
        End Using
    End Sub
End Class
