Imports System.Web.Services.Protocols

Public Class LicenceRequestTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance starts listening with no record path, and only its GeneratateLicence reply is
    ''' used here.
    ''' </summary>
    Private ReadOnly standIns As Net.HttpListener = Global.StandIns.StandIns.Start(Nothing)

    <Fact>
    Public Sub TheServerRefusesTheLicenceForTheComputerSent()
        ' The reply is a SOAP fault with status 500. The SOAP client raises it as a SoapException
        ' whose message carries the fault string, and that string names the computer sent.
        Dim refusal As SoapException = Assert.Throws(Of SoapException)(Function() New LicenceRequest().GeneratateLicence("CODE-1", "computer-7"))
        Assert.Contains("computer-7", refusal.Message)
    End Sub

    <Fact>
    Public Sub TheAsynchronousCallHandsTheRefusalToTheCompletedEvent()
        Dim completed As New Threading.ManualResetEvent(False)
        Dim args As GeneratateLicenceCompletedEventArgs = Nothing
        Dim request As New LicenceRequest()
        AddHandler request.GeneratateLicenceCompleted, Sub(sender, e)
                                                           args = e
                                                           completed.Set()
                                                       End Sub
        request.GeneratateLicenceAsync("CODE-1", "computer-8")
        ' The completed event is raised on another thread. The wait is capped at 30 seconds so a
        ' lost reply fails the test instead of hanging it.
        Assert.True(completed.WaitOne(30000))
        Assert.Contains("computer-8", Assert.IsType(Of SoapException)(args.Error).Message)
        ' Reading Result on failed completion arguments throws a wrapper whose InnerException is
        ' that same Error.
        Assert.Same(args.Error, Assert.ThrowsAny(Of Exception)(Function() args.Result).InnerException)
    End Sub

    <Fact>
    Public Sub WithNothingListeningTheCallFailsToConnect()
        Dim request As New LicenceRequest()
        ' Nothing normally listens on port 1, so the connection is refused before any SOAP
        ' exchange.
        request.Url = "http://localhost:1/LicenceRequest.asmx"
        Dim failure As Net.WebException = Assert.Throws(Of Net.WebException)(Function() request.GeneratateLicence("CODE-1", "computer-9"))
        Assert.Equal(Net.WebExceptionStatus.ConnectFailure, failure.Status)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        standIns.Close()
    End Sub
End Class
