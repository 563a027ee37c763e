' Client-side proxy that reaches a SOAP web service over HTTP, exposing each remote operation as a
' blocking call plus a Begin/End pair for asynchronous use. Every method goes through the
' inherited Invoke, BeginInvoke or EndInvoke: arguments are packed into an object array in the
' order the operation declares them, the reply comes back as an object array, and element 0 is
' cast to the operation's return type. The only state set here is Url, assigned in the
' constructor; other connection settings come from the base class and apply to every call made on
' the same instance. For asynchronous use, the IAsyncResult from each Begin call must be handed to
' the matching End method, which waits for the reply and then yields the value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

''' <summary>
''' The binding name and namespace must match what the service publishes. DebuggerStepThrough makes
''' the debugger step over these members, and the designer category makes the class open as code
''' rather than in a visual designer.
''' </summary>
<System.Web.Services.WebServiceBindingAttribute(Name:="IBuySpySTSoap", [Namespace]:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class IBuySpyST
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' Points the proxy at a local endpoint; to reach another server, set Url after construction
    ''' and before the first call.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Url = "http://localhost/SmartTagSDKWebService/IBuySpyST.asmx"
    End Sub

    ''' <summary>
    ''' The action URI and the request and response namespaces go out with each request and must
    ''' equal what the service expects. Literal use with Wrapped style nests the parameters inside
    ''' one element named after the operation, so Products sends an empty wrapper element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/Products", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Products() As System.Data.DataSet
        ' Invoke looks up this method's SOAP metadata by the string name, so the string must stay
        ' equal to the function's own name. New Object(-1) {} is a zero-length array, matching an
        ' operation with no parameters.
        Dim results() As Object = Me.Invoke("Products", New Object(-1) {})
        ' The reply array holds the return value at index 0; CType throws an InvalidCastException
        ' if that value is not a DataSet.
        Return CType(results(0), System.Data.DataSet)
    End Function

    ''' <summary>
    ''' Starts the same request without blocking; callback runs when it completes, and asyncState
    ''' comes back unchanged as the AsyncState of the returned IAsyncResult.
    ''' </summary>
    Public Function BeginProducts(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Passing the synchronous method's name lets BeginInvoke reuse the SOAP metadata declared
        ' on Products, because this Begin method carries no attribute of its own.
        Return Me.BeginInvoke("Products", New Object(-1) {}, callback, asyncState)
    End Function

    Public Function EndProducts(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
        ' EndInvoke waits for the request to finish and rethrows any transport error or SOAP fault
        ' raised during it, so failures surface here rather than in BeginProducts.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), System.Data.DataSet)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/Categories", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Categories() As System.Data.DataSet
        ' Same request shape as Products; only the operation name differs.
        Dim results() As Object = Me.Invoke("Categories", New Object(-1) {})
        Return CType(results(0), System.Data.DataSet)
    End Function

    Public Function BeginCategories(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("Categories", New Object(-1) {}, callback, asyncState)
    End Function

    ''' <summary>
    ''' The handle must come from BeginCategories; a handle from a Begin method whose operation
    ''' returns a String makes the cast on the next lines throw.
    ''' </summary>
    Public Function EndCategories(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), System.Data.DataSet)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetImage", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetImage(ByVal strProduct As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' The array's order must follow GetImage's parameter list, because the serializer pairs
        ' each element with the declared parameter in that position.
        Dim results() As Object = Me.Invoke("GetImage", New Object() {strProduct})
        Return CType(results(0), Byte())
    End Function

    Public Function BeginGetImage(ByVal strProduct As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' strProduct is packed ahead of the callback arguments, which BeginInvoke keeps for itself
        ' and never sends to the service.
        Return Me.BeginInvoke("GetImage", New Object() {strProduct}, callback, asyncState)
    End Function

    Public Function EndGetImage(ByVal asyncResult As System.IAsyncResult) As Byte()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), Byte())
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetOrderDataByProduct", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetOrderDataByProduct(ByVal strProduct As String, ByVal startDate As Date, ByVal endDate As Date) As String
        ' Three values are sent in declared order: the product text, then the start and end of the
        ' date range, each Date going out as an XML dateTime. Swapping startDate and endDate here
        ' would silently send a reversed range.
        Dim results() As Object = Me.Invoke("GetOrderDataByProduct", New Object() {strProduct, startDate, endDate})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetOrderDataByProduct(ByVal strProduct As String, ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetOrderDataByProduct", New Object() {strProduct, startDate, endDate}, callback, asyncState)
    End Function

    ''' <summary>
    ''' The whole reply arrives as a single String; no parsing happens in the proxy.
    ''' </summary>
    Public Function EndGetOrderDataByProduct(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetPrice", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetPrice(ByVal strProductID As String, ByVal blnUseID As Boolean) As Decimal
        ' blnUseID travels alongside strProductID as an XML boolean; the proxy only forwards it
        ' and makes no choice based on its value.
        Dim results() As Object = Me.Invoke("GetPrice", New Object() {strProductID, blnUseID})
        ' CType from Object to Decimal runs the runtime conversion, so a reply of Nothing becomes
        ' 0 rather than failing, while a non-numeric value raises an exception.
        Return CType(results(0), Decimal)
    End Function

    Public Function BeginGetPrice(ByVal strProductID As String, ByVal blnUseID As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetPrice", New Object() {strProductID, blnUseID}, callback, asyncState)
    End Function

    Public Function EndGetPrice(ByVal asyncResult As System.IAsyncResult) As Decimal
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same conversion as GetPrice, so an empty asynchronous reply also yields 0.
        Return CType(results(0), Decimal)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetDesc", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetDesc(ByVal strProduct As String) As String
        ' One string out, one string back; an absent reply comes back as Nothing rather than as an
        ' empty string.
        Dim results() As Object = Me.Invoke("GetDesc", New Object() {strProduct})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetDesc(ByVal strProduct As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetDesc", New Object() {strProduct}, callback, asyncState)
    End Function

    Public Function EndGetDesc(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetProductID", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetProductID(ByVal strProduct As String) As Long
        ' The product text is the only element, sent at index 0.
        Dim results() As Object = Me.Invoke("GetProductID", New Object() {strProduct})
        ' Long is 64-bit; because Nothing converts to 0, a caller cannot tell an empty reply from
        ' a real ID of 0 by the value alone.
        Return CType(results(0), Long)
    End Function

    Public Function BeginGetProductID(ByVal strProduct As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetProductID", New Object() {strProduct}, callback, asyncState)
    End Function

    Public Function EndGetProductID(ByVal asyncResult As System.IAsyncResult) As Long
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same conversion as GetProductID, with the same 0-for-Nothing result.
        Return CType(results(0), Long)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetCategoryID", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCategoryID(ByVal strCategory As String) As Long
        ' Mirrors GetProductID but sends category text instead of product text.
        Dim results() As Object = Me.Invoke("GetCategoryID", New Object() {strCategory})
        Return CType(results(0), Long)
    End Function

    Public Function BeginGetCategoryID(ByVal strCategory As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetCategoryID", New Object() {strCategory}, callback, asyncState)
    End Function

    Public Function EndGetCategoryID(ByVal asyncResult As System.IAsyncResult) As Long
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' A handle from a String-returning Begin method would make this Long conversion parse the
        ' text, so handles must match their Begin method.
        Return CType(results(0), Long)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetProductInfo", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetProductInfo(ByVal strProduct As String) As String
        ' Returns the service's reply as plain text; any structure inside it is left to the
        ' caller.
        Dim results() As Object = Me.Invoke("GetProductInfo", New Object() {strProduct})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetProductInfo(ByVal strProduct As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetProductInfo", New Object() {strProduct}, callback, asyncState)
    End Function

    Public Function EndGetProductInfo(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetProductsForCategory", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetProductsForCategory(ByVal strCat As String, ByVal includeDesc As Boolean) As String
        ' includeDesc is sent after strCat as an XML boolean; reordering the array would pair each
        ' value with the wrong parameter.
        Dim results() As Object = Me.Invoke("GetProductsForCategory", New Object() {strCat, includeDesc})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetProductsForCategory(ByVal strCat As String, ByVal includeDesc As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same two arguments in the same order as the blocking call, so both paths send identical
        ' request bodies.
        Return Me.BeginInvoke("GetProductsForCategory", New Object() {strCat, includeDesc}, callback, asyncState)
    End Function

    Public Function EndGetProductsForCategory(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetSalesTotalsByProduct", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetSalesTotalsByProduct(ByVal strCat As String, ByVal startDate As Date, ByVal endDate As Date) As String
        ' The first argument is strCat and the next two form the date range, sent in the same
        ' order and format as in GetOrderDataByProduct.
        Dim results() As Object = Me.Invoke("GetSalesTotalsByProduct", New Object() {strCat, startDate, endDate})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetSalesTotalsByProduct(ByVal strCat As String, ByVal startDate As Date, ByVal endDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetSalesTotalsByProduct", New Object() {strCat, startDate, endDate}, callback, asyncState)
    End Function

    Public Function EndGetSalesTotalsByProduct(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The totals come back as one String, exactly as in the blocking call.
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetCacheProducts", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCacheProducts() As String
        ' No arguments are sent; the reply is a single string with nothing filtered on the client
        ' side.
        Dim results() As Object = Me.Invoke("GetCacheProducts", New Object(-1) {})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetCacheProducts(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' An empty argument array still goes out, producing an empty wrapper element just as in
        ' the blocking call.
        Return Me.BeginInvoke("GetCacheProducts", New Object(-1) {}, callback, asyncState)
    End Function

    Public Function EndGetCacheProducts(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetCacheCategories", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCacheCategories() As String
        ' Same parameterless shape as GetCacheProducts, differing only in the operation name.
        Dim results() As Object = Me.Invoke("GetCacheCategories", New Object(-1) {})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetCacheCategories(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetCacheCategories", New Object(-1) {}, callback, asyncState)
    End Function

    Public Function EndGetCacheCategories(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The End method returns whatever string the service produced for the Begin call it was
        ' paired with.
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetCacheOrderTotalsMonth", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCacheOrderTotalsMonth() As String
        ' Takes no period argument; the proxy sends nothing beyond the operation name.
        Dim results() As Object = Me.Invoke("GetCacheOrderTotalsMonth", New Object(-1) {})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetCacheOrderTotalsMonth(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetCacheOrderTotalsMonth", New Object(-1) {}, callback, asyncState)
    End Function

    Public Function EndGetCacheOrderTotalsMonth(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Casting to String succeeds for Nothing, so an empty reply reaches the caller as Nothing.
        Return CType(results(0), String)
    End Function

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("smarttagsdk-schemas-microsoft-com-IBuySpy-WebService/GetCacheOrderTotalsYear", RequestNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", ResponseNamespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCacheOrderTotalsYear() As String
        ' Same shape as GetCacheOrderTotalsMonth; only the operation name selects the yearly
        ' totals.
        Dim results() As Object = Me.Invoke("GetCacheOrderTotalsYear", New Object(-1) {})
        Return CType(results(0), String)
    End Function

    Public Function BeginGetCacheOrderTotalsYear(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetCacheOrderTotalsYear", New Object(-1) {}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Like every End method here, this must be called once per handle, and it blocks the calling
    ''' thread until the reply arrives or a fault is rethrown.
    ''' </summary>
    Public Function EndGetCacheOrderTotalsYear(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), String)
    End Function
End Class
