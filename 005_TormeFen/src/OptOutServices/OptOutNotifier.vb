' Calls a remote SOAP web service for opt-out processing, spam reporting, subscriber registration
' and password handling, exposing each remote operation as a blocking method plus a Begin/End
' pair. The blocking form packs its arguments, in signature order, into an object array and hands
' it with the operation name to the inherited Invoke, then casts element 0 of the reply array to
' the declared return type. The Begin form sends the same array through BeginInvoke and returns at
' once. The matching End form must later receive that IAsyncResult, collects the reply array
' through EndInvoke and applies the same cast. The methods share only state inherited from
' SoapHttpClientProtocol, chiefly the Url chosen in the constructor, so setting Url afterwards
' redirects every later call.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OptOutServices
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' DesignerCategory "code" keeps visual designers from opening the class as a design surface.
    ''' The methods below declare no Binding of their own, so each one belongs to the binding named
    ''' here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="OptOutNotifierSoap", [Namespace]:="http://tempuri.org/OptOutNotifier")>  _
    Public Class OptOutNotifier
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Chooses the endpoint once per instance: the application-settings value under the key
        ''' shown wins, and the built-in address is the fallback.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("TormeFen.OptOutServices.OptOutNotifier")
            ' AppSettings gives Nothing for a missing key, and that is the only case that reaches
            ' the fallback. A key that is present but empty is still taken and leaves Url empty.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = (urlSetting & "")
            Else
                ' Reached only when configuration supplies no value, so pointing a deployment
                ' elsewhere needs only the setting, not this line.
                Me.Url = "http://gateway.example/gateway/optoutnotifier.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' In wrapped, literal document style the request body is one element named after the
        ''' operation, with one child per parameter named after the .NET parameter. Renaming a
        ''' parameter here therefore changes what the service receives, even though callers still
        ''' compile. The first string is sent as the SOAPAction header.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getOptOutsToProcess", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getOptOutsToProcess(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal intMaxRetrieval As Integer, ByVal bolOnlyProcessMyRequests As Boolean) As System.Data.DataSet
            ' Invoke finds the operation by this string among this class's attributed methods, so
            ' the string must keep matching the method name. The array must list the arguments in
            ' signature order, with the Integer and Boolean boxed.
            Dim results() As Object = Me.Invoke("getOptOutsToProcess", New Object() {strEmailAddress, strPassword, intMaxRetrieval, bolOnlyProcessMyRequests})
            ' Element 0 holds the deserialized return value. CType to a reference type passes
            ' Nothing through unchanged and throws InvalidCastException for an object of another
            ' type.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Returns without waiting for the reply. The callback, if given, runs when the call
        ''' completes, and asyncState comes back as AsyncState on the returned IAsyncResult. Hand
        ''' that result to EndgetOptOutsToProcess to get the DataSet.
        ''' </summary>
        Public Function BegingetOptOutsToProcess(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal intMaxRetrieval As Integer, ByVal bolOnlyProcessMyRequests As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOptOutsToProcess", New Object() {strEmailAddress, strPassword, intMaxRetrieval, bolOnlyProcessMyRequests}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke waits if the call has not finished and raises any error that occurred during
        ''' it. Give it the IAsyncResult from BegingetOptOutsToProcess on this same instance.
        ''' </summary>
        Public Function EndgetOptOutsToProcess(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Takes no parameters, so the wrapper element in the request has no children.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getURIList", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getURIList() As System.Data.DataSet
            ' New Object(-1) {} is a zero-length array (upper bound -1) that matches the empty
            ' parameter list, so Invoke still gets an array rather than Nothing.
            Dim results() As Object = Me.Invoke("getURIList", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Builds the empty argument array the same way as the blocking getURIList, so both paths
        ''' send identical requests.
        ''' </summary>
        Public Function BegingetURIList(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getURIList", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndgetURIList(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends three strings and casts the reply to String. Unlike reportSpamByMemberID, this
        ''' operation also carries strPostOptOut.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/reportSpam", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function reportSpam(ByVal strEmailAddress As String, ByVal strMessage As String, ByVal strPostOptOut As String) As String
            Dim results() As Object = Me.Invoke("reportSpam", New Object() {strEmailAddress, strMessage, strPostOptOut})
            ' A Nothing reply stays Nothing after CType to String, so callers of reportSpam see
            ' Nothing rather than an exception.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginreportSpam(ByVal strEmailAddress As String, ByVal strMessage As String, ByVal strPostOptOut As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("reportSpam", New Object() {strEmailAddress, strMessage, strPostOptOut}, callback, asyncState)
        End Function
        
        Public Function EndreportSpam(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Returns one String. getSubscriptionStatus takes the same email argument but returns a
        ''' DataSet; the two are separate remote operations, not overloads.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/subscriberStatus", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function subscriberStatus(ByVal strEmailAddress As String) As String
            Dim results() As Object = Me.Invoke("subscriberStatus", New Object() {strEmailAddress})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginsubscriberStatus(ByVal strEmailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("subscriberStatus", New Object() {strEmailAddress}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pair this only with BeginsubscriberStatus. A result from another Begin method would give
        ''' this String cast a reply whose element 0 may be a DataSet or Integer, and CType would
        ''' throw InvalidCastException.
        ''' </summary>
        Public Function EndsubscriberStatus(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Email and password travel as two ordinary string elements in the request body, in that
        ''' order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerNow", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerNow(ByVal strEmailAddress As String, ByVal strPassword As String) As String
            Dim results() As Object = Me.Invoke("registerNow", New Object() {strEmailAddress, strPassword})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginregisterNow(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerNow", New Object() {strEmailAddress, strPassword}, callback, asyncState)
        End Function
        
        Public Function EndregisterNow(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Sends only the email address and returns whatever String the service replies with.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/emailPassword", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function emailPassword(ByVal strEmailAddress As String) As String
            Dim results() As Object = Me.Invoke("emailPassword", New Object() {strEmailAddress})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginemailPassword(ByVal strEmailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("emailPassword", New Object() {strEmailAddress}, callback, asyncState)
        End Function
        
        Public Function EndemailPassword(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/changePassword", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function changePassword(ByVal strEmailAddress As String, ByVal strOldPassword As String, ByVal strNewPassword As String) As String
            ' Values are matched to element names by position. If the array listed strNewPassword
            ' before strOldPassword, the service would receive the new value in the strOldPassword
            ' element.
            Dim results() As Object = Me.Invoke("changePassword", New Object() {strEmailAddress, strOldPassword, strNewPassword})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginchangePassword(ByVal strEmailAddress As String, ByVal strOldPassword As String, ByVal strNewPassword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("changePassword", New Object() {strEmailAddress, strOldPassword, strNewPassword}, callback, asyncState)
        End Function
        
        Public Function EndchangePassword(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Returns an Integer. If element 0 were Nothing, CType would turn it into 0 in Visual
        ''' Basic, so a 0 result cannot be told apart from an empty reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/recordOptOut", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function recordOptOut(ByVal intViolationToProcessID As Integer, ByVal intMethodID As Integer, ByVal strOptOutMethod As String) As Integer
            Dim results() As Object = Me.Invoke("recordOptOut", New Object() {intViolationToProcessID, intMethodID, strOptOutMethod})
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The two Integers are boxed into the array beside the string, and EndrecordOptOut unboxes
        ''' the reply with the same Integer cast.
        ''' </summary>
        Public Function BeginrecordOptOut(ByVal intViolationToProcessID As Integer, ByVal intMethodID As Integer, ByVal strOptOutMethod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("recordOptOut", New Object() {intViolationToProcessID, intMethodID, strOptOutMethod}, callback, asyncState)
        End Function
        
        Public Function EndrecordOptOut(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Sends an email plus a numeric product ID. registerProductByMemberID is the variant that
        ''' names the member by integer ID instead.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerProduct", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerProduct(ByVal strEmailAddress As String, ByVal intProductID As Integer) As Integer
            Dim results() As Object = Me.Invoke("registerProduct", New Object() {strEmailAddress, intProductID})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginregisterProduct(ByVal strEmailAddress As String, ByVal intProductID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerProduct", New Object() {strEmailAddress, intProductID}, callback, asyncState)
        End Function
        
        Public Function EndregisterProduct(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Returns Integer, while emailPassword and subscriberStatus take the same single email
        ''' argument but return String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/confirmRegistration", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function confirmRegistration(ByVal strEmailAddress As String) As Integer
            Dim results() As Object = Me.Invoke("confirmRegistration", New Object() {strEmailAddress})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginconfirmRegistration(ByVal strEmailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("confirmRegistration", New Object() {strEmailAddress}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' On the async path the Integer cast works as it does in confirmRegistration, so a Nothing
        ''' element 0 would also read as 0.
        ''' </summary>
        Public Function EndconfirmRegistration(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The Date argument is boxed and written by the protocol's serializer as a date-time
        ''' element. The blocking and Begin forms build the same one-element array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getURIListByDate", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getURIListByDate(ByVal dteStartDate As Date) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getURIListByDate", New Object() {dteStartDate})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetURIListByDate(ByVal dteStartDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getURIListByDate", New Object() {dteStartDate}, callback, asyncState)
        End Function
        
        Public Function EndgetURIListByDate(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The range is sent as datStartDate, then datEndDate. The proxy never checks that start
        ''' comes before end, so any ordering rule is left to the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getReportHistory", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getReportHistory(ByVal strEmailAddress As String, ByVal datStartDate As Date, ByVal datEndDate As Date) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getReportHistory", New Object() {strEmailAddress, datStartDate, datEndDate})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetReportHistory(ByVal strEmailAddress As String, ByVal datStartDate As Date, ByVal datEndDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getReportHistory", New Object() {strEmailAddress, datStartDate, datEndDate}, callback, asyncState)
        End Function
        
        Public Function EndgetReportHistory(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' intChangeID travels as a plain integer, and this proxy places no limit on its range.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/changeRegOptions", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function changeRegOptions(ByVal strEmailAddress As String, ByVal intChangeID As Integer) As Integer
            Dim results() As Object = Me.Invoke("changeRegOptions", New Object() {strEmailAddress, intChangeID})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginchangeRegOptions(ByVal strEmailAddress As String, ByVal intChangeID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("changeRegOptions", New Object() {strEmailAddress, intChangeID}, callback, asyncState)
        End Function
        
        Public Function EndchangeRegOptions(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Looks up by numeric report ID alone; no email or password goes with this request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getSpamReport", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSpamReport(ByVal intSpamReportID As Integer) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getSpamReport", New Object() {intSpamReportID})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetSpamReport(ByVal intSpamReportID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getSpamReport", New Object() {intSpamReportID}, callback, asyncState)
        End Function
        
        Public Function EndgetSpamReport(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getSubscriptionStatus", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSubscriptionStatus(ByVal strEmailAddress As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getSubscriptionStatus", New Object() {strEmailAddress})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetSubscriptionStatus(ByVal strEmailAddress As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getSubscriptionStatus", New Object() {strEmailAddress}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Yields a DataSet, unlike EndsubscriberStatus, which yields a String for the same kind of
        ''' email argument.
        ''' </summary>
        Public Function EndgetSubscriptionStatus(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Sends member ID, email and machine name in that order. The two strings are independent
        ''' elements, so the proxy would not notice if callers swapped them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getSubscriptionStatusByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getSubscriptionStatusByMemberID(ByVal intMemberID As Integer, ByVal strEmailAddress As String, ByVal strMachineName As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getSubscriptionStatusByMemberID", New Object() {intMemberID, strEmailAddress, strMachineName})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetSubscriptionStatusByMemberID(ByVal intMemberID As Integer, ByVal strEmailAddress As String, ByVal strMachineName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getSubscriptionStatusByMemberID", New Object() {intMemberID, strEmailAddress, strMachineName}, callback, asyncState)
        End Function
        
        Public Function EndgetSubscriptionStatusByMemberID(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Same date-range shape as getReportHistory, but keyed by integer member ID instead of
        ''' email address.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getReportHistoryByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getReportHistoryByMemberID(ByVal intMemberID As Integer, ByVal datStartDate As Date, ByVal datEndDate As Date) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getReportHistoryByMemberID", New Object() {intMemberID, datStartDate, datEndDate})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetReportHistoryByMemberID(ByVal intMemberID As Integer, ByVal datStartDate As Date, ByVal datEndDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getReportHistoryByMemberID", New Object() {intMemberID, datStartDate, datEndDate}, callback, asyncState)
        End Function
        
        Public Function EndgetReportHistoryByMemberID(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Both arguments are Integers; unlike registerProduct, no email is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerProductByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerProductByMemberID(ByVal intMemberID As Integer, ByVal intProductID As Integer) As Integer
            Dim results() As Object = Me.Invoke("registerProductByMemberID", New Object() {intMemberID, intProductID})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginregisterProductByMemberID(ByVal intMemberID As Integer, ByVal intProductID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerProductByMemberID", New Object() {intMemberID, intProductID}, callback, asyncState)
        End Function
        
        Public Function EndregisterProductByMemberID(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Despite its name, this operation takes no member ID. Only email and message are sent,
        ''' and there is no strPostOptOut element as in reportSpam.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/reportSpamByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function reportSpamByMemberID(ByVal strEmailAddress As String, ByVal strMessage As String) As String
            Dim results() As Object = Me.Invoke("reportSpamByMemberID", New Object() {strEmailAddress, strMessage})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginreportSpamByMemberID(ByVal strEmailAddress As String, ByVal strMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("reportSpamByMemberID", New Object() {strEmailAddress, strMessage}, callback, asyncState)
        End Function
        
        Public Function EndreportSpamByMemberID(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Takes a member ID, an email and a retrieval limit but, unlike getOptOutsToProcess, no
        ''' password and no Boolean filter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/getOptOutsToProcessByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getOptOutsToProcessByMemberID(ByVal intMemberID As Integer, ByVal strEmailAddress As String, ByVal intMaxRetrieval As Integer) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getOptOutsToProcessByMemberID", New Object() {intMemberID, strEmailAddress, intMaxRetrieval})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetOptOutsToProcessByMemberID(ByVal intMemberID As Integer, ByVal strEmailAddress As String, ByVal intMaxRetrieval As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOptOutsToProcessByMemberID", New Object() {intMemberID, strEmailAddress, intMaxRetrieval}, callback, asyncState)
        End Function
        
        Public Function EndgetOptOutsToProcessByMemberID(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Also carries no member ID. Compared with registerNow, it adds strMachineName as a third
        ''' string element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerNowByMemberID", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerNowByMemberID(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String) As String
            Dim results() As Object = Me.Invoke("registerNowByMemberID", New Object() {strEmailAddress, strPassword, strMachineName})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginregisterNowByMemberID(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerNowByMemberID", New Object() {strEmailAddress, strPassword, strMachineName}, callback, asyncState)
        End Function
        
        Public Function EndregisterNowByMemberID(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Extends registerNowByMemberID with an Integer lead-source element placed last. It is a
        ''' distinct SOAP operation, so the service must expose this exact name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerNowByMemberIDWithLeadSource", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerNowByMemberIDWithLeadSource(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String, ByVal intLeadSource As Integer) As String
            Dim results() As Object = Me.Invoke("registerNowByMemberIDWithLeadSource", New Object() {strEmailAddress, strPassword, strMachineName, intLeadSource})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginregisterNowByMemberIDWithLeadSource(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String, ByVal intLeadSource As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerNowByMemberIDWithLeadSource", New Object() {strEmailAddress, strPassword, strMachineName, intLeadSource}, callback, asyncState)
        End Function
        
        Public Function EndregisterNowByMemberIDWithLeadSource(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Adds intDays after intLeadSource. All five values are sent by position, so the arrays
        ''' here and in the Begin form must keep the signature's order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/OptOutNotifier/registerNowByMemberIDWithLeadSourceAndDays", RequestNamespace:="http://tempuri.org/OptOutNotifier", ResponseNamespace:="http://tempuri.org/OptOutNotifier", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function registerNowByMemberIDWithLeadSourceAndDays(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String, ByVal intLeadSource As Integer, ByVal intDays As Integer) As String
            Dim results() As Object = Me.Invoke("registerNowByMemberIDWithLeadSourceAndDays", New Object() {strEmailAddress, strPassword, strMachineName, intLeadSource, intDays})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes the same five-element array plus callback and state. The IAsyncResult returned
        ''' here belongs with EndregisterNowByMemberIDWithLeadSourceAndDays, whose String cast
        ''' matches this operation's reply.
        ''' </summary>
        Public Function BeginregisterNowByMemberIDWithLeadSourceAndDays(ByVal strEmailAddress As String, ByVal strPassword As String, ByVal strMachineName As String, ByVal intLeadSource As Integer, ByVal intDays As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("registerNowByMemberIDWithLeadSourceAndDays", New Object() {strEmailAddress, strPassword, strMachineName, intLeadSource, intDays}, callback, asyncState)
        End Function
        
        Public Function EndregisterNowByMemberIDWithLeadSourceAndDays(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
