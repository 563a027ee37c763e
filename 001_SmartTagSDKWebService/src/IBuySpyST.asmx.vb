Imports System.Web
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' The WebService namespace becomes the XML namespace of every SOAP message. Clients built against
''' it stop matching if it changes.
''' </summary>
<WebService(Namespace:="smarttagsdk-schemas-microsoft-com-IBuySpy-WebService")> _
Public Class IBuySpyST
    Inherits System.Web.Services.WebService

    ' define the default namespace for the Smart Tag
    Const IBuySpySTNamespace As String = "smarttagsdk-schemas-microsoft-com-IBuySpy"

    ' define namepsace for the Product List type and its properties
    Const ProductListNamespace As String = "smarttagsdk-schemas-microsoft-com-IBuySpy-ProductList"

    ' define the connection string for the database
    ' IMPORTANT: You need to modify this to match your database connection string
    Const SQLConnectionString As String = "Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=SmartTagSDK_SQL;Server=."


#Region " Web Services Designer Generated Code "


    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region


    ' WEB METHOD: Products
    ' ----------------------
    ' Retrieves the list of products in the catalog
    ' 
    ' Arguments:    None
    ' Returns:      DataSet
    '
    <WebMethod()> _
    Public Function Products() As DataSet

        ' When Fill fails, an empty DataSet is still returned rather than Nothing.
        Dim dsProducts As New DataSet()
        Dim myDataAdapter As SqlDataAdapter

        Try
            ' The adapter's command is plain text holding only the procedure name. SQL Server runs
            ' a bare procedure name at the start of a batch as EXEC. Fill opens and closes the
            ' connection itself.
            myDataAdapter = New SqlDataAdapter("procRecognizeProd", SQLConnectionString)
            myDataAdapter.Fill(dsProducts, "Products")
            ' Constraints.Add with True makes ModelNumber the table's primary key. If the column
            ' holds duplicates or NULLs, Add throws; the catch logs it and the caller still gets
            ' the filled rows without a key.
            dsProducts.Tables(0).Constraints.Add("prodPrimaryKey", dsProducts.Tables(0).Columns("ModelNumber"), True)
        Catch e As Exception
            ' The error goes only to the console, not into the SOAP response. The caller receives
            ' the DataSet as far as it was filled, which is empty if Fill did not run.
            Console.Write(e.ToString)
        Finally
            myDataAdapter.Dispose()
        End Try

        Return dsProducts
    End Function


    ' WEB METHOD: Categories
    ' ----------------------
    ' Retrieves the list of categories in the catalog
    ' 
    ' Arguments:    None
    ' Returns:      DataSet
    '
    <WebMethod()> _
        Public Function Categories() As DataSet
        Dim dsCategories As New DataSet()
        Dim myDataAdapter As SqlDataAdapter

        Try
            myDataAdapter = New SqlDataAdapter("procRecognizeCat", SQLConnectionString)
            myDataAdapter.Fill(dsCategories, "Categories")
            dsCategories.Tables(0).Constraints.Add("catPrimaryKey", dsCategories.Tables(0).Columns("CategoryName"), True)

        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            myDataAdapter.Dispose()
        End Try

        Return dsCategories

    End Function

    ''' <summary>
    ''' Returns the product picture from Images/&lt;strProduct&gt;.gif as GIF bytes, or NoImage.gif
    ''' when that file is absent or lies outside the folder.
    ''' </summary>
    <WebMethod()> _
    Public Function GetImage(ByVal strProduct As String) As Byte()
        Dim oImage As System.Drawing.Image
        Dim oFileInfo As System.IO.FileInfo
        Dim oMem As New System.IO.MemoryStream()

        Try
            ' GetFullPath resolves any ".." segments in strProduct, so the check below compares
            ' the real target against the Images folder. For example, "CX-10" gives
            ' Images/CX-10.gif, while "../web" resolves outside the folder and falls back to
            ' NoImage.gif.
            Dim strImageFolder As String = System.IO.Path.GetFullPath(Server.MapPath("./") & "Images/")
            Dim strImagePath As String = System.IO.Path.GetFullPath(strImageFolder _
                & strProduct & ".gif")

            oFileInfo = New System.IO.FileInfo(strImagePath)
            ' A picture is read only when the file exists and its resolved path still starts with
            ' the Images folder. The comparison ignores case, so a path that differs only in
            ' letter case still matches.
            If oFileInfo.Exists AndAlso _
                strImagePath.StartsWith(strImageFolder, System.StringComparison.OrdinalIgnoreCase) Then
                oImage = New Bitmap(strImagePath)
            Else
                strImagePath = Server.MapPath("./") & "Images/" _
                              & "NoImage.gif"
                oImage = New Bitmap(strImagePath)
            End If

            ' The picture is re-encoded as GIF in memory, whatever the file held, so callers
            ' always receive GIF bytes.
            oImage.Save(oMem, ImageFormat.Gif)

            Return oMem.ToArray
        Catch ex As Exception
            Console.Write(ex.ToString)
        Finally
            If Not oImage Is Nothing Then oImage.Dispose()
            oMem = Nothing
        End Try

    End Function
    ' WEB METHOD: GetOrderDataByProduct
    ' ----------------------
    ' Retrieves order data by product for a product model number
    '
    ' Arguments:    product model number and date range
    ' Returns:      XMLString
    <WebMethod()> _
    Public Function GetOrderDataByProduct(ByVal strProduct As String, ByVal startDate As DateTime, _
                                          ByVal endDate As DateTime) As String

        ' create the DataSet
        Dim myDataSet As New DataSet()

        ' create the Connection & DataAdapter
        Dim myConnection As New SqlConnection
        ' A connection or procedure failure is passed on, so it reaches the caller as a SOAP fault
        ' instead of an empty result.
        myConnection.ConnectionString = SQLConnectionString
        myConnection.Open()

        Dim dadapter As New SqlDataAdapter
        Dim cmdGetOrderData As New SqlCommand("procOrderDataByProduct", myConnection)
        cmdGetOrderData.CommandType = CommandType.StoredProcedure

        Dim oParam As SqlParameter
        ' The parameter size is 10, so a longer model number is cut to 10 characters before it
        ' reaches the procedure.
        oParam = cmdGetOrderData.Parameters.Add("@Model", SqlDbType.VarChar, 10)
        oParam.Value = strProduct

        oParam = cmdGetOrderData.Parameters.Add("@startDate", SqlDbType.DateTime)
        oParam.Value = startDate

        oParam = cmdGetOrderData.Parameters.Add("@endDate", SqlDbType.DateTime)
        oParam.Value = endDate

        dadapter.SelectCommand = cmdGetOrderData
        Try
            dadapter.Fill(myDataSet, "Sales")
        Catch
            ' the open connection is closed before the failure goes on to the caller
            myConnection.Close()
            Throw
        End Try

        ' populate DataSet from DataAdapter
        Dim strXML As String

        ' GetXml returns the rows without a schema: a NewDataSet root holding one <Sales> element
        ' per row, named after the table given to Fill.
        strXML = myDataSet.GetXml

        oParam = Nothing

        cmdGetOrderData.Dispose()
        dadapter.Dispose()
        myConnection.Close()
        myConnection.Dispose()

        ' finally, return the data as an XML string
        Return (strXML)

    End Function

    ' WEB METHOD: GetPrice
    ' ----------------------
    ' Retrieves the price for a product ID
    '
    ' Arguments:    Product ID or Model Number, Boolean for determining which to use
    ' Returns:      Decimal
    <WebMethod()> _
    Public Function GetPrice(ByVal strProductID As String, ByVal blnUseID As Boolean) As Decimal

        Dim myCommand As SqlCommand
        Dim myConnection As SqlConnection
        Dim dSalePrice As Decimal
        Dim myReader As SqlDataReader
        Dim oParam As SqlParameter

        Try
            ' IMPORTANT: If SQL server 7 is used the param name MUST be "@Product"
            ' If sql server 2000 is used, Model number must be named "@ModelNumber"

            ' specify the "procGetPrice" stored procedure
            Dim strProcName As String
            If blnUseID Then
                strProcName = "procGetPrice"
            Else
                strProcName = "procGetPriceByModelNumber"
            End If

            ' open a data reader using the stored procedure
            myConnection = New SqlConnection(SQLConnectionString)
            myConnection.Open()

            myCommand = New SqlCommand(strProcName, myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            ' Both procedures take a parameter named "@Product", but with different types. With
            ' Int, the string is converted when the command runs, so "12" works and a non-numeric
            ' ID throws.
            If blnUseID Then
                oParam = myCommand.Parameters.Add("@Product", SqlDbType.Int)
            Else
                oParam = myCommand.Parameters.Add("@Product", SqlDbType.NVarChar, 10)
            End If
            oParam.Value = strProductID

            ' SingleRow asks for one row; if the procedure returns more, only the first is used.
            myReader = myCommand.ExecuteReader(CommandBehavior.SingleRow)
            ' The result of Read is not checked. When no row matches, reading UnitCost throws, the
            ' exception is logged, and the function returns its default of 0.
            myReader.Read()
            ' DirectCast needs UnitCost to arrive as a .NET Decimal, as money and decimal columns
            ' do; any other column type throws InvalidCastException.
            dSalePrice = DirectCast(myReader("UnitCost"), Decimal)
            ' clean up objects
            oParam = Nothing

            myCommand.Dispose()
            myReader.Close()
            myConnection.Close()
            myConnection.Dispose()

            ' finally, return the price
            Return dSalePrice
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            ' This block also runs after the normal cleanup above; closing and disposing these
            ' objects a second time has no further effect.
            oParam = Nothing
            If Not myReader Is Nothing Then myReader.Close()
            myReader = Nothing
            If Not myCommand Is Nothing Then myCommand.Dispose()
            myConnection.Close()
            myConnection.Dispose()
        End Try
    End Function


    ' WEB METHOD: GetDesc
    ' ----------------------
    ' Retrieves a product description for a model number
    '
    ' Arguments:    Model Number
    ' Returns:      string
    <WebMethod()> _
    Public Function GetDesc(ByVal strProduct As String) As String

        Dim myCommand As SqlCommand
        Dim myConnection As SqlConnection
        Dim myReader As SqlDataReader
        Dim strDesc As String
        Dim oParam As SqlParameter

        Try
            ' open a data reader using the stored procedure
            myConnection = New SqlConnection(SQLConnectionString)
            myConnection.Open()

            ' specify the "procGetDesc" stored procedure
            myCommand = New SqlCommand("procGetDesc", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            oParam = myCommand.Parameters.Add("@Product", SqlDbType.NVarChar, 10)
            oParam.Value = strProduct
            myReader = myCommand.ExecuteReader(CommandBehavior.SingleRow)

            myReader.Read()
            ' A NULL description arrives as DBNull, the cast to String throws, and the method
            ' returns Nothing.
            strDesc = DirectCast(myReader("Description"), String)

            oParam = Nothing

            myCommand.Dispose()
            myReader.Close()
            myConnection.Close()
            myConnection.Dispose()

            ' finally, return the description
            Return strDesc
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oParam = Nothing
            If Not myReader Is Nothing Then myReader.Close()
            myReader = Nothing
            If Not myCommand Is Nothing Then myCommand.Dispose()
            myConnection.Close()
            myConnection.Dispose()
        End Try

    End Function

    ' WEB METHOD: GetProductID
    ' ----------------------
    ' Helper method for Smart Tag for when model number is known, but not ProductID
    '
    ' Arguments:    Model Number
    ' Returns:      long Product ID
    <WebMethod()> _
    Public Function GetProductID(ByVal strProduct As String) As Long

        Dim myCommand As SqlCommand
        Dim myConnection As SqlConnection
        Dim myReader As SqlDataReader
        Dim lProductID As Long
        Dim oParam As SqlParameter

        Try
            ' open a data reader using the stored procedure
            myConnection = New SqlConnection(SQLConnectionString)
            myConnection.Open()

            ' specify the "procGetProductID" stored procedure
            myCommand = New SqlCommand("procGetProductID", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            oParam = myCommand.Parameters.Add("@Product", SqlDbType.NVarChar, 10)
            oParam.Value = strProduct
            myReader = myCommand.ExecuteReader(CommandBehavior.SingleRow)

            myReader.Read()
            ' CLng accepts any numeric ProductID type. When no row is found, the read throws and
            ' the method returns 0.
            lProductID = CLng(myReader("ProductID"))

            oParam = Nothing

            myCommand.Dispose()
            myReader.Close()
            myConnection.Close()
            myConnection.Dispose()

            ' finally, return the product ID
            Return lProductID
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oParam = Nothing
            If Not myReader Is Nothing Then myReader.Close()
            myReader = Nothing
            If Not myCommand Is Nothing Then myCommand.Dispose()
            myConnection.Close()
            myConnection.Dispose()

        End Try

    End Function


    ' WEB METHOD: GetCategoryID
    ' ----------------------
    ' Helper method for Smart Tag when categoryID is not known, but category name is
    '
    ' Arguments:    Category
    ' Returns:      long CategoryID
    <WebMethod()> _
    Public Function GetCategoryID(ByVal strCategory As String) As Long

        Dim myCommand As SqlCommand
        Dim myConnection As SqlConnection
        Dim myReader As SqlDataReader
        Dim lCategoryID As Long
        Dim oParam As SqlParameter

        Try
            ' open a data reader using the stored procedure
            myConnection = New SqlConnection(SQLConnectionString)
            myConnection.Open()

            ' specify the "procGetCategoryID" stored procedure
            myCommand = New SqlCommand("procGetCategoryID", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            oParam = myCommand.Parameters.Add("@Cat", SqlDbType.NVarChar, 50)
            oParam.Value = strCategory
            myReader = myCommand.ExecuteReader(CommandBehavior.SingleRow)

            myReader.Read()
            ' When the category name is not found, the read throws and the method returns 0.
            lCategoryID = CLng(myReader("CategoryID"))

            oParam = Nothing

            myCommand.Dispose()
            myReader.Close()
            myConnection.Close()
            myConnection.Dispose()

            ' finally, return the category ID
            Return lCategoryID
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oParam = Nothing
            If Not myReader Is Nothing Then myReader.Close()
            myReader = Nothing
            If Not myCommand Is Nothing Then myCommand.Dispose()
            myConnection.Close()
            myConnection.Dispose()
        End Try

    End Function


    ' WEB METHOD: GetProductInfo
    ' ----------------------
    ' Retrieves data about a specific product
    '
    ' Arguments:    string product
    ' Returns:      XMLString
    <WebMethod()> _
    Public Function GetProductInfo(ByVal strProduct As String) As String

        ' create the DataSet
        Dim myDataSet As New DataSet()

        ' create the Connection
        Dim myConnection As New SqlConnection

        Try
            myConnection.ConnectionString = SQLConnectionString
            myConnection.Open()

            Dim dadapter As New SqlDataAdapter
            Dim cmdGetProductInfo As New SqlCommand("procProductInfo", myConnection)
            cmdGetProductInfo.CommandType = CommandType.StoredProcedure

            Dim oParam As SqlParameter
            oParam = cmdGetProductInfo.Parameters.Add("@Model", SqlDbType.VarChar, 10)
            oParam.Value = strProduct

            dadapter.SelectCommand = cmdGetProductInfo
            dadapter.Fill(myDataSet, "Product")

            ' populate DataSet from DataAdapter
            Dim strXML As String

            strXML = myDataSet.GetXml

            oParam = Nothing

            cmdGetProductInfo.Dispose()
            dadapter.Dispose()

            ' finally, return the dataset as an XML string
            Return (strXML)
        Catch e As Exception
            Console.Write(e.ToString)
        Finally

            myConnection.Close()
            myConnection.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Returns the products of one category as XML without a schema, optionally including
    ''' descriptions. On failure the error is logged and Nothing is returned.
    ''' </summary>
    <WebMethod()> _
    Public Function GetProductsForCategory(ByVal strCat As String, ByVal includeDesc As Boolean) As String

        ' create an SQL connection
        Dim myConnection As New SqlConnection
        Dim myDataSet As New DataSet
        Dim strXML As String

        Dim adapter As SqlDataAdapter
        Dim command As SqlCommand

        Try

            ' open the connection
            myConnection.ConnectionString = SQLConnectionString
            myConnection.Open()

            ' create the command object
            command = New SqlCommand("procProductsForCategory", myConnection)
            command.CommandType = CommandType.StoredProcedure

            ' create the input parameters
            Dim oParam As SqlParameter
            oParam = command.Parameters.Add("@Cat", SqlDbType.NVarChar, 50)
            oParam.Value = strCat

            oParam = command.Parameters.Add("@includeDesc", SqlDbType.NVarChar, 3)
            ' The procedure receives the flag as the text "Yes" or "No"; NVarChar(3) is just wide
            ' enough for "Yes".
            If includeDesc Then oParam.Value = "Yes" Else oParam.Value = "No"

            ' create the data adapter

            adapter = New SqlDataAdapter
            adapter.SelectCommand = command
            adapter.Fill(myDataSet, "Products")

            oParam = Nothing
            command.Dispose()

            ' create the XML
            strXML = myDataSet.GetXml
            Return strXML
        Catch e As Exception
            Console.Write(e.ToString)
        Finally

            ' The XML string already holds its own copy of the data, so disposing the DataSet here
            ' does not affect the returned value.
            myDataSet.Dispose()
            If Not adapter Is Nothing Then adapter.Dispose()
            myConnection.Close()
            myConnection.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Returns sales totals per product for a category between two dates, as XML without a schema.
    ''' On failure it logs the error and returns Nothing.
    ''' </summary>
    <WebMethod()> _
    Public Function GetSalesTotalsByProduct(ByVal strCat As String, _
                                      ByVal startDate As DateTime, _
                                      ByVal endDate As DateTime) As String

        ' declare variables
        Dim myConnection As New SqlConnection
        Dim myDataSet As New DataSet
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim strXML As String
        Try
            myConnection.ConnectionString = SQLConnectionString
            myConnection.Open()

            command = New SqlCommand("procSalesTotalsByProduct", myConnection)
            command.CommandType = CommandType.StoredProcedure

            ' create input param
            Dim oParam As SqlParameter = command.Parameters.Add("@Cat", SqlDbType.NVarChar, 50)
            oParam.Value = strCat

            ' create startDate and endDate input parameters
            oParam = command.Parameters.Add("@startDate", SqlDbType.DateTime)
            oParam.Value = startDate
            oParam = command.Parameters.Add("@endDate", SqlDbType.DateTime)
            oParam.Value = endDate

            adapter = New SqlDataAdapter
            adapter.SelectCommand = command

            ' This only clears the local variable; all three parameters stay in command.Parameters
            ' and are still sent by Fill.
            oParam = Nothing

            adapter.Fill(myDataSet, "Products")
            strXML = myDataSet.GetXml

            command.Dispose()
            Return strXML

        Catch e As Exception
            Console.Write(e.ToString)
        Finally

            If Not adapter Is Nothing Then adapter.Dispose()
            myDataSet.Dispose()
            myConnection.Close()
            myConnection.Dispose()
        End Try
    End Function


    <WebMethod()> Public Function GetCacheProducts() As String
        Dim oData As New DataSet
        Dim oDA As New SqlDataAdapter("procCacheProducts", SQLConnectionString)
        Dim oStream As New System.IO.MemoryStream
        Dim oSR As System.IO.StreamReader
        Try
            oDA.Fill(oData, "Products")
            ' WriteSchema puts the XSD in front of the data, so a client can rebuild the typed
            ' tables with ReadXml instead of inferring column types.
            oData.WriteXml(oStream, XmlWriteMode.WriteSchema)
            oStream.Flush()
            ' WriteXml leaves the position at the end of the stream; without rewinding, ReadToEnd
            ' would return an empty string.
            oStream.Position = 0
            ' StreamReader defaults to UTF-8, which matches the encoding WriteXml uses for a
            ' stream.
            oSR = New System.IO.StreamReader(oStream)
            Return oSR.ReadToEnd
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oData.Dispose()
            oDA.Dispose()
            oStream = Nothing
            oSR = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetCacheProducts: full table plus inline schema, returned as one XML string.
    ''' </summary>
    <WebMethod()> Public Function GetCacheCategories() As String
        Dim oData As New DataSet
        Dim oDA As New SqlDataAdapter("procCacheCategories", SQLConnectionString)
        Dim oStream As New System.IO.MemoryStream
        Dim oSR As System.IO.StreamReader
        Try
            oDA.Fill(oData, "Categories")
            oData.WriteXml(oStream, XmlWriteMode.WriteSchema)
            oStream.Flush()
            oStream.Position = 0
            oSR = New System.IO.StreamReader(oStream)
            Return oSR.ReadToEnd
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oData.Dispose()
            oDA.Dispose()
            oStream = Nothing
            oSR = Nothing
        End Try
    End Function
    <WebMethod()> Public Function GetCacheOrderTotalsMonth() As String
        Dim oData As New DataSet
        Dim oDA As New SqlDataAdapter("procCacheOrderTotalsMonth", SQLConnectionString)
        Dim oStream As New System.IO.MemoryStream
        Dim oSR As System.IO.StreamReader
        Try
            ' The month and year methods both name their table "OrderTotals", so a client tells
            ' the two results apart only by which method it called.
            oDA.Fill(oData, "OrderTotals")
            oData.WriteXml(oStream, XmlWriteMode.WriteSchema)
            oStream.Flush()
            oStream.Position = 0
            oSR = New System.IO.StreamReader(oStream)
            Return oSR.ReadToEnd
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oData.Dispose()
            oDA.Dispose()
            oStream = Nothing
            oSR = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetCacheOrderTotalsMonth, but filled from the yearly procedure.
    ''' </summary>
    <WebMethod()> Public Function GetCacheOrderTotalsYear() As String
        Dim oData As New DataSet
        Dim oDA As New SqlDataAdapter("procCacheOrderTotalsYear", SQLConnectionString)
        Dim oStream As New System.IO.MemoryStream
        Dim oSR As System.IO.StreamReader
        Try
            oDA.Fill(oData, "OrderTotals")
            oData.WriteXml(oStream, XmlWriteMode.WriteSchema)
            oStream.Flush()
            oStream.Position = 0
            oSR = New System.IO.StreamReader(oStream)
            Return oSR.ReadToEnd
        Catch e As Exception
            Console.Write(e.ToString)
        Finally
            oData.Dispose()
            oDA.Dispose()
            oStream = Nothing
            oSR = Nothing
        End Try
    End Function

End Class
