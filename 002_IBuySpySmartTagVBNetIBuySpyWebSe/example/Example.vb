' Calls the running web service through the client proxy at its default Url and prints what
' comes back. Start the service first (scripts/start.sh).
Module Example
    Sub Main()
        Dim service As New IBuySpyST()
        For Each product As DataRow In service.Products().Tables("Products").Rows
            Console.WriteLine("{0}  {1}  {2}", product("ModelNumber"), service.GetPrice(product("ModelNumber"), False), service.GetDesc(product("ModelNumber")))
        Next
        Console.WriteLine("Category 'Audio' has ID {0}", service.GetCategoryID("Audio"))
        Console.WriteLine(service.GetSalesTotalsByProduct("Cameras", Date.Today.AddYears(-1), Date.Today))
        Console.WriteLine("Picture of CAM-100: {0} bytes", service.GetImage("CAM-100").Length)
    End Sub
End Module
