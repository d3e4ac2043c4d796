' Stand-in for the two web servers that kawalcorona.vb calls (the network check and the
' data API): listens on http://127.0.0.1:<port>/ and answers every GET with the bytes of
' the JSON file named on its command line.
' Usage: Stub.exe <port> <file.json>
Imports System.IO
Imports System.Net
Imports System.Threading

Public Module Server

    Sub Main(args As String())
        Start(CInt(args(0)), args(1))
        Console.WriteLine("Serving " & args(1) & " on http://127.0.0.1:" & args(0) & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Starts answering in the background; closing the listener stops it.
    Public Function Start(port As Integer, path As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim answering As New Thread(Sub() Answer(listener, path)) With {.IsBackground = True}
        answering.Start()
        Return listener
    End Function

    Private Sub Answer(listener As HttpListener, path As String)
        Try
            While True
                Dim context = listener.GetContext()
                Dim body = File.ReadAllBytes(path)
                context.Response.ContentType = "application/json"
                context.Response.OutputStream.Write(body, 0, body.Length)
                context.Response.Close()
            End While
        Catch closed As HttpListenerException
        End Try
    End Sub

End Module
