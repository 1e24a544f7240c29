' STAND-IN: the point-of-sale host's store data and its XML query interface, for the host stand-in
' (PosHost). It reads PosHostData.xml and answers the queries the add-on sends
' (CompanyQueryRq, CustomerQueryRq, ItemInventoryQueryRq) from that data.

''' <summary>
''' The company, items and customers of PosHostData.xml. Items are ItemInventoryRet elements,
''' customers CustomerRet elements, the company a CompanyRet element, as the answers carry them.
''' </summary>
Public Class PosStore

    Private ReadOnly _data As New XmlDocument

    Public Sub New(dataFile As String)
        _data.Load(dataFile)
    End Sub

    Public ReadOnly Property Items As IEnumerable(Of XmlElement)
        Get
            Return _data.DocumentElement.SelectNodes("ItemInventoryRet").OfType(Of XmlElement)()
        End Get
    End Property

    Public ReadOnly Property Customers As IEnumerable(Of XmlElement)
        Get
            Return _data.DocumentElement.SelectNodes("CustomerRet").OfType(Of XmlElement)()
        End Get
    End Property

    ''' <summary>The text of the child element, or an empty string when there is none.</summary>
    Public Shared Function Text(record As XmlElement, name As String) As String
        Dim child As XmlElement = record(name)
        If child Is Nothing Then Return String.Empty
        Return child.InnerText
    End Function

    ''' <summary>The item whose UPC, else ALU, else item number is the code; Nothing when none is.</summary>
    Public Function FindItem(code As String) As XmlElement
        Dim number As Long
        Dim found As XmlElement = Items.FirstOrDefault(Function(x) Text(x, "UPC") = code)
        If found Is Nothing Then found = Items.FirstOrDefault(Function(x) String.Equals(Text(x, "ALU"), code, StringComparison.OrdinalIgnoreCase) AndAlso code <> String.Empty)
        If found Is Nothing AndAlso Long.TryParse(code, number) Then found = FindItem(number)
        Return found
    End Function

    Public Function FindItem(itemNumber As Long) As XmlElement
        Return Items.FirstOrDefault(Function(x) Text(x, "ItemNumber") = itemNumber.ToString(CultureInfo.InvariantCulture))
    End Function

    Public Function FindCustomer(customerId As String) As XmlElement
        Return Customers.FirstOrDefault(Function(x) String.Equals(Text(x, "CustomerID"), customerId, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Answers each query of the request with its ...QueryRs, holding the matching ...Ret records.
    ''' Filters: ListID, ItemNumberFilter and UPCFilter (criterion Equal). IncludeRetElement names
    ''' the elements to return, at any depth (a unit-of-measure tier keeps only its named
    ''' children); without it the whole record is returned. A customer's DataExtRet fields come
    ''' only for the OwnerID the query names.
    ''' </summary>
    Public Function ProcessRequest(request As String) As String
        Dim rq As New XmlDocument
        rq.LoadXml(request)
        Dim rs As New XmlDocument
        rs.AppendChild(rs.CreateXmlDeclaration("1.0", Nothing, Nothing))
        Dim msgs As XmlNode = rs.AppendChild(rs.CreateElement("QBPOSXML")).AppendChild(rs.CreateElement("QBPOSXMLMsgsRs"))

        For Each query As XmlElement In rq.SelectNodes("/QBPOSXML/QBPOSXMLMsgsRq/*")
            Dim answer As XmlElement = rs.CreateElement(query.Name.Substring(0, query.Name.Length - 2) & "Rs")
            msgs.AppendChild(answer)
            answer.SetAttribute("requestID", query.GetAttribute("requestID"))
            Try
                Dim records As IEnumerable(Of XmlElement)
                Select Case query.Name
                    Case "CompanyQueryRq"
                        records = _data.DocumentElement.SelectNodes("CompanyRet").OfType(Of XmlElement)()
                    Case "CustomerQueryRq"
                        records = Customers
                    Case "ItemInventoryQueryRq"
                        records = Items
                    Case Else
                        Throw New NotSupportedException(query.Name & " is not supported")
                End Select

                records = records.Where(Function(x) Matches(query, x)).ToList()
                Dim includes As New HashSet(Of String)(query.SelectNodes("IncludeRetElement").OfType(Of XmlElement)().Select(Function(x) x.InnerText))
                Dim owners As New HashSet(Of String)(query.SelectNodes("OwnerID").OfType(Of XmlElement)().Select(Function(x) x.InnerText))
                For Each record As XmlElement In records
                    Dim copy As XmlElement = DirectCast(record.CloneNode(True), XmlElement)
                    For Each ext As XmlElement In copy.SelectNodes("DataExtRet").OfType(Of XmlElement)().ToList()
                        If Not owners.Contains(Text(ext, "OwnerID")) Then copy.RemoveChild(ext)
                    Next
                    answer.AppendChild(Pick(copy, includes, rs))
                Next

                If records.Any() Then
                    SetStatus(answer, "0", "Info", "Status OK")
                Else
                    SetStatus(answer, "1", "Info", "A query request did not find a matching object")
                End If
            Catch ex As Exception
                SetStatus(answer, "3000", "Error", ex.Message)
            End Try
        Next

        Return rs.OuterXml
    End Function

    Private Shared Function Matches(query As XmlElement, record As XmlElement) As Boolean
        Dim listId As XmlElement = query("ListID")
        If listId IsNot Nothing AndAlso listId.InnerText <> Text(record, "ListID") Then Return False
        For Each filter As XmlElement In query.ChildNodes.OfType(Of XmlElement)().Where(Function(x) x.Name.EndsWith("Filter"))
            Dim field As String = filter.Name.Substring(0, filter.Name.Length - "Filter".Length)
            Dim criterion As XmlElement = If(filter("MatchNumericCriterion"), filter("MatchStringCriterion"))
            If criterion Is Nothing OrElse criterion.InnerText <> "Equal" Then Throw New NotSupportedException(filter.Name & " supports only the criterion Equal")
            Dim wanted As String = Text(filter, field)
            If filter("MatchNumericCriterion") IsNot Nothing Then
                Dim have As Decimal
                If Not Decimal.TryParse(Text(record, field), NumberStyles.Number, CultureInfo.InvariantCulture, have) Then Return False
                If have <> Decimal.Parse(wanted, CultureInfo.InvariantCulture) Then Return False
            ElseIf Text(record, field) <> wanted Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>The record with the named elements only; all of it when no names are given.</summary>
    Private Shared Function Pick(record As XmlElement, includes As HashSet(Of String), target As XmlDocument) As XmlElement
        Dim result As XmlElement = target.CreateElement(record.Name)
        For Each child As XmlElement In record.ChildNodes.OfType(Of XmlElement)()
            If includes.Count = 0 OrElse includes.Contains(child.Name) Then
                result.AppendChild(target.ImportNode(child, True))
            ElseIf child.ChildNodes.OfType(Of XmlElement)().Any() Then
                Dim part As XmlElement = Pick(child, includes, target)
                If part.HasChildNodes Then result.AppendChild(part)
            End If
        Next
        Return result
    End Function

    Private Shared Sub SetStatus(answer As XmlElement, code As String, severity As String, message As String)
        answer.SetAttribute("statusCode", code)
        answer.SetAttribute("statusSeverity", severity)
        answer.SetAttribute("statusMessage", message)
    End Sub

End Class
