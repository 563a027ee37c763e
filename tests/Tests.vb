' Each job of the web service, called through the client proxy against the service as
' scripts/start.sh runs it, with the sample data of SmartTagSDK_SQL.sql. Orders lie 3, 10, 100,
' 200 and 500 days before the day the schema was loaded.
Public Class ServiceTests
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so every Fact gets its own proxy aimed at
    ''' the proxy's default Url.
    ''' </summary>
    ReadOnly service As New IBuySpyST()

    ''' <summary>
    ''' The offsets count back from the test run's today, so they match the order days only when the
    ''' tests run on the day the schema was loaded.
    ''' </summary>
    Shared Function DaysAgo(days As Integer) As Date
        Return Date.Today.AddDays(-days)
    End Function

    ' The rows of an XML string the service returns, by their element name.
    Shared Function Rows(xml As String, name As String) As XmlNodeList
        Dim document As New XmlDocument()
        document.LoadXml(xml)
        ' GetElementsByTagName matches the name at any depth, in document order, and gives an
        ' empty list rather than an error when nothing matches.
        Return document.GetElementsByTagName(name)
    End Function

    ' The rows of a GetCache result, read back through its inline schema.
    Shared Function CachedTable(xml As String) As DataTable
        Dim data As New DataSet()
        ' ReadSchema takes column types from the schema inside the XML, so columns keep types such
        ' as Decimal and Integer instead of being read as strings; only the first table is
        ' returned.
        data.ReadXml(New IO.StringReader(xml), XmlReadMode.ReadSchema)
        Return data.Tables(0)
    End Function

    Shared Function QuantitiesByModel(table As DataTable) As Dictionary(Of String, Long)
        ' ToDictionary throws on a repeated ModelNumber, so each model must appear once in the
        ' totals.
        Return table.Rows.Cast(Of DataRow)().ToDictionary(Function(r) CStr(r("ModelNumber")), Function(r) CLng(r("Quantity")))
    End Function

    Shared Function ImageSize(bytes As Byte()) As Drawing.Size
        ' Decoding compares pictures by pixel size rather than by bytes; bytes that are not an
        ' image make FromStream throw.
        Using image As Drawing.Image = Drawing.Image.FromStream(New IO.MemoryStream(bytes))
            Return image.Size
        End Using
    End Function

    <Fact>
    Sub ApplicationStartsAndServesTheServiceDescription()
        ' Appending ?WSDL asks the endpoint for its service description, and finding the SOAP
        ' binding name shows the application is up.
        Dim wsdl As String = New Net.WebClient().DownloadString(service.Url & "?WSDL")
        Assert.Contains("IBuySpySTSoap", wsdl)
    End Sub

    <Fact>
    Sub ProductsAreKeyedByModelNumber()
        Dim table As DataTable = service.Products().Tables("Products")
        Assert.Equal(9, table.Rows.Count)
        Assert.Equal("ModelNumber", table.PrimaryKey.Single().ColumnName)
        ' Rows.Find works only because the returned table carries a primary key.
        Assert.Equal("Pocket Camera", table.Rows.Find("CAM-100")("ModelName"))
    End Sub

    <Fact>
    Sub CategoriesThroughBeginEndAreKeyedByName()
        ' The Begin/End pair runs without a callback or state, and EndCategories waits until the
        ' call completes.
        Dim table As DataTable = service.EndCategories(service.BeginCategories(Nothing, Nothing)).Tables("Categories")
        Assert.Equal(3, table.Rows.Count)
        Assert.Equal("CategoryName", table.PrimaryKey.Single().ColumnName)
        Assert.Equal(2, table.Rows.Find("Audio")("CategoryID"))
    End Sub

    <Fact>
    Sub GetImageReturnsThePictureElseNoImage()
        Dim folder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../001_SmartTagSDKWebService/src/Images/")
        Dim picture As Drawing.Size = ImageSize(IO.File.ReadAllBytes(folder & "OUT-3.gif"))
        Dim noImage As Drawing.Size = ImageSize(IO.File.ReadAllBytes(folder & "NoImage.gif"))
        ' The later checks tell the real picture from the placeholder only if the two sizes
        ' differ.
        Assert.NotEqual(noImage, picture)
        Assert.Equal(picture, ImageSize(service.GetImage("OUT-3")))
        Assert.Equal(noImage, ImageSize(service.GetImage("no-such-model")))
        ' A model number that climbs out of the image folder still gets the placeholder.
        Assert.Equal(noImage, ImageSize(service.GetImage("../Web.config")))
        ' A picture that cannot be decoded gives Nothing, not a fault.
        IO.File.WriteAllText(folder & "BROKEN-1.gif", "not a picture")
        Try
            Assert.Null(service.GetImage("BROKEN-1"))
        Finally
            ' Deleting in Finally restores the folder even when the assertion fails, so later
            ' tests and runs are unaffected.
            IO.File.Delete(folder & "BROKEN-1.gif")
        End Try
    End Sub

    <Fact>
    Sub GetOrderDataByProductIncludesBothEndsOfTheRange()
        Dim sales As XmlNodeList = Rows(service.GetOrderDataByProduct("CAM-100", DaysAgo(100), DaysAgo(3)), "Sales")
        ' Orders lie exactly 100 and 3 days back, so this list loses an ID if either bound is made
        ' exclusive.
        Assert.Equal({"3", "2", "1"}, sales.Cast(Of XmlElement)().Select(Function(s) s("OrderID").InnerText))
    End Sub

    <Fact>
    Sub GetOrderDataByProductFaultsWhenItsCallFails()
        ' SQL Server's datetime cannot hold year 1; the method passes the error on, so the caller gets a fault.
        Assert.Throws(Of Web.Services.Protocols.SoapException)(Function() service.GetOrderDataByProduct("CAM-100", Date.MinValue, DaysAgo(3)))
    End Sub

    <Fact>
    Sub GetPriceByIdAndByModelNumber()
        ' The second argument chooses the lookup: True reads the first as a product ID, False as a
        ' model number.
        Assert.Equal(249.5D, service.GetPrice("2", True))
        Assert.Equal(24.75D, service.GetPrice("OUT-2", False))
    End Sub

    <Fact>
    Sub GetDescReturnsTheDescription()
        Assert.Equal("Light ear buds with a short cord.", service.GetDesc("AUD-10"))
    End Sub

    <Fact>
    Sub GetProductIDReturnsTheID()
        Assert.Equal(8L, service.GetProductID("OUT-2"))
    End Sub

    <Fact>
    Sub GetCategoryIDReturnsTheID()
        Assert.Equal(3L, service.GetCategoryID("Outdoor"))
    End Sub

    <Fact>
    Sub UnknownInputGivesZeroOrNothing()
        ' Unknown keys give zero for numbers, Nothing for text and an empty XML result, never a
        ' fault.
        Assert.Equal(0D, service.GetPrice("99", True))
        Assert.Equal(0D, service.GetPrice("NO-SUCH", False))
        Assert.Null(service.GetDesc("NO-SUCH"))
        Assert.Equal(0L, service.GetProductID("NO-SUCH"))
        Assert.Equal(0L, service.GetCategoryID("No such category"))
        Assert.Empty(Rows(service.GetProductInfo("NO-SUCH"), "Product"))
    End Sub

    <Fact>
    Sub GetProductInfoDescribesTheProduct()
        Dim product As XmlElement = Rows(service.GetProductInfo("OUT-2"), "Product").Cast(Of XmlElement)().Single()
        Assert.Equal("Lantern", product("ModelName").InnerText)
        Assert.Equal("Outdoor", product("CategoryName").InnerText)
        ' The text keeps four decimal places, so the assertion compares against "24.7500", not
        ' "24.75".
        Assert.Equal("24.7500", product("UnitCost").InnerText)
    End Sub

    <Fact>
    Sub GetProductsForCategoryGivesDescriptionsOnlyWhenAsked()
        Dim withDesc As XmlNodeList = Rows(service.GetProductsForCategory("Audio", True), "Products")
        Dim withoutDesc As XmlNodeList = Rows(service.GetProductsForCategory("Audio", False), "Products")
        Assert.Equal(3, withDesc.Count)
        Assert.Equal(3, withoutDesc.Count)
        Assert.Equal("Light ear buds with a short cord.", withDesc(0)("Description").InnerText)
        ' Without descriptions the Description element is left out entirely, so the indexer
        ' returns Nothing.
        Assert.Null(withoutDesc(0)("Description"))
    End Sub

    <Fact>
    Sub GetSalesTotalsByProductSumsTheRange()
        Dim totals As XmlNodeList = Rows(service.GetSalesTotalsByProduct("Cameras", DaysAgo(100), DaysAgo(3)), "Products")
        Assert.Equal({"CAM-100", "CAM-200"}, totals.Cast(Of XmlElement)().Select(Function(t) t("ModelNumber").InnerText))
        Assert.Equal("7", totals(0)("Quantity").InnerText)
        Assert.Equal("869.9700", totals(0)("SalesTotal").InnerText)
    End Sub

    <Fact>
    Sub GetCacheProductsCarriesItsSchema()
        Dim table As DataTable = CachedTable(service.GetCacheProducts())
        Assert.Equal("Products", table.TableName)
        Assert.Equal(9, table.Rows.Count)
        ' The type is Decimal only because CachedTable reads the inline schema.
        Assert.Equal(GetType(Decimal), table.Columns("UnitCost").DataType)
    End Sub

    <Fact>
    Sub GetCacheCategoriesCarriesItsSchema()
        Dim table As DataTable = CachedTable(service.GetCacheCategories())
        Assert.Equal("Categories", table.TableName)
        Assert.Equal(GetType(Integer), table.Columns("CategoryID").DataType)
        Assert.Equal(3, table.Rows.Count)
    End Sub

    <Fact>
    Sub GetCacheOrderTotalsMonthCountsTheLastMonth()
        Dim table As DataTable = CachedTable(service.GetCacheOrderTotalsMonth())
        Assert.Equal("OrderTotals", table.TableName)
        Dim quantities = QuantitiesByModel(table)
        Assert.Equal(3L, quantities("CAM-100"))
        ' Within the last month, CAM-100 has a quantity of 3 and CAM-200 has no order at all, so
        ' it has no row.
        Assert.False(quantities.ContainsKey("CAM-200"))
    End Sub

    <Fact>
    Sub GetCacheOrderTotalsYearCountsTheLastYear()
        Dim quantities = QuantitiesByModel(CachedTable(service.GetCacheOrderTotalsYear()))
        ' The year covers the orders 3, 10, 100 and 200 days back, and the one 500 days back drops
        ' out; CAM-100 adds up to 7, the same as over 3 to 100 days, and CAM-300 has no order in
        ' the year.
        Assert.Equal(7L, quantities("CAM-100"))
        Assert.Equal(1L, quantities("AUD-30"))
        Assert.False(quantities.ContainsKey("CAM-300"))
    End Sub
End Class
