Imports System.ServiceModel

Namespace Global.TelsaRen.Obfusasm.WCFServices

    ''' <summary>
    ''' The feedback service's contract.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFeedbackService
        ''' <summary>
        ''' Under WCF's default request and reply, each call sends one SOAP message whose body
        ''' element is SendFeedback, with the five arguments as child elements in this order.
        ''' </summary>
        <OperationContract()>
        Sub SendFeedback(ByVal product As String, ByVal version As String, ByVal email As String, ByVal name As String, ByVal message As String)
    End Interface

    ''' <summary>
    ''' Sends feedback to the feedback service named by the setting Obfusasm_WCFServices_Feedback.
    ''' </summary>
    Public Class FeedbackClient
        Inherits ClientBase(Of IFeedbackService)
        Implements IFeedbackService

        Public Sub New()
            ' BasicHttpBinding sends SOAP 1.1 over plain HTTP, which is the envelope
            ' StandIns.Answer parses. The address is read from the settings each time a client is
            ' built.
            MyBase.New(New BasicHttpBinding(), New EndpointAddress(Global.TelsaRen.Obfusasm.LicenceRequest.My.MySettings.Default.Obfusasm_WCFServices_Feedback))
        End Sub

        Public Sub SendFeedback(ByVal product As String, ByVal version As String, ByVal email As String, ByVal name As String, ByVal message As String) Implements IFeedbackService.SendFeedback
            Channel.SendFeedback(product, version, email, name, message)
        End Sub
    End Class
End Namespace
