Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace WebControlCenter

    ''' <summary>
    ''' Client proxy of the web control-center service, with the synchronous calls that clsDB makes.
    ''' Each call sends the user's name and password and the URL-encoded SQL.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebControlCenterSoap", [Namespace]:=WebControlCenter.ServiceNamespace)> _
    Public Class WebControlCenter
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Prefix of every SOAPAction and the request and response namespace in the attributes
        ''' below. A change here changes every action and namespace the server receives, so it must
        ''' match the service.
        ''' </summary>
        Public Const ServiceNamespace As String = "http//www.EvvaLinSoft.com/WebControlCenter/"

        ''' <summary>
        ''' The endpoint comes from application settings, so pointing the proxy at another server is
        ''' a configuration change. Url can still be reassigned after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Url = My.Settings.MELVERO_WebControlCenter_WebControlCenter
        End Sub

        ''' <summary>
        ''' Literal use with Wrapped style sends the parameters as child elements of one element
        ''' named after the method, in the order of the Object array given to Invoke.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "SetCulture", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub SetCulture(ByVal UserName As String, ByVal Password As String, ByVal Culture As String)
            ' Invoke's returned array is discarded, since the operation has no result.
            Me.Invoke("SetCulture", New Object() {UserName, Password, Culture})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "FinishSession", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub FinishSession()
            ' No user name, password or culture goes with this call, unlike every other call here.
            Me.Invoke("FinishSession", New Object() {})
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "Execute", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function Execute(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Integer
            ' Invoke answers the response values with the return value first, so element 0 is the
            ' operation's Integer result, unboxed by CType. A SOAP fault surfaces as an exception
            ' rather than a value.
            Return CType(Me.Invoke("Execute", New Object() {UserName, Password, SQL, Culture})(0), Integer)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteSQLL", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteSQLL(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Integer
            ' Same shape as Execute under another operation name; any difference between the two
            ' lies on the server.
            Return CType(Me.Invoke("ExecuteSQLL", New Object() {UserName, Password, SQL, Culture})(0), Integer)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetValue", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetValue(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal NotFoundValue As String, ByVal Culture As String) As String
            ' NotFoundValue travels to the server with the query; the value that comes back when
            ' no row matches is decided there.
            Return CType(Me.Invoke("GetValue", New Object() {UserName, Password, SQL, NotFoundValue, Culture})(0), String)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetValues", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetValues(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            ' Arrays come back as Object(), so callers cast each element themselves.
            Return CType(Me.Invoke("GetValues", New Object() {UserName, Password, SQL, Culture})(0), Object())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "getRowSet", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function getRowSet(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            Return CType(Me.Invoke("getRowSet", New Object() {UserName, Password, SQL, Culture})(0), Object())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "GetRowsTable", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetRowsTable(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As Object()
            Return CType(Me.Invoke("GetRowsTable", New Object() {UserName, Password, SQL, Culture})(0), Object())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteDataTable", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteDataTable(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Culture As String) As DataSet
            ' The response is deserialized into a DataSet, the only call here that returns tables
            ' with named columns.
            Return CType(Me.Invoke("ExecuteDataTable", New Object() {UserName, Password, SQL, Culture})(0), DataSet)
        End Function

        ''' <summary>
        ''' Data is sent as base64 text inside its XML element, so a binary payload grows by about a
        ''' third on the wire. Nothing comes back.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "CommandExecute", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub CommandExecute(ByVal UserName As String, ByVal Password As String, ByVal SQL As String, ByVal Param As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte, ByVal Culture As String)
            Me.Invoke("CommandExecute", New Object() {UserName, Password, SQL, Param, Data, Culture})
        End Sub
    End Class
End Namespace
