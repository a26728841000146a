Imports POSMySQL.POSControl
Imports pRoMiSeLanguage

Namespace ClsWebInventory

    ''' <summary>
    ''' LoadDocumentDetail fills every field except DocumentID and DocumentShopID from the document
    ''' row that matches both the ID and the shop.
    ''' </summary>
    Public Class Document_Data
        Public Property DocumentID As Integer
        'the inventory that holds the document
        Public Property DocumentShopID As Integer
        Public Property DocumentTypeID As Integer
        Public Property DocumentNumber As String
        Public Property DocumentDate As Date
        Public Property DocumentStatus As Integer
        Public Property VendorID As Integer
        Public Property DocumentNote As String
    End Class

    Public Class ListInventory_Data
        Public Property InventoryID As Integer
        Public Property InventoryName As String
    End Class

    Public Class ListVendorGroup_Data
        Public Property VendorGroupID As Integer
        Public Property VendorGroupName As String
    End Class

    Public Class ListVendorDetail_Data
        Public Property VendorID As Integer
        Public Property VendorName As String
    End Class

    ''' <summary>
    ''' One row of a document search. DocumentRefNumber and VendorName come from left joins, so they
    ''' are empty strings when the document has no referenced document or no vendor.
    ''' </summary>
    Public Class SearchDocumentResult_Data
        Public Property DocumentID As Integer
        Public Property DocumentShopID As Integer
        Public Property DocumentNumber As String
        Public Property DocumentRefNumber As String
        Public Property DocumentDate As Date
        Public Property DocumentStatus As Integer
        Public Property VendorName As String
        Public Property DocumentNote As String
    End Class

    Public Class AddReduceDocumentType_Data
        Public Property DocumentTypeID As Integer
        Public Property DocumentTypeName As String
    End Class

    Public Class Documents

        Public Enum ActionForm
            CreateNewROPO = 1
            CreateNewPO = 2
        End Enum

        ''' <summary>
        ''' ListAddReduceDocumentType matches each member's numeric value against the addreduce
        ''' column of documenttype.
        ''' </summary>
        Public Enum AddReduceDocType
            AddStock = 1
            ReduceStock = 2
        End Enum

        'status: names in Thai (langID 1) and English
        Private Shared ReadOnly StatusNames As New Dictionary(Of Integer, String()) From {
            {-1, {"ทั้งหมด", "All"}},
            {1, {"กำลังดำเนินการ", "Working"}},
            {2, {"อนุมัติ", "Approved"}},
            {3, {"ดำเนินการบางส่วน", "Partly done"}},
            {4, {"เสร็จสมบูรณ์", "Completed"}},
            {99, {"ยกเลิก", "Cancelled"}}}

        ''' <summary>
        ''' Builds combo items in the order the IDs are given. A langID of 1 picks the Thai name at
        ''' index 0, and any other langID picks the English one. An ID missing from StatusNames
        ''' throws KeyNotFoundException.
        ''' </summary>
        Private Shared Function StatusList(ByVal langID As Integer, ByVal ParamArray statusIDs() As Integer) As List(Of ListItem_Data)
            Dim list As New List(Of ListItem_Data)
            For Each statusID As Integer In statusIDs
                list.Add(New ListItem_Data With {.Value = statusID, .Text = StatusNames(statusID)(If(langID = 1, 0, 1))})
            Next
            Return list
        End Function

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            ' The search choices are All, Working, Approved and Cancelled, so Partly done and
            ' Completed cannot be picked on their own.
            Return StatusList(langID, -1, 1, 2, 99)
        End Function

        'documents that another document may still be made from
        Public Shared Function Status(ByVal langID As Integer, ByVal action As ActionForm) As List(Of ListItem_Data)
            ' Gives only All, Approved and Partly done, whichever action is given.
            Return StatusList(langID, -1, 2, 3)
        End Function

        Public Shared Function StatusForPORO(ByVal langID As Integer) As List(Of ListItem_Data)
            ' Gives every status in StatusNames, in ascending order with All first.
            Return StatusList(langID, -1, 1, 2, 3, 4, 99)
        End Function

    End Class

    Public Class InventoryUtil

        ''' <summary>
        ''' Returns the text at index when it exists and is not empty, else defaultText. For a list
        ''' of 3 texts, index 5 gives defaultText. A negative index passes the Count test and then
        ''' throws from the indexer.
        ''' </summary>
        Public Shared Function GetLangText(ByVal list As List(Of Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            If index < list.Count AndAlso Not String.IsNullOrEmpty(list(index).Lang) Then
                Return list(index).Lang
            End If
            Return defaultText
        End Function

    End Class

End Namespace
