' Example host program for BQInstrument2014: records usage for two forms, sends it as a CSV file by
' FTP and as JSON to the usage web API, then deletes the CSV file and the keys.
' Usage: Example.exe <ftp url, as ftp://127.0.0.1:2121/> <web api url> <user> <password>
Module Program

    Sub Main(ByVal args As String())
        gs_AppCode = "ExampleApp"
        gs_ProductCode = "EX1"
        gs_CompanyName = "Example Company"
        gs_LicenseKey = "none"
        gs_ProductVersion = "1.0"
        gs_DataProvider = "SQLite"
        gs_UserID = Environment.UserName
        gs_FTPHost = args(0)
        gs_AuthUserID = args(2)
        gs_AuthPassword = args(3)
        gs_CSVFileName = "usage.csv"
        gs_CSVFileNamePath = IO.Path.Combine(IO.Path.GetTempPath(), gs_CSVFileName)

        For Each form As String In New String() {"frmOrders", "frmCustomers"}
            gf_SaveRegSetting(gs_AppCode & "\Usage", form, "Seconds", 90)
            gf_SaveRegSetting(gs_AppCode & "\Usage", form, "Count", 3)
            gf_SaveRegSetting(gs_AppCode & "\Usage", form, "FirstTimeStartDate", Now.AddDays(-7).ToString)
            gf_SaveRegSetting(gs_AppCode & "\Usage", form, "EndDate", Now.ToString)
        Next

        gf_WriteRegistryToCSVFile()
        Console.WriteLine(If(gf_UploadFTPFile(), "CSV sent to ", "CSV not sent to ") & gs_FTPHost)

        Dim json As String = gf_WriteRegistryToJSONStream()
        Console.WriteLine(gf_POSTUsageDataUsingWebAPI(args(1), json, UserName:=args(2), PassWord:=args(3)))

        gp_DeleteCSVFile(gs_AppCode, "Usage")
        gp_DeleteKeys(gs_AppCode, "Usage")
    End Sub

End Module
