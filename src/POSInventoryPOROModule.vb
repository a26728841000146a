Imports MySql.Data.MySqlClient
Imports POSMySQL
Imports ClsWebInventory

Namespace POSInventoryPOROModule

    'purchase, receipt and stock documents of the inventories
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' The database helper and connection come from the constructor, and every query of the
        ''' class runs through objDB.List on objCnn.
        ''' </summary>
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection

        'staffID, invID and langID are not needed by the searches: staff role, inventories and language come with each call
        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        'the inventories that the staff role may use and that may make the document type
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByRef list As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            ' A shop is listed only when it has rows in both staffroleshop for the role and
            ' documenttypeshop for the type. Results are ordered by shopid.
            Return Fill(list, resultText, Function(row) New ListInventory_Data With {.InventoryID = row("shopid"), .InventoryName = row("shopname")},
                        "SELECT s.shopid, s.shopname FROM shops s JOIN staffroleshop r ON r.shopid = s.shopid " &
                        "JOIN documenttypeshop t ON t.shopid = s.shopid WHERE r.staffroleid = @p0 AND t.documenttypeid = @p1 " &
                        "ORDER BY s.shopid", staffRoleID, documentTypeID)
        End Function

        Public Function Vendor_ListVendorGroup(ByRef list As List(Of ListVendorGroup_Data), ByRef resultText As String) As Boolean
            Return Fill(list, resultText, Function(row) New ListVendorGroup_Data With {.VendorGroupID = row("vendorgroupid"), .VendorGroupName = row("vendorgroupname")},
                        "SELECT vendorgroupid, vendorgroupname FROM vendorgroup ORDER BY vendorgroupname")
        End Function

        'vendors of the group (all groups for -1) and of the shop (all shops for 1)
        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer, ByRef list As List(Of ListVendorDetail_Data), ByRef resultText As String) As Boolean
            ' Each filter is skipped by its sentinel inside the SQL itself, so one statement
            ' serves every case. Group -1 together with shop 1 returns every vendor, ordered by
            ' name.
            Return Fill(list, resultText, Function(row) New ListVendorDetail_Data With {.VendorID = row("vendorid"), .VendorName = row("vendorname")},
                        "SELECT vendorid, vendorname FROM vendors WHERE (@p0 = -1 OR vendorgroupid = @p0) " &
                        "AND (@p1 = 1 OR shopid = @p1) ORDER BY vendorname", vendorGroupID, vendorShopID)
        End Function

        Public Function SearchPODocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal inventoryList As String, ByVal vendorID As Integer, ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer) As List(Of SearchDocumentResult_Data)
            ' The status is passed as text. A -1 reaches SearchDocument as "-1", its no-filter
            ' value, and any other status becomes a one-item list such as "2".
            Return SearchDocument(documentTypeID, CStr(docStatus), startDate, endDate, inventoryList, vendorID, vendorGroupID, vendorShopID)
        End Function

        Public Function SearchROFromPODocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal inventoryList As String, ByVal vendorID As Integer, ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer) As List(Of SearchDocumentResult_Data)
            Return SearchDocument(documentTypeID, CStr(docStatus), startDate, endDate, inventoryList, vendorID, vendorGroupID, vendorShopID)
        End Function

        Public Function SearchDirectRODocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal inventoryList As String, ByVal vendorID As Integer, ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer) As List(Of SearchDocumentResult_Data)
            Return SearchDocument(documentTypeID, CStr(docStatus), startDate, endDate, inventoryList, vendorID, vendorGroupID, vendorShopID)
        End Function

        'statusList: the statuses, comma separated, that the documents may have
        Public Function SearchPODocumentToCreateNewRODocument(ByVal documentTypeID As Integer, ByVal statusList As String, ByVal startDate As Date, ByVal endDate As Date, ByVal inventoryList As String) As List(Of SearchDocumentResult_Data)
            ' Vendor and vendor group are both -1, so neither vendor clause is added and the shop
            ' value 1 is never read. Only type, dates, statuses and inventories filter the result.
            Return SearchDocument(documentTypeID, statusList, startDate, endDate, inventoryList, -1, -1, 1)
        End Function

        'documents of the type dated from startDate to endDate, both whole days, in the inventories;
        'status, vendor and vendor group are filters unless -1
        Private Function SearchDocument(ByVal documentTypeID As Integer, ByVal statusList As String, ByVal startDate As Date, ByVal endDate As Date, ByVal inventoryList As String, ByVal vendorID As Integer, ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer) As List(Of SearchDocumentResult_Data)
            ' Parameters @p0 to @p2 are fixed here, and each later Param or InList call appends
            ' and numbers its own parameters after them. The end bound is the start of the day
            ' after endDate and is compared with <. An endDate at 15:30 therefore still covers
            ' documents stamped 23:59 that day.
            Dim values As New List(Of Object) From {documentTypeID, startDate.Date, endDate.Date.AddDays(1)}
            ' Both joins are left joins, so documents with no referenced document or no vendor
            ' still appear.
            Dim sql As String = "SELECT d.documentid, d.shopid, d.documentnumber, r.documentnumber AS refnumber, d.documentdate, d.documentstatus, " &
                                "v.vendorname, d.documentnote FROM document d LEFT JOIN document r ON r.documentid = d.refdocumentid " &
                                "LEFT JOIN vendors v ON v.vendorid = d.vendorid " &
                                "WHERE d.documenttypeid = @p0 AND d.documentdate >= @p1 AND d.documentdate < @p2 AND d.shopid IN (" & InList(inventoryList, values) & ")"
            ' With inventoryList "1,2", the inventories take @p3 and @p4. A statusList of "2,3"
            ' then adds @p5 and @p6.
            If statusList <> "-1" Then sql &= " AND d.documentstatus IN (" & InList(statusList, values) & ")"
            ' The vendor filter also requires the vendor's shopid to equal vendorShopID.
            If vendorID <> -1 Then sql &= " AND d.vendorid = " & Param(vendorID, values) & " AND v.shopid = " & Param(vendorShopID, values)
            ' Filters on the joined vendor, so documents without a vendor drop out whenever a
            ' group is chosen.
            If vendorGroupID <> -1 Then sql &= " AND v.vendorgroupid = " & Param(vendorGroupID, values)

            Dim list As New List(Of SearchDocumentResult_Data)
            ' Rows come sorted by date and then by number.
            For Each row As DataRow In objDB.List(sql & " ORDER BY d.documentdate, d.documentnumber", objCnn, values.ToArray()).Rows
                ' ToString turns the DBNull of an unmatched left join into an empty string. The
                ' other columns are assigned straight from the row.
                list.Add(New SearchDocumentResult_Data With {.DocumentID = row("documentid"), .DocumentShopID = row("shopid"),
                    .DocumentNumber = row("documentnumber"), .DocumentRefNumber = row("refnumber").ToString(), .DocumentDate = row("documentdate"),
                    .DocumentStatus = row("documentstatus"), .VendorName = row("vendorname").ToString(), .DocumentNote = row("documentnote")})
            Next
            Return list
        End Function

        Private Shared Function Param(ByVal value As Integer, ByVal values As List(Of Object)) As String
            values.Add(value)
            Return "@p" & (values.Count - 1)
        End Function

        'a comma list of numbers as parameters; an empty one matches nothing
        Private Shared Function InList(ByVal list As String, ByVal values As List(Of Object)) As String
            ' An empty or null list makes the clause IN (NULL), which no row satisfies, so nothing
            ' is found. Each entry goes through CInt, so a non-numeric entry throws
            ' InvalidCastException.
            If String.IsNullOrEmpty(list) Then Return "NULL"
            Return String.Join(",", list.Split(","c).Select(Function(s) Param(CInt(s), values)))
        End Function

        'reads the document's header; withItems is not needed by the search page
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal withItems As Boolean, ByRef outDocumentID As Integer, ByRef outShopID As Integer, ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            Try
                ' Matches on both ID and shop, so the same ID in another inventory is not loaded.
                Dim dt As DataTable = objDB.List("SELECT documenttypeid, documentnumber, documentdate, documentstatus, vendorid, documentnote " &
                                                 "FROM document WHERE documentid = @p0 AND shopid = @p1", objCnn, documentID, shopID)
                If dt.Rows.Count = 0 Then
                    resultText = "Document " & documentID & " of inventory " & shopID & " is not found"
                    Return False
                End If
                Dim row As DataRow = dt.Rows(0)
                ' The out IDs are set only when the document exists, and they echo the inputs.
                outDocumentID = documentID
                outShopID = shopID
                ' docData is filled in place, so the caller must pass an existing instance. A null
                ' one throws here, and the message goes to resultText.
                docData.DocumentTypeID = row("documenttypeid")
                docData.DocumentNumber = row("documentnumber")
                docData.DocumentDate = row("documentdate")
                docData.DocumentStatus = row("documentstatus")
                docData.VendorID = row("vendorid")
                docData.DocumentNote = row("documentnote")
                Return True
            Catch ex As Exception
                ' Any database or conversion error returns False with its message. Fields set
                ' before the failure keep their new values.
                resultText = ex.Message
                Return False
            End Try
        End Function

        Public Function AddReduce_ListAddDocumentType(ByVal docData As Document_Data, ByRef list As List(Of AddReduceDocumentType_Data), ByRef resultText As String) As Boolean
            ' Lists the document types whose addreduce value is 1.
            Return ListAddReduceDocumentType(Documents.AddReduceDocType.AddStock, list, resultText)
        End Function

        Public Function AddReduce_ListReduceDocumentType(ByVal docData As Document_Data, ByRef list As List(Of AddReduceDocumentType_Data), ByRef resultText As String) As Boolean
            ' Lists the document types whose addreduce value is 2.
            Return ListAddReduceDocumentType(Documents.AddReduceDocType.ReduceStock, list, resultText)
        End Function

        Private Function ListAddReduceDocumentType(ByVal docType As Documents.AddReduceDocType, ByRef list As List(Of AddReduceDocumentType_Data), ByRef resultText As String) As Boolean
            ' The enum is converted to its number for the addreduce parameter.
            Return Fill(list, resultText, Function(row) New AddReduceDocumentType_Data With {.DocumentTypeID = row("documenttypeid"), .DocumentTypeName = row("documenttypename")},
                        "SELECT documenttypeid, documenttypename FROM documenttype WHERE addreduce = @p0 ORDER BY documenttypeid", CInt(docType))
        End Function

        'the rows of the sql made into list; False with the reason in resultText when it fails
        Private Function Fill(Of T)(ByRef list As List(Of T), ByRef resultText As String, ByVal make As Func(Of DataRow, T), ByVal sql As String, ByVal ParamArray values() As Object) As Boolean
            Try
                ' list is assigned only after every row is mapped, so on failure it keeps what the
                ' caller passed and resultText holds the message. On success resultText is left
                ' untouched. make runs once per row, in the order the SQL returns them.
                list = objDB.List(sql, objCnn, values).Rows.Cast(Of DataRow).Select(make).ToList()
                Return True
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
        End Function

    End Class

End Namespace
