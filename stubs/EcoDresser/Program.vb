' Stand-in for the EcoDresser dress-up tool. Started with "-bundle:<window handle>", it reads the
' character export from its standard input to the end and writes it to received.edfx beside
' itself. (The real tool answers with WM_COPYDATA to that window; no other process can send a
' window message to a Mono window.)
Module Program
    Sub Main()
        Dim text As String = Console.In.ReadToEnd()
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "received.edfx"), text)
    End Sub
End Module
