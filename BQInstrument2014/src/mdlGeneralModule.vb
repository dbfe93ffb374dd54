' Shared helpers for a Windows Forms app that keep per-application settings under a CurrentUser
' registry subtree and export the per-form usage data recorded there. Usage is stored as one
' registry subkey per form under the application code's Usage key. gf_WriteRegistryToCSVFile
' appends those values as rows to the file at gs_CSVFileNamePath, gf_UploadFTPFile sends that file
' to gs_FTPHost, and gp_DeleteCSVFile removes it. gf_WriteRegistryToJSONStream turns the same
' subkeys into a JSON array that gf_POSTUsageDataUsingWebAPI can post to a web service. The public
' gs_ fields act as module-wide state: gs_AppCode, the file path and the identity fields must be
' set before the exports run, and the exports overwrite the per-row fields as they go.
Imports System.Text
Imports System.IO
Imports System.Net
Imports Microsoft.Win32

Public Module mdlGeneralModule

    'Declare strings used to build up an xml string for report processing
    Public gs_ConnectionString As String
    Public gs_HelpFilePath As String
    Public gs_VelroVioProdCode As String
    Public gs_CompanyName As String
    Public gs_AppPath As String

    ''' <summary>
    ''' gs_AppCode names the registry folder used by every registry helper here, and both export
    ''' routines read its Usage subkey.
    ''' </summary>
    Public gs_AppCode As String
    Public gs_LicenseKey As String
    Public gs_ProductVersion As String
    Public gs_DataProvider As String
    Public gs_UserID As String

    'These are for sending the text or CSV file to the FTP server when the user clicks 
    'the Send Now on the Gather and Send form
    Public gs_FTPHost As String
    Public gs_AuthUserID As String
    Public gs_AuthPassword As String

    'these are used for the CSV file
    Public gs_CSVFileName As String
    Public gs_CSVFileNamePath As String
    Public gs_ProductCode As String
    ''' <summary>
    ''' gs_FormName through gs_EndDate are scratch fields that each export loop reassigns for every
    ''' Usage subkey, so after an export they hold the values of the last subkey read.
    ''' </summary>
    Public gs_FormName As String
    Public gs_Seconds As String
    Public gs_Count As String
    Public gs_StartDate As String
    Public gs_EndDate As String
    Public gs_TransactionDate As String
    Public gs_UsageSeconds As String
    Public gs_BRINOMEXServerAddress As String

    'standard error handler
    Public Sub gp_ExceptionHandler(ByRef ex As System.Exception, Optional ByVal noMessage As Boolean = False)
        Dim Msg As String
        Dim Msg1 As String

        Msg1 = "VelroVio has detected an error in the application. Please contact VelroVio" & ControlChars.NewLine
        Msg1 = Msg1 & "technical support for assistance. You can do so by sending an email" & ControlChars.NewLine
        Msg1 = Msg1 & "to ""support@vendor.example"" or by calling 555-0100. The error details are:" & ControlChars.NewLine & ControlChars.NewLine

        Msg = "Error Source: " & ex.Source & ControlChars.NewLine
        Msg = Msg & "Error Message: " & ex.Message & ControlChars.NewLine
        Msg = Msg & ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine

        Msg1 = Msg1 & Msg & "Thank You." & ControlChars.NewLine
        If ex.Message = "Disk or network error." Then
            MsgBox("The connection to the server is lost.Application needs to be restarted.")
            Application.Restart()
        Else
            If noMessage = False Then
                MsgBox(Msg1, MsgBoxStyle.Exclamation, "Warning")
                ' DoEvents lets pending window messages run after the modal dialog closes and
                ' before the beep.
                Application.DoEvents()
                Beep()
                'Else, do nothing
            End If
        End If
    End Sub


    'general function for saving a registry setting
    Public Sub gf_SaveRegSetting(ByRef AppCode As String, ByRef SectionName As String, ByRef KeyName As String, ByRef KeyValue As Object)
        Dim R As RegistryKey
        Dim mKey, mValue, BaseRegKey As String
        Try
            BaseRegKey = "SOFTWARE\BRINOMEX\" & AppCode & "\" & Trim(SectionName)
            R = Registry.CurrentUser.CreateSubKey(BaseRegKey)
            mKey = Trim(KeyName)
            ' Trim on an Object converts it to a string first, so numbers and dates are stored as
            ' their text form and never as typed registry values.
            mValue = Trim(KeyValue)
            R.SetValue(mKey, mValue)
            R.Close()
        Catch
            MessageBox.Show(Err.Description)
        End Try
    End Sub

    'general function for getting a registry setting
    Public Function gf_GetRegSetting(ByVal AppCode As String, ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String)
        Dim R As RegistryKey
        Dim mKey, mValue, BaseRegKey As String
        mKey = Trim(KeyName)
        BaseRegKey = "SOFTWARE\BRINOMEX\" & AppCode & "\" & Trim(SectionName)
        R = Registry.CurrentUser.OpenSubKey(BaseRegKey)
        ' A missing key returns DefaultValue as given, untrimmed; a missing value inside an
        ' existing key returns DefaultValue through GetValue and is trimmed below.
        If R Is Nothing Then
            Return DefaultValue
        End If
        mValue = R.GetValue(mKey, DefaultValue)
        gf_GetRegSetting = Trim(mValue)
        If Not R Is Nothing Then
            R.Close()
        End If
    End Function

    'general function for deleting a registry setting
    Public Sub gp_DeleteKeys(ByVal AppCode As String, ByVal FormName As String)
        Dim R As RegistryKey
        Dim mKey, BaseRegKey As String
        Dim Rkey As RegistryKey
        BaseRegKey = "SOFTWARE\BRINOMEX\" & AppCode
        R = Registry.CurrentUser.OpenSubKey(BaseRegKey, True)
        mKey = "SOFTWARE\BRINOMEX\" & AppCode & "\" & FormName
        Rkey = Registry.CurrentUser.OpenSubKey(mKey, True)
        If Not Rkey Is Nothing Then
            Rkey.Close()
            R.DeleteSubKeyTree(Trim(FormName))
            R.Close()
            R = Nothing
        ElseIf Not R Is Nothing Then
            R.Close()
        End If
        Rkey = Nothing

    End Sub


    'Removes characters that are illegal in windows filenames and paths, and spaces
    Public Function gf_CleanFileNameString(ByVal sInput As String) As String

        Dim sTmp As String

        sTmp = sInput.Replace("\", "").Replace("/", "").Replace(":", "").Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "").Replace("|", "").Replace(" ", "")
        Return sTmp
    End Function

    ''' <summary>
    ''' Appends one quoted row per form subkey under AppCode\Usage to the file at
    ''' gs_CSVFileNamePath. The header is written only when the file is created, so repeated calls
    ''' keep a single header at the top and add rows below it. If opening or creating the file
    ''' raises an IOException, the method returns with no rows written and no message; other
    ''' failures close the writer and go to gp_ExceptionHandler.
    ''' </summary>
    Public Sub gf_WriteRegistryToCSVFile()
        'open the registry, read each key and write to CSV file.

        '======================
        Dim CSVFileInfo As FileInfo
        Dim MyCSVFileWriter As StreamWriter

        Try

            CSVFileInfo = New FileInfo(gs_CSVFileNamePath)
            If CSVFileInfo.Exists Then
                Try

                    ' AppendText keeps rows written by earlier calls; nothing is read back, so
                    ' rows exported twice appear twice.
                    MyCSVFileWriter = CSVFileInfo.AppendText

                Catch ex As System.IO.IOException

                    Exit Sub
                End Try
            Else

                Try

                    MyCSVFileWriter = CSVFileInfo.CreateText()

                    'add the csv file header
                    Dim CSVFileHeader As String = "ProductCode,ModuleID,Seconds,Count,StartDate,EndDate,CompanyName,LogDate,LicenseKey,ProductVersion,DataProvider"
                    MyCSVFileWriter.WriteLine(CSVFileHeader)
                    MyCSVFileWriter.Flush()

                Catch ex As System.IO.IOException

                    Exit Sub
                End Try
            End If

            'open key and enumerate key and sub keys, read all
            'value owned by each key
            Dim RegKey As String = "SOFTWARE\BRINOMEX\" & gs_AppCode & "\Usage"
            Dim Rkey As RegistryKey = Registry.CurrentUser.OpenSubKey(RegKey)

            If Not Rkey Is Nothing Then

                If Rkey.SubKeyCount > 0 Then 'there are registry keys

                    Dim forms As String() = Rkey.GetSubKeyNames
                    Dim s As String
                    For Each s In forms
                        gs_FormName = s
                        ' Counters default to "0" and dates default to the current time when a
                        ' value is missing. The date text from the registry is converted to Date
                        ' when passed to MakeUSDATE, using the current culture, and returns in
                        ' month/day/year form with the time of day because IsLongDate is True.
                        gs_Seconds = gf_GetRegSetting(gs_AppCode & "\Usage", s, "Seconds", "0")
                        gs_Count = gf_GetRegSetting(gs_AppCode & "\Usage", s, "Count", "0")
                        gs_StartDate = MakeUSDATE(gf_GetRegSetting(gs_AppCode & "\Usage", s, "FirstTimeStartDate", Now.ToString), True)
                        gs_EndDate = MakeUSDATE(gf_GetRegSetting(gs_AppCode & "\Usage", s, "EndDate", Now.ToString), True)

                        'insert a record into LogData
                        'CREATE TABLE LogData (
                        '    ProdCode varchar(50),
                        '    ModuleID varchar(50),
                        '    Seconds varchar(50),
                        '    Count varchar(50),
                        '    StartDate varchar(50),
                        '    EndDate varchar(50),
                        '    CompanyName varchar(50),
                        '    LogDate varchar(255),
                        '    LicenseKey varchar(50),
                        '    ProductVersion varchar(50),
                        '    DataProvider varchar(50));
                        Dim LogDataStr As String = "" & _
                                                        """" & gs_ProductCode & """," & _
                                                        """" & gs_FormName & """," & _
                                                        """" & gs_Seconds & """," & _
                                                        """" & gs_Count & """," & _
                                                        """" & gs_StartDate & """," & _
                                                        """" & gs_EndDate & """," & _
                                                        """" & gs_CompanyName & """," & _
                                                        """" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & """," & _
                                                        """" & gs_LicenseKey & """," & _
                                                        """" & gs_ProductVersion & """," & _
                                                        """" & gs_DataProvider & """"
                        ' Each field is wrapped in double quotes. LogDate is the current time
                        ' converted to UTC in its default string form, not passed through
                        ' MakeUSDATE like the other dates. Flushing after every row keeps rows
                        ' already written on disk if a later subkey fails.
                        MyCSVFileWriter.WriteLine(LogDataStr)
                        MyCSVFileWriter.Flush()

                    Next

                End If
                Rkey.Close()

            End If

            ' Reached only when no exception occurred; the Catch block closes the writer on the
            ' failure path. If the Usage key is missing, a newly created file is left holding just
            ' its header.
            MyCSVFileWriter.Close()
        Catch ex As Exception

            If Not MyCSVFileWriter Is Nothing Then
                MyCSVFileWriter.Close()
            End If
            gp_ExceptionHandler(ex)
        End Try
        ''======================


    End Sub


    ''' <summary>
    ''' Deletes the file at gs_CSVFileNamePath if it exists. An IOException, such as the file being
    ''' open elsewhere, is swallowed and leaves the file in place; other exceptions from Delete
    ''' reach the caller.
    ''' </summary>
    Public Sub gp_DeleteCSVFile(ByVal AppCode As String, ByVal FormName As String)

        Dim CSVFileInfo As FileInfo
        CSVFileInfo = New FileInfo(gs_CSVFileNamePath)
        If CSVFileInfo.Exists Then
            Try

                CSVFileInfo.Delete()
            Catch ex As System.IO.IOException

                Exit Sub
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Uploads the file at gs_CSVFileNamePath to gs_FTPHost under a new name and returns True, or
    ''' False if opening the request stream or copying fails. No return type is declared, so the
    ''' Boolean comes back as Object. Exceptions from creating the request or opening the local file
    ''' are outside the Try and reach the caller.
    ''' </summary>
    Public Function gf_UploadFTPFile()

        Dim buffer(2047) As Byte
        Dim readCount As Integer

        'Build the file names and the URL
        Dim csvFileNameTimeStamp As String
        Dim csvFileName As String
        Dim csvFileURL As String
        ' The date parts are joined without zero padding, and the week number of the year follows
        ' an underscore; for example month 3, day 4, hour 2, minute 5 and second 9 give 34259
        ' after the year. Because such digit strings can repeat, the GUID appended next is what
        ' keeps each upload's file name unique.
        csvFileNameTimeStamp = "" & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & "_" & DatePart(DateInterval.WeekOfYear, Now())
        csvFileName = csvFileNameTimeStamp & "_" & Guid.NewGuid.ToString & ".csv"
        csvFileURL = gs_FTPHost & csvFileName

        'Set the request type to FTP Request
        Dim ftpRequest As FtpWebRequest = WebRequest.Create(csvFileURL)
        ftpRequest.Credentials = New Net.NetworkCredential(gs_AuthUserID, gs_AuthPassword)
        ' KeepAlive False closes the control connection after this request, and UseBinary False
        ' sends the file in ASCII mode, which suits the text CSV.
        ftpRequest.KeepAlive = False
        ftpRequest.UseBinary = False
        ftpRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile

        Dim fileInfo As FileInfo
        fileInfo = New FileInfo(gs_CSVFileNamePath)

        ' ContentLength is the local file's size in bytes, read before the file is opened.
        ftpRequest.ContentLength = fileInfo.Length

        Using fileStream As System.IO.FileStream = fileInfo.OpenRead()
            Try
                Using ftpWRequestStream As System.IO.Stream = ftpRequest.GetRequestStream()
                    Do
                        ' The file is copied in chunks the size of buffer, 2048 bytes.
                        readCount = fileStream.Read(buffer, 0, buffer.Length)
                        ftpWRequestStream.Write(buffer, 0, readCount)
                    Loop While readCount >= buffer.Length
                    ftpWRequestStream.Close()
                End Using

            Catch ex As Exception
                Return False
            Finally
                fileStream.Close()

            End Try

        End Using

        ftpRequest = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Percent-encodes a fixed set of reserved and unsafe characters; letters, digits and anything
    ''' not listed, including non-ASCII characters, pass through unchanged. "%" is replaced first
    ''' because every later replacement inserts a "%": "a b%" becomes "a b%25" and then "a%20b%25",
    ''' whereas replacing "%" last would turn "%20" into "%2520". Nothing compares equal to "" in
    ''' Visual Basic, so it also returns an empty string.
    ''' </summary>
    Public Function MyUrlEncode(ByVal URLin As String) As String

        Dim OutStr As String
        OutStr = ""
        Select Case URLin
            Case ""
                Return ""
            Case Else

                OutStr = URLin
                OutStr = OutStr.Replace("%", "%25")
                OutStr = OutStr.Replace("$", "%24")
                OutStr = OutStr.Replace("&", "%26")
                OutStr = OutStr.Replace("+", "%2B")
                OutStr = OutStr.Replace(",", "%2C")
                OutStr = OutStr.Replace("/", "%2F")
                OutStr = OutStr.Replace(":", "%3A")
                OutStr = OutStr.Replace(";", "%3B")
                OutStr = OutStr.Replace("=", "%3D")
                OutStr = OutStr.Replace("?", "%3F")
                OutStr = OutStr.Replace("@", "%40")
                OutStr = OutStr.Replace(" ", "%20")
                OutStr = OutStr.Replace("""", "%22")
                OutStr = OutStr.Replace("<", "%3C")
                OutStr = OutStr.Replace(">", "%3E")
                OutStr = OutStr.Replace("#", "%23")
                OutStr = OutStr.Replace("{", "%7B")
                OutStr = OutStr.Replace("}", "%7D")
                OutStr = OutStr.Replace("|", "%7C")
                OutStr = OutStr.Replace("\", "%5C")
                OutStr = OutStr.Replace("^", "%5E")
                OutStr = OutStr.Replace("~", "%7E")
                OutStr = OutStr.Replace("[", "%5B")
                OutStr = OutStr.Replace("]", "%5D")
                OutStr = OutStr.Replace("`", "%60")
                Return OutStr
        End Select

    End Function


    ''' <summary>
    ''' Formats a date as month/day/year without zero padding, as in the example below. With
    ''' IsLongDate the culture's long time string is appended and its time separator is forced to
    ''' ":", so a culture showing "14.05.09" yields "14:05:09". A.M. and P.M. markers become AM and
    ''' PM, and that replacement upper-cases the whole string. If building the date part raises an
    ''' error, On Error Resume Next lets the fixed fallback date text be used instead.
    ''' </summary>
    Public Function MakeUSDATE(ByVal inDate As Date, Optional ByVal IsLongDate As Boolean = False) As String
        Dim USVDate As String

        'Human readable dates: 1/13/2003
        On Error Resume Next
        Dim outDate As String

        outDate = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
        If Err.Number Then
            outDate = "01/01/1990"

        End If
        USVDate = outDate
        'No Universal Time Zone conversion is necessary here
        If IsLongDate Then
            USVDate = outDate & " " & inDate.ToLongTimeString
            If System.Globalization.DateTimeFormatInfo.CurrentInfo.TimeSeparator <> ":" Then
                'If the current culture's time separator is not a colon, replace the colon in the result
                USVDate = USVDate.Replace(System.Globalization.DateTimeFormatInfo.CurrentInfo.TimeSeparator, ":")
            End If
        End If
        If USVDate.ToUpper.Contains("A.M.") Or USVDate.ToUpper.Contains("P.M.") Then
            'If the result contains A.M. or P.M., remove the periods from those values
            USVDate = USVDate.ToUpper.Replace("A.M.", "AM").Replace("P.M.", "PM")
        End If
        Return USVDate
    End Function

    ''' <summary>
    ''' Posts pDataInJson as a UTF-8 JSON body to URL and returns the response body as text.
    ''' Failures never throw: a message containing "timed out" returns "timed out error" and any
    ''' other exception returns "Error", so a caller can tell a failure from a real reply only by
    ''' comparing with these strings. The Basic Authorization header is built from UserName and
    ''' PassWord even when no proxy is used, so the same pair serves both the proxy and the service.
    ''' </summary>
    Public Function gf_POSTUsageDataUsingWebAPI(ByVal URL As String, ByVal pDataInJson As String, Optional ByVal UseProxy As Boolean = False, _
                                                Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, _
                                                Optional ByVal Domain As String = "", Optional ByVal UserName As String = "", _
                                                Optional ByVal PassWord As String = "", Optional ByVal pTimeOut As Int16 = 2000) As String
        Try
            Dim returnValue As String = Nothing

            Dim request As WebRequest = WebRequest.Create(URL)

            If UseProxy Then
                Dim wp As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    wp.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    wp.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                request.Proxy = wp
            End If


            ' Example: user "u" and password "p" give the header value "Basic " followed by the
            ' Base64 of "u:p", which is "dTpw".
            Dim svcCredentials As Byte() = System.Text.Encoding.UTF8.GetBytes( _
             UserName & ":" & PassWord)
            request.Headers("Authorization") = "Basic " + Convert.ToBase64String(svcCredentials)

            request.Method = "POST"
            ' Timeout is in milliseconds, so the default of 2000 allows two seconds; as an Int16
            ' it cannot exceed 32767.
            request.Timeout = pTimeOut
            request.ContentType = "application/json; charset=utf-8"
            ' The length is counted in UTF-8 bytes to match the StreamWriter below, which writes
            ' UTF-8 by default; a character count would misstate the length of non-ASCII text.
            request.ContentLength = Encoding.UTF8.GetByteCount(pDataInJson)

            Dim dataStream As StreamWriter = _
            New StreamWriter(request.GetRequestStream())

            dataStream.Write(pDataInJson)
            dataStream.Flush()
            dataStream.Close()


            ' GetResponse throws for HTTP error status codes, so such replies end in the Catch and
            ' return "Error" rather than their body.
            Dim response As WebResponse = request.GetResponse()

            Dim reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
            returnValue = reader.ReadToEnd()
            reader.Close()

            Return returnValue
        Catch ex As Exception
            If ex.Message.Contains("timed out") Then

                Return "timed out error"
            Else
                Return "Error"
            End If

        End Try


    End Function

    ''' <summary>
    ''' Builds a JSON array with one object per form subkey under AppCode\Usage and returns it as a
    ''' string. The fields follow the CSV export's order plus a trailing UserID. StartDate and
    ''' EndDate are date-only here because IsLongDate is False, and Seconds and Count are written
    ''' with WriteNumber, so they appear unquoted, unlike in the CSV.
    ''' </summary>
    Public Function gf_WriteRegistryToJSONStream() As String
        '======================
        Dim strm As New System.IO.StringWriter()
        ' The writer fills strm in memory, and nothing is written to disk.
        Dim myJSONStreamWriter As New Jayrock.Json.JsonTextWriter(strm)
        Try

            'open key and enumerate key and sub keys, read all
            'value owned by each key
            Dim RegKey As String = "SOFTWARE\BRINOMEX\" & gs_AppCode & "\Usage"
            Dim Rkey As RegistryKey = Registry.CurrentUser.OpenSubKey(RegKey)

            If Not Rkey Is Nothing Then

                If Rkey.SubKeyCount > 0 Then 'there are registry keys

                    Dim forms As String() = Rkey.GetSubKeyNames
                    Dim s As String

                    'write the array start character to indicate that this is a JSON array
                    myJSONStreamWriter.WriteStartArray()

                    For Each s In forms
                        gs_FormName = s
                        gs_Seconds = gf_GetRegSetting(gs_AppCode & "\Usage", s, "Seconds", "0")
                        gs_Count = gf_GetRegSetting(gs_AppCode & "\Usage", s, "Count", "0")
                        gs_StartDate = MakeUSDATE(gf_GetRegSetting(gs_AppCode & "\Usage", s, "FirstTimeStartDate", Now.ToString), False)
                        gs_EndDate = MakeUSDATE(gf_GetRegSetting(gs_AppCode & "\Usage", s, "EndDate", Now.ToString), False)

                        'insert a record into LogData
                        'CREATE TABLE LogData (
                        '    ProdCode varchar(50),
                        '    ModuleID varchar(50),
                        '    Seconds varchar(50),
                        '    Count varchar(50),
                        '    StartDate varchar(50),
                        '    EndDate varchar(50),
                        '    CompanyName varchar(50),
                        '    LogDate varchar(255),
                        '    LicenseKey varchar(50),
                        '    ProductVersion varchar(50),
                        '    DataProvider varchar(50));

                        'add an array element to indicate the start of a new Log Data Json object
                        myJSONStreamWriter.WriteStartObject()
                        myJSONStreamWriter.WriteMember("ProdCode")
                        myJSONStreamWriter.WriteString(gs_ProductCode)
                        myJSONStreamWriter.WriteMember("ModuleID")
                        myJSONStreamWriter.WriteString(gs_FormName)
                        myJSONStreamWriter.WriteMember("Seconds")
                        myJSONStreamWriter.WriteNumber(gs_Seconds)
                        myJSONStreamWriter.WriteMember("Count")
                        myJSONStreamWriter.WriteNumber(gs_Count)
                        myJSONStreamWriter.WriteMember("StartDate")
                        myJSONStreamWriter.WriteString(gs_StartDate)
                        myJSONStreamWriter.WriteMember("EndDate")
                        myJSONStreamWriter.WriteString(gs_EndDate)
                        myJSONStreamWriter.WriteMember("CompanyName")
                        myJSONStreamWriter.WriteString(gs_CompanyName)
                        myJSONStreamWriter.WriteMember("LogDate")
                        ' LogDate goes through MakeUSDATE with the time part, so it shares the
                        ' month/day/year layout of the other dates, unlike the CSV export's raw
                        ' UTC text.
                        myJSONStreamWriter.WriteString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True))
                        myJSONStreamWriter.WriteMember("LicenseKey")
                        myJSONStreamWriter.WriteString(gs_LicenseKey)
                        myJSONStreamWriter.WriteMember("ProductVersion")
                        myJSONStreamWriter.WriteString(gs_ProductVersion)
                        myJSONStreamWriter.WriteMember("DataProvider")
                        myJSONStreamWriter.WriteString(gs_DataProvider)
                        myJSONStreamWriter.WriteMember("UserID")
                        myJSONStreamWriter.WriteString(gs_UserID)
                        myJSONStreamWriter.WriteEndObject()

                    Next

                    myJSONStreamWriter.WriteEndArray()
                    ' Flush pushes any buffered output into strm before it is read below.
                    myJSONStreamWriter.Flush()

                End If
                Rkey.Close()

            End If

        Catch ex As Exception

            ' The error is shown to the user, and any JSON written so far is discarded.
            gp_ExceptionHandler(ex)
            Return String.Empty
        End Try

        ' When the Usage key is missing or has no subkeys, nothing is written, so the result is an
        ' empty string rather than an empty array. A failure while writing also gives an empty
        ' string, never part of an array.
        If strm.ToString.Length > 0 Then

            Return strm.ToString
        Else
            Return String.Empty
        End If


        ''======================


    End Function

End Module
