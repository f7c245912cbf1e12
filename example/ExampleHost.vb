' The example host: does the VB6 host program's part. It creates the proxies that its standard input
' names and acts on each line on the UI thread: Proxy.Name=Value sets a property, ?Proxy.Name prints
' one, and Proxy.Show or Proxy.Close calls that method. When its input ends, it closes what it showed.
Imports System.Collections.Concurrent
Imports System.Threading

Module ExampleHost

    Private ReadOnly lines As New BlockingCollection(Of String)
    Private ReadOnly proxies As New Dictionary(Of String, Object)
    Private ReadOnly shown As New List(Of Object)

    Sub Main()
        Dim reader As New Thread(
            Sub()
                Dim line As String = Console.ReadLine()
                Do While line IsNot Nothing
                    lines.Add(line)
                    line = Console.ReadLine()
                Loop
                lines.CompleteAdding()
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Dim poll As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
        AddHandler poll.Tick, AddressOf ActOnLines
        Application.Run()
    End Sub

    Private Sub ActOnLines(ByVal sender As Object, ByVal e As EventArgs)
        Dim line As String = Nothing
        ' As in the VB6 host, a new proxy's properties are set and its form is shown with no message
        ' handled in between: until then the next line is waited for here.
        Do While lines.TryTake(line, If(proxies.Values.All(AddressOf shown.Contains), 0, Timeout.Infinite))
            Act(line)
        Loop
        If lines.IsCompleted Then
            For Each proxy As Object In shown
                CallByName(proxy, "Close", CallType.Method)
            Next
            Application.Exit()
        End If
    End Sub

    Private Sub Act(ByVal line As String)
        Dim target As String = line.TrimStart("?"c)
        Dim dot As Integer = target.IndexOf("."c)
        Dim equals As Integer = target.IndexOf("="c)
        Dim name As String = target.Substring(0, dot)
        Dim member As String = If(equals < 0, target.Substring(dot + 1), target.Substring(dot + 1, equals - dot - 1))
        If Not proxies.ContainsKey(name) Then proxies(name) = CreateObject("InteropFormLibrary1.Interop." & name)
        Dim proxy As Object = proxies(name)
        If line.StartsWith("?") Then
            Console.WriteLine(CallByName(proxy, member, CallType.Get))
        ElseIf equals >= 0 Then
            CallByName(proxy, member, CallType.Let, target.Substring(equals + 1))
        Else
            CallByName(proxy, member, CallType.Method)
            If member = "Show" Then shown.Add(proxy)
        End If
    End Sub
End Module
