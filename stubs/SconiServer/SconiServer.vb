' Stand-in for the server program that commands the radio sender for its clients. Bound to 127.0.0.1
' on the port given, it reads each message "SconiSignal: #<n>Befehl: <command>", records the command
' n times in its log, one line a time (as the sending program's stand-in does), and answers.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Module SconiServer
    ''' <summary>
    ''' Aufruf: SconiServer.exe &lt;Port&gt; [&lt;Log-Datei&gt;]
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim LogDatei As String = If(args.Length > 1, args(1), "sconiserver.log")
        Dim Server As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        Server.Start()
        Console.WriteLine("SconiServer wartet auf 127.0.0.1:" & args(0))
        Do
            Using Client As TcpClient = Server.AcceptTcpClient(), Strom As NetworkStream = Client.GetStream()
                Dim Puffer(4095) As Byte
                Dim Nachricht As String = Encoding.ASCII.GetString(Puffer, 0, Strom.Read(Puffer, 0, Puffer.Length))
                Dim Signal As Match = Regex.Match(Nachricht, "^SconiSignal: #(\d+)Befehl: (.+)$")
                Dim Antwort As String = "Nachricht nicht verstanden: " & Nachricht
                If Signal.Success Then
                    For i As Integer = 1 To CInt(Signal.Groups(1).Value)
                        File.AppendAllText(LogDatei, Signal.Groups(2).Value & vbLf)
                    Next
                    Antwort = "Signal " & Signal.Groups(2).Value & " wurde " & Signal.Groups(1).Value & " mal erfolgreich gesendet"
                End If
                Console.WriteLine(Nachricht & " -> " & Antwort)
                Dim Bytes() As Byte = Encoding.ASCII.GetBytes(Antwort)
                Strom.Write(Bytes, 0, Bytes.Length)
            End Using
        Loop
    End Sub
End Module
