' STAND-IN, not the real services: the maker's feedback service and licence server can't be had,
' so this program answers for both on this machine, at the addresses that the library's settings
' name by default. The feedback service records each SendFeedback call's fields (appended to the
' file named as the first argument, else printed) and answers with the empty response. The licence
' server always refuses: it answers each GeneratateLicence request with a SOAP fault, and issues no
' licence.

Imports <xmlns:s="http://schemas.xmlsoap.org/soap/envelope/">

Public Module StandIns
    Public Const Prefix As String = "http://localhost:8731/"

    Sub Main(ByVal args() As String)
        Start(If(args.Length > 0, args(0), Nothing))
        Console.WriteLine("Stand-ins listening on " & Prefix)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts listening; closing the listener that it returns stops the stand-ins.</summary>
    Public Function Start(ByVal recordPath As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add(Prefix)
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Serve(listener, recordPath))
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener, ByVal recordPath As String)
        Do While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Answer(context, recordPath)
            Catch ex As Exception
                context.Response.StatusCode = 400
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal recordPath As String)
        Dim request As XElement = XDocument.Load(context.Request.InputStream).<s:Envelope>.<s:Body>.Elements().First()
        Dim body As XElement
        Select Case request.Name.LocalName
            Case "SendFeedback"
                Dim fields As String = String.Join(vbTab, request.Elements().Select(Function(field) field.Value))
                If recordPath Is Nothing Then
                    Console.WriteLine(fields)
                Else
                    IO.File.AppendAllText(recordPath, fields & Environment.NewLine)
                End If
                body = New XElement(request.Name.Namespace + "SendFeedbackResponse")
            Case "GeneratateLicence"
                Dim licenceCode As String = request.Elements().First(Function(field) field.Name.LocalName = "licenceCode").Value
                Dim computerName As String = request.Elements().First(Function(field) field.Name.LocalName = "computerName").Value
                context.Response.StatusCode = 500
                body = <s:Fault>
                           <faultcode>s:Server</faultcode>
                           <faultstring>The licence <%= licenceCode %> for computer <%= computerName %> is refused.</faultstring>
                           <detail/>
                       </s:Fault>
            Case Else
                context.Response.StatusCode = 404
                Return
        End Select
        context.Response.ContentType = "text/xml; charset=utf-8"
        Dim envelope As XElement = <s:Envelope><s:Body><%= body %></s:Body></s:Envelope>
        envelope.Save(context.Response.OutputStream)
    End Sub
End Module
