Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace DDService

    ''' <summary>
    ''' Client proxy of the DailyDilbert SOAP web service, at the URL of the setting
    ''' DailyDilbertControl_DDService_DailyDilbert.
    ''' </summary>
    <WebServiceBinding(Name:="DailyDilbertSoap", [Namespace]:="http://tempuri.org/")> _
    Partial Public Class DailyDilbert
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' The address is read from the setting each time a proxy is built, so changing the setting
        ''' affects only proxies created after the change.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Url = My.MySettings.Default.DailyDilbertControl_DDService_DailyDilbert
        End Sub

        <SoapDocumentMethod("http://tempuri.org/DailyDilbertImage", RequestNamespace:="http://tempuri.org/", _
            ResponseNamespace:="http://tempuri.org/", Use:=Description.SoapBindingUse.Literal, _
            ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function DailyDilbertImage() As <Xml.Serialization.XmlElement(DataType:="base64Binary")> Byte()
            ' The call sends no parameters. The one element of the wrapped literal response comes
            ' back already decoded from base64 into bytes as results(0). A SOAP fault from the
            ' server leaves Invoke as a SoapException instead.
            Dim results() As Object = Me.Invoke("DailyDilbertImage", New Object() {})
            Return CType(results(0), Byte())
        End Function
    End Class

End Namespace
