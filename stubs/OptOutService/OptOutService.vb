' Stand-in for the vendor's opt-out web service, the SOAP service the OptOutNotifier proxy
' (005_TormeFen/src/OptOutServices/OptOutNotifier.vb) talks to; its real address is not reachable.
' "mono OptOutService.exe <port>" answers the proxy's SOAP 1.1 document/literal requests on
' http://127.0.0.1:<port>/ (any path), only for the operations AltaVel and TormeFen call.
' State is kept in memory while it runs. The URI list starts from OptOutService.uris.txt beside
' the program (one domain a line) and grows by the advertised domains of each spam report.
' The licence operations (subscriberStatus, registerProduct, registerNowByMemberIDWithLeadSource)
' always refuse: no status that unlocks anything, no registration.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Module OptOutService

    Private Const ServiceNs As String = "http://tempuri.org/OptOutNotifier"
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ' The URI list: ID, URI, D (1 = removed) and when the row last changed.
    Private uris As New DataTable("UR")
    ' The spam reports and the advertised domains of each.
    Private reports As New DataTable("SpamReport")
    Private domains As New DataTable("SpamReportDomain")

    Function Main(ByVal args As String()) As Integer
        Dim port As Integer
        If args.Length = 0 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("Usage: mono OptOutService.exe <port>")
            Return 1
        End If
        InitState()

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("OptOutService listening on http://127.0.0.1:" & port & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                HandleRequest(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Loop
    End Function

    Private Sub InitState()
        uris.Columns.Add("ID", GetType(Integer))
        uris.Columns.Add("URI", GetType(String))
        uris.Columns.Add("D", GetType(Integer))
        uris.Columns.Add("Changed", GetType(DateTime))

        reports.Columns.Add("SpamReportID", GetType(Integer))
        reports.Columns.Add("MemberID", GetType(Integer))
        reports.Columns.Add("EmailAddress", GetType(String))
        reports.Columns.Add("SpamReportSendDate", GetType(DateTime))
        reports.Columns.Add("SpamSenderEmail", GetType(String))
        reports.Columns.Add("SpamMessageText", GetType(String))
        reports.Columns.Add("UnsubscribeProcessed", GetType(Boolean))
        reports.Columns.Add("UnsubscribeSuccesful", GetType(DateTime))
        reports.Columns.Add("OptOutMethodID", GetType(Integer))
        reports.Columns.Add("OptOutMethod", GetType(String))

        domains.Columns.Add("SpamReportID", GetType(Integer))
        domains.Columns.Add("domain", GetType(String))
        domains.Columns.Add("GlobalBlockStatus", GetType(String))

        ' Seed rows date from 1/1/2000, the date the add-in sends for its first full pull.
        Dim seed As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OptOutService.uris.txt")
        If File.Exists(seed) Then
            Dim changed As New DateTime(2000, 1, 1)
            For Each line As String In File.ReadAllLines(seed)
                If line.Trim() <> "" Then AddUri(line.Trim().ToLowerInvariant(), changed)
            Next
        End If
    End Sub

    Private Sub AddUri(ByVal uri As String, ByVal changed As DateTime)
        uris.Rows.Add(New Object() {uris.Rows.Count + 1, uri, 0, changed})
    End Sub

    Private Function IsOnUriList(ByVal uri As String) As Boolean
        For Each row As DataRow In uris.Rows
            If CInt(row("D")) = 0 AndAlso CStr(row("URI")) = uri Then Return True
        Next
        Return False
    End Function

    Private Function FindReport(ByVal id As Integer) As DataRow
        For Each row As DataRow In reports.Rows
            If CInt(row("SpamReportID")) = id Then Return row
        Next
        Return Nothing
    End Function

    ' ---- the request ----

    Private Sub HandleRequest(ByVal ctx As HttpListenerContext)
        Dim op As String = ""
        Dim result As Object
        Try
            Dim doc As New XmlDocument
            doc.Load(ctx.Request.InputStream)
            Dim nsm As New XmlNamespaceManager(doc.NameTable)
            nsm.AddNamespace("soap", SoapNs)
            Dim body As XmlNode = doc.SelectSingleNode("/soap:Envelope/soap:Body", nsm)
            Dim opNode As XmlElement = Nothing
            If body IsNot Nothing Then
                For Each n As XmlNode In body.ChildNodes
                    If TypeOf n Is XmlElement Then opNode = CType(n, XmlElement) : Exit For
                Next
            End If
            If opNode Is Nothing Then Throw New SoapClientFault("No operation element in the SOAP body.")
            op = opNode.LocalName
            Console.WriteLine(op)
            If opNode.NamespaceURI <> ServiceNs Then Throw New SoapClientFault("Unknown namespace " & opNode.NamespaceURI)
            Dim p As New Dictionary(Of String, String)
            For Each n As XmlNode In opNode.ChildNodes
                If TypeOf n Is XmlElement Then p(n.LocalName) = n.InnerText
            Next
            result = Dispatch(op, p)
        Catch ex As SoapClientFault
            WriteFault(ctx, "soap:Client", ex.Message)
            Return
        Catch ex As Exception
            If op = "" Then Console.WriteLine("(unreadable request)")
            WriteFault(ctx, "soap:Server", ex.Message)
            Return
        End Try
        WriteResult(ctx, op, result)
    End Sub

    Private Class SoapClientFault
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Private Function Param(ByVal p As Dictionary(Of String, String), ByVal name As String) As String
        If Not p.ContainsKey(name) Then Throw New SoapClientFault("Missing parameter " & name)
        Return p(name)
    End Function

    Private Function IntParam(ByVal p As Dictionary(Of String, String), ByVal name As String) As Integer
        Return XmlConvert.ToInt32(Param(p, name))
    End Function

    Private Function DateParam(ByVal p As Dictionary(Of String, String), ByVal name As String) As DateTime
        Return XmlConvert.ToDateTime(Param(p, name), XmlDateTimeSerializationMode.Local)
    End Function

    Private Function Dispatch(ByVal op As String, ByVal p As Dictionary(Of String, String)) As Object
        Select Case op
            Case "getURIListByDate"
                Return GetURIListByDate(DateParam(p, "dteStartDate"))
            Case "reportSpamByMemberID"
                Return ReportSpamByMemberID(Param(p, "strEmailAddress"), Param(p, "strMessage"))
            Case "getReportHistoryByMemberID"
                Return GetReportHistoryByMemberID(IntParam(p, "intMemberID"), DateParam(p, "datStartDate"), DateParam(p, "datEndDate"))
            Case "getSpamReport"
                Return GetSpamReport(IntParam(p, "intSpamReportID"))
            Case "getOptOutsToProcessByMemberID"
                Return GetOptOutsToProcessByMemberID(IntParam(p, "intMemberID"), IntParam(p, "intMaxRetrieval"))
            Case "recordOptOut"
                Return RecordOptOut(IntParam(p, "intViolationToProcessID"), IntParam(p, "intMethodID"), Param(p, "strOptOutMethod"))
            Case "subscriberStatus"
                ' The licence server always refuses: the add-in stores this as its MemberStatus,
                ' and "Unregistered" unlocks nothing.
                Return "Unregistered"
            Case "registerProduct"
                Return 0
            Case "registerNowByMemberIDWithLeadSource"
                ' frmRegister takes "1|id" as registered, "2" as a wrong password and "3|id" as
                ' already registered; "0" is a refused registration.
                Return "0"
            Case Else
                Throw New SoapClientFault("Operation " & op & " is not offered by this stand-in.")
        End Select
    End Function

    ' ---- the operations ----

    ' Rows of the URI list changed since the date, in the client's own typed DataSet dstURI
    ' (005's file, linked), so the cache reads back.
    Private Function GetURIListByDate(ByVal since As DateTime) As DataSet
        Dim ds As New dstURI
        Dim t As DataTable = ds.UR
        For Each row As DataRow In uris.Rows
            If CDate(row("Changed")) >= since Then t.Rows.Add(New Object() {row("ID"), row("URI"), row("D")})
        Next
        ds.AcceptChanges()
        Return ds
    End Function

    ' The text is built by the add-in as "from:[sender]", date, subject and headers,
    ' "[MEMBERID:n]", then the body. The advertised domains are taken from the body's links.
    Private Function ReportSpamByMemberID(ByVal emailAddress As String, ByVal message As String) As String
        Dim memberID As Integer = 0
        Dim bodyText As String = message
        Dim m As Match = Regex.Match(message, "\[MEMBERID:(\d*)\]")
        If m.Success Then
            If m.Groups(1).Value <> "" Then memberID = Integer.Parse(m.Groups(1).Value)
            bodyText = message.Substring(m.Index + m.Length)
        End If
        Dim sender As String = ""
        Dim f As Match = Regex.Match(message, "from:\[([^\]]*)\]")
        If f.Success Then sender = f.Groups(1).Value

        Dim reportID As Integer = reports.Rows.Count + 1
        reports.Rows.Add(New Object() {reportID, memberID, emailAddress, DateTime.Now, sender, message, False, DBNull.Value, DBNull.Value, DBNull.Value})
        For Each d As String In AdvertisedDomains(bodyText)
            ' A domain already on the URI list is blocked globally; a new one joins the list.
            If IsOnUriList(d) Then
                domains.Rows.Add(New Object() {reportID, d, "Blocked"})
            Else
                domains.Rows.Add(New Object() {reportID, d, DBNull.Value})
                AddUri(d, DateTime.Now)
            End If
        Next
        Return CStr(reportID)
    End Function

    ' The registered domain (last two labels) of each http/https link's host, as the add-in's
    ' getAdvertisedDomains reduces them: numeric hosts kept whole, five characters or less dropped.
    Private Function AdvertisedDomains(ByVal text As String) As List(Of String)
        Dim found As New List(Of String)
        For Each m As Match In Regex.Matches(text.ToLowerInvariant(), "https?://([^/?#\s""'<>]+)")
            Dim host As String = m.Groups(1).Value
            If host.Contains("@") Then host = host.Substring(host.LastIndexOf("@") + 1)
            If host.Contains(":") Then host = host.Substring(0, host.IndexOf(":"))
            host = host.Trim("."c)
            Dim labels As String() = host.Split("."c)
            If labels.Length < 2 Then Continue For
            Dim domain As String = host
            If Not Regex.IsMatch(host.Replace(".", ""), "^\d+$") Then
                domain = labels(labels.Length - 2) & "." & labels(labels.Length - 1)
            End If
            If domain.Length > 5 AndAlso Not found.Contains(domain) Then found.Add(domain)
        Next
        Return found
    End Function

    ' Table 0: the member's reports sent between the dates; table 1: their domains.
    ' Every sender counts as trusted: the stand-in has no trust data.
    Private Function GetReportHistoryByMemberID(ByVal memberID As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime) As DataSet
        Dim ds As New DataSet("ReportHistory")
        Dim t As DataTable = ds.Tables.Add("SpamReports")
        t.Columns.Add("SpamReportID", GetType(Integer))
        t.Columns.Add("EmailAddress", GetType(String))
        t.Columns.Add("SpamReportSendDate", GetType(DateTime))
        t.Columns.Add("SpamSenderEmail", GetType(String))
        t.Columns.Add("UntrustedForUnubscribe", GetType(Boolean))
        t.Columns.Add("UnsubscribeProcessed", GetType(Boolean))
        t.Columns.Add("UnsubscribeSuccesful", GetType(DateTime))
        Dim td As DataTable = ds.Tables.Add("SpamReportDomains")
        td.Columns.Add("SpamReportID", GetType(Integer))
        td.Columns.Add("domain", GetType(String))
        td.Columns.Add("GlobalBlockStatus", GetType(String))
        For Each r As DataRow In reports.Rows
            Dim sent As DateTime = CDate(r("SpamReportSendDate"))
            If CInt(r("MemberID")) = memberID AndAlso sent >= startDate AndAlso sent <= endDate Then
                t.Rows.Add(New Object() {r("SpamReportID"), r("EmailAddress"), sent, r("SpamSenderEmail"), False, r("UnsubscribeProcessed"), r("UnsubscribeSuccesful")})
                For Each d As DataRow In domains.Rows
                    If CInt(d("SpamReportID")) = CInt(r("SpamReportID")) Then td.Rows.Add(d.ItemArray)
                Next
            End If
        Next
        ds.AcceptChanges()
        Return ds
    End Function

    ' The report's text is the first column of the first row.
    Private Function GetSpamReport(ByVal reportID As Integer) As DataSet
        Dim ds As New DataSet("SpamReport")
        Dim t As DataTable = ds.Tables.Add("SpamReport")
        t.Columns.Add("SpamMessageText", GetType(String))
        t.Columns.Add("SpamReportID", GetType(Integer))
        t.Columns.Add("SpamSenderEmail", GetType(String))
        t.Columns.Add("SpamReportSendDate", GetType(DateTime))
        Dim r As DataRow = FindReport(reportID)
        If r IsNot Nothing Then t.Rows.Add(New Object() {r("SpamMessageText"), reportID, r("SpamSenderEmail"), r("SpamReportSendDate")})
        ds.AcceptChanges()
        Return ds
    End Function

    ' Up to max of the member's reports not yet handed out, oldest first; each counts as
    ' processed from now on. The violation to process is the report itself.
    Private Function GetOptOutsToProcessByMemberID(ByVal memberID As Integer, ByVal max As Integer) As DataSet
        Dim ds As New DataSet("OptOutsToProcess")
        Dim te As DataTable = ds.Tables.Add("spgetOptOutEmails")
        te.Columns.Add("ViolationToProcessID", GetType(Integer))
        te.Columns.Add("EmailAddress", GetType(String))
        te.Columns.Add("Untrusted", GetType(Boolean))
        Dim tv As DataTable = ds.Tables.Add("tblViolationsToProcess")
        tv.Columns.Add("ViolationToProcessID", GetType(Integer))
        tv.Columns.Add("SpamMessageText", GetType(String))
        For Each r As DataRow In reports.Rows
            If te.Rows.Count >= max Then Exit For
            If CInt(r("MemberID")) = memberID AndAlso Not CBool(r("UnsubscribeProcessed")) Then
                te.Rows.Add(New Object() {r("SpamReportID"), r("EmailAddress"), False})
                tv.Rows.Add(New Object() {r("SpamReportID"), r("SpamMessageText")})
                r("UnsubscribeProcessed") = True
            End If
        Next
        ds.AcceptChanges()
        Return ds
    End Function

    ' Marks the report's opt-out successful; 1 when the report exists, else 0.
    Private Function RecordOptOut(ByVal violationID As Integer, ByVal methodID As Integer, ByVal method As String) As Integer
        Dim r As DataRow = FindReport(violationID)
        If r Is Nothing Then Return 0
        r("UnsubscribeProcessed") = True
        r("UnsubscribeSuccesful") = DateTime.Now
        r("OptOutMethodID") = methodID
        r("OptOutMethod") = method
        Return 1
    End Function

    ' ---- the answer ----

    Private Sub WriteResult(ByVal ctx As HttpListenerContext, ByVal op As String, ByVal result As Object)
        Dim ms As New MemoryStream
        Dim w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
        w.WriteStartDocument()
        w.WriteStartElement("soap", "Envelope", SoapNs)
        w.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
        w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
        w.WriteStartElement("Body", SoapNs)
        w.WriteStartElement(op & "Response", ServiceNs)
        w.WriteStartElement(op & "Result", ServiceNs)
        If TypeOf result Is DataSet Then
            ' As ASP.NET web services write a DataSet: its schema, then the diffgram.
            Dim ds As DataSet = CType(result, DataSet)
            ds.WriteXmlSchema(w)
            ds.WriteXml(w, XmlWriteMode.DiffGram)
        ElseIf TypeOf result Is Integer Then
            w.WriteString(XmlConvert.ToString(CInt(result)))
        Else
            w.WriteString(CStr(result))
        End If
        w.WriteEndElement()
        w.WriteEndElement()
        w.WriteEndElement()
        w.WriteEndElement()
        w.WriteEndDocument()
        w.Flush()
        Send(ctx, 200, ms.ToArray())
    End Sub

    Private Sub WriteFault(ByVal ctx As HttpListenerContext, ByVal code As String, ByVal message As String)
        Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & _
            "<soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body><soap:Fault>" & _
            "<faultcode>" & code & "</faultcode><faultstring>" & SecurityElementEscape(message) & "</faultstring>" & _
            "</soap:Fault></soap:Body></soap:Envelope>"
        Send(ctx, 500, New UTF8Encoding(False).GetBytes(xml))
    End Sub

    Private Function SecurityElementEscape(ByVal s As String) As String
        Return System.Security.SecurityElement.Escape(s)
    End Function

    Private Sub Send(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal bytes As Byte())
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.OutputStream.Close()
    End Sub

End Module
