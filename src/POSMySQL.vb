Imports MySql.Data.MySqlClient

Namespace POSMySQL

    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            ' Reads the connection string named Inventory from the application configuration. A
            ' missing entry throws NullReferenceException before any connection is made.
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("Inventory").ConnectionString)
            ' The connection is returned open and not kept, so closing it is up to the caller.
            cnn.Open()
            Return cnn
        End Function

        'values are passed as the parameters @p0, @p1, ... of the sql
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim cmd As New MySqlCommand(sql, cnn)
            ' A value's position sets its name: values(0) is @p0 and values(1) is @p1, so the SQL
            ' must use these names. An empty values array adds no parameters.
            For c As Integer = 0 To values.Length - 1
                ' AddWithValue takes the database type from the .NET value, so integers stay
                ' integers and dates stay dates.
                cmd.Parameters.AddWithValue("@p" & c, values(c))
            Next
            Dim dt As New DataTable
            Dim adapter As New MySqlDataAdapter(cmd)
            ' Fill opens the connection if it is closed and returns it to that state afterwards.
            ' It creates the columns from the result set, and a query with no rows leaves an empty
            ' table.
            adapter.Fill(dt)
            Return dt
        End Function

    End Class

End Namespace

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Used for inventories: ProductLevelID holds the shopid and ProductLevelName holds the
    ''' shopname, as GetInventoryView fills them.
    ''' </summary>
    Public Class Shop_Data
        Public Property ProductLevelID As Integer
        Public Property ProductLevelName As String
    End Class

    Public Class DropDownListDate_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    Public Class ListItem_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    Public Class Shops

        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef list As List(Of Shop_Data), ByRef resultText As String) As Boolean
            Try
                ' Any error returns False with its message in resultText, and list is left as
                ' given.
                list = GetInventoryView(objDB, objCnn, 0, staffRoleID)
                Return True
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
        End Function

        'the inventories that the staff role may use
        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            Dim list As New List(Of Shop_Data)
            ' Returns the shops linked to the role in staffroleshop, ordered by shopid.
            Dim dt As DataTable = objDB.List("SELECT s.shopid, s.shopname FROM shops s JOIN staffroleshop r ON r.shopid = s.shopid " &
                                             "WHERE r.staffroleid = @p0 ORDER BY s.shopid", objCnn, staffRoleID)
            For Each row As DataRow In dt.Rows
                list.Add(New Shop_Data With {.ProductLevelID = row("shopid"), .ProductLevelName = row("shopname")})
            Next
            Return list
        End Function

        Public Class DropDownListDate

            'years A.D. as values; Thai (langID 1) shows them in the Buddhist era
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBefore As Integer, ByVal yearsAfter As Integer) As List(Of DropDownListDate_Data)
                Dim list As New List(Of DropDownListDate_Data)
                ' The range around the current year is inclusive at both ends. yearsBefore 2 and
                ' yearsAfter 1 give four years, and if the two sum below zero the list is empty.
                For y As Integer = Now.Year - yearsBefore To Now.Year + yearsAfter
                    ' The Integer chosen by If is converted to the String Text. Thai therefore
                    ' shows y + 543 while Value stays y.
                    list.Add(New DropDownListDate_Data With {.Value = y, .Text = If(langID = 1, y + 543, y)})
                Next
                Return list
            End Function

            Private Shared ReadOnly ThaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน",
                                                              "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As New List(Of DropDownListDate_Data)
                For m As Integer = 1 To 12
                    ' Thai names come from ThaiMonths at index m - 1. Other languages get the
                    ' invariant culture's English names.
                    list.Add(New DropDownListDate_Data With {.Value = m, .Text = If(langID = 1, ThaiMonths(m - 1), Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m))})
                Next
                Return list
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As New List(Of DropDownListDate_Data)
                ' All 31 days are always offered whatever the month, so the chosen day may not
                ' exist in the chosen month.
                For d As Integer = 1 To 31
                    list.Add(New DropDownListDate_Data With {.Value = d, .Text = d})
                Next
                Return list
            End Function

        End Class

    End Class

End Namespace
