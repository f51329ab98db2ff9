' Stand-in for the vendor's web server, which can't be had. It listens on this machine at the
' address the program's settings default to, serves a file it holds in its own folder when asked
' for one (the repair's downloads), and refuses every other request (trial, registration,
' update) with 403, so the program's trial check stays in force.
Imports System.IO
Imports System.Net

Module ServerStandIn
    Sub Main(ByVal args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://localhost:8765/")
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Serving " & folder & " at " & prefix)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim name As String = Path.GetFileName(context.Request.Url.AbsolutePath)
            If name.Length > 0 AndAlso File.Exists(Path.Combine(folder, name)) Then
                Dim content As Byte() = File.ReadAllBytes(Path.Combine(folder, name))
                context.Response.OutputStream.Write(content, 0, content.Length)
            Else
                context.Response.StatusCode = 403
            End If
            Console.WriteLine(context.Response.StatusCode & " " & context.Request.Url.PathAndQuery)
            context.Response.Close()
        Loop
    End Sub
End Module
