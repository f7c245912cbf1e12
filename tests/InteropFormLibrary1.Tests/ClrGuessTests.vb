Imports System.Threading
Imports ColorProbeValue

''' <summary>The Munsell Data form through its proxy, running clrguess from its output folder, which is copied here.</summary>
Public Class ClrGuessTests
    Implements IDisposable

    Private proxy As Interop.ClrGuess
    Private form As ClrGuess

    Public Sub New()
        UI.Run(Sub()
                   proxy = New Interop.ClrGuess()
                   proxy.Path = AppDomain.CurrentDomain.BaseDirectory
                   proxy.Show()
                   form = Application.OpenForms.OfType(Of ClrGuess)().Last()
               End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Past the output thread's 600 ms read of what clrguess printed, which a close must not cut into.
        Thread.Sleep(1500)
        UI.Run(Sub() proxy.Close())
    End Sub

    Private Function Text(ByVal control As String) As String
        Return UI.Run(Function() Find(Of Control)(form, control).Text)
    End Function

    Private Function CalibrationButtonsEnabled() As Boolean()
        Return UI.Run(Function() {Find(Of Button)(form, "btnSetW").Enabled, Find(Of Button)(form, "btnSetB").Enabled})
    End Function

    ''' <summary>Clicks SET WHITE or SET BLACK, answers its prompt, and sees the mode it sets, with both buttons disabled until the calibration ends.</summary>
    Private Sub Prompt(ByVal button As String, ByVal mode As Integer)
        UI.Post(Sub() Find(Of Button)(form, button).PerformClick())
        Assert.True(UI.AnswerMessageBox())
        Assert.True(UI.WaitFor(Function() proxy.mode = mode))
        Assert.Equal({False, False}, CalibrationButtonsEnabled())
    End Sub

    ''' <summary>Sets mode and Input as the host does, then answers the message box that ends a calibration.</summary>
    Private Sub Calibrate(ByVal mode As Integer, ByVal input As String)
        UI.Run(Sub()
                   proxy.mode = mode
                   proxy.Input = input
               End Sub)
        Assert.True(UI.AnswerMessageBox())
        Assert.Equal(1, proxy.mode)
        Assert.Equal({True, True}, CalibrationButtonsEnabled())
    End Sub

    ''' <summary>What clrguess answers to a g line, from the built-in networks that its settings hold, white and black calibrated as given.</summary>
    Private Shared Function Expected(ByVal counts As Double(), Optional ByVal white As Double() = Nothing, Optional ByVal black As Double() = Nothing) As String
        Dim scaled As Double() = Enumerable.Range(0, 4).Select(
            Function(i)
                Dim scaler As New InputScaler(i, 0)
                If white IsNot Nothing Then scaler.SetMin(white(i), 9.5)
                If black IsNot Nothing Then scaler.SetMax(black(i), 2.5)
                Return scaler.ApplyScale(counts(i))
            End Function).ToArray()
        Return New MunsellGuess().estimateMunsellColor(scaled)
    End Function

    ''' <summary>Sends a g line in mode 4 and waits for its answer, which the output thread reads 600 ms after the write.</summary>
    Private Function Guess(ByVal input As String) As String
        UI.Run(Sub()
                   proxy.mode = 4
                   proxy.Output = ""
                   proxy.Input = input
               End Sub)
        Assert.True(UI.WaitFor(Function() proxy.Output <> "", 3000))
        Return proxy.Output.Trim()
    End Function

    ''' <summary>Sends a reading at a depth as the host does, a few seconds after the last, when the output thread waits again, and waits until the form has logged it.</summary>
    Private Function Reading(ByVal depth As Integer, ByVal input As String) As String
        Thread.Sleep(2000)
        UI.Run(Sub()
                   proxy.Depth = depth
                   proxy.DepthIncreased = 1
               End Sub)
        Dim code As String = Guess(input)
        Assert.True(UI.WaitFor(Function() proxy.DepthIncreased = 0))
        Return code
    End Function

    <Fact>
    Public Sub AReadingComesBackAsOutputAndIsLoggedWithItsDepth()
        Dim first As String = Expected({400, 380, 300, 1100})
        Dim second As String = Expected({300, 150, 100, 600})
        Assert.Equal(first, Reading(1234, "g 400 380 300 1100"))
        Assert.Equal("MUNSELL CODE: " & first, Text("lblMunsell").Trim())
        Assert.Equal({False, False}, CalibrationButtonsEnabled())
        Assert.Equal(second, Reading(1300, "g 300 150 100 600"))
        Assert.Equal({"DEPTH: 012.34 meters,   MUNSELL COLOR: " & first, "DEPTH: 013.00 meters,   MUNSELL COLOR: " & second},
                     Text("OutputBox").Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(line) line.StartsWith("DEPTH")).Select(Function(line) line.Trim()))
    End Sub

    <Fact>
    Public Sub CalibrationShowsItsCountsCalibratesClrguessAndReturnsToIdle()
        Prompt("btnSetW", 2)
        Calibrate(5, "w 120 98 75 300")
        Assert.Equal({"  Red Cal: 120", "Green Cal: 98", " Blue Cal: 75", "Clear Cal: 300"}, {Text("lblRedCalW"), Text("lblGreenCalW"), Text("lblBlueCalW"), Text("lblClearCalW")})
        Prompt("btnSetB", 3)
        Calibrate(6, "b 900 850 700 2400")
        Assert.Equal({"  Red Cal: 900", "Green Cal: 850", " Blue Cal: 700", "Clear Cal: 2400"}, {Text("lblRedCalB"), Text("lblGreenCalB"), Text("lblBlueCalB"), Text("lblClearCalB")})

        Assert.Equal(Expected({400, 380, 300, 1100}, {120, 98, 75, 300}, {900, 850, 700, 2400}), Guess("g 400 380 300 1100"))
    End Sub

    <Fact>
    Public Sub CalibrationCountsOfAShortOrDoubleSpacedMessage()
        Calibrate(5, "w 120  98 75")
        Assert.Equal({"  Red Cal: 120", "Green Cal: ", " Blue Cal: 98", "Clear Cal: 75"}, {Text("lblRedCalW"), Text("lblGreenCalW"), Text("lblBlueCalW"), Text("lblClearCalW")})
        Calibrate(6, "b")
        Assert.Equal({"  Red Cal: ", "Green Cal: ", " Blue Cal: ", "Clear Cal: "}, {Text("lblRedCalB"), Text("lblGreenCalB"), Text("lblBlueCalB"), Text("lblClearCalB")})
    End Sub
End Class
