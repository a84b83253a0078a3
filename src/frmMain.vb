Partial Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Shared Sub Main()
        Application.Run(New frmMain())
    End Sub

    ''' <summary>
    ''' FormatListView must run first, because LoadCustomers selects a customer, which chains
    ''' through both SelectedIndexChanged handlers into LoadOrderDetails and fills lvwOrder.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' --- Add any initialization code here
        Call FormatListView()
        Call LoadCustomers()
    End Sub

    ''' <summary>
    ''' Opened in LoadCustomers and left open for the form's lifetime, this one connection is shared
    ''' by LoadOrders and LoadOrderDetails and closed only when the form closes.
    ''' </summary>
    Private cn As System.Data.SqlClient.SqlConnection

    ''' <summary>
    ''' The reader is closed before SelectedIndex is set, because setting it fires
    ''' cmbCustomers_SelectedIndexChanged, which runs new readers on the same connection.
    ''' </summary>
    Private Sub LoadCustomers()
        Dim cm As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        cn = New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("NorthWind").ConnectionString)
        cn.Open()
        cm = New SqlClient.SqlCommand("SELECT * FROM Customers", cn)
        dr = cm.ExecuteReader()
        cmbCustomers.Items.Clear()
        Do While dr.Read()
            cmbCustomers.Items.Add(dr("CompanyName"))
        Loop
        dr.Close()
        cmbCustomers.SelectedIndex = 0
    End Sub

    Private Sub LoadOrders()
        Dim cm As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim sSQL As String

        sSQL = "SELECT Orders.OrderID FROM Orders " & _
               "INNER JOIN Customers ON " & _
               "Orders.CustomerID = Customers.CustomerID WHERE "
        ' The match is on the displayed company name, so orders of every customer with that same
        ' name end up in one list.
        sSQL &= "(Customers.CompanyName = @CompanyName)"
        cm = New SqlClient.SqlCommand(sSQL, cn)
        cm.Parameters.AddWithValue("@CompanyName", cmbCustomers.Text)
        dr = cm.ExecuteReader()
        ' If the customer has no orders the list stays empty and no order gets selected.
        cmbOrders.Items.Clear()
        Do While dr.Read()
            cmbOrders.Items.Add(dr("OrderID"))
        Loop
        dr.Close()
    End Sub

    Private Sub LoadOrderDetails()
        Dim cm As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim sSQL As String
        Dim lvw As ListViewItem
        Dim qty As Short
        Dim price As Single
        Dim disc As Single
        Dim total As Single
        Dim grandtotal As Single

        sSQL = "SELECT OrderDate, ShippedDate FROM Orders WHERE "
        sSQL &= "OrderID = @OrderID"
        cm = New SqlClient.SqlCommand(sSQL, cn)
        ' The order number goes in as the combo box's text, a string, which SQL Server converts
        ' when comparing it with OrderID.
        cm.Parameters.AddWithValue("@OrderID", cmbOrders.Text)
        dr = cm.ExecuteReader()
        ' The order is assumed to exist, since the number came from the list LoadOrders just
        ' filled.
        dr.Read()
        txtOrdered.Text = dr("OrderDate")
        ' ShippedDate is NULL for orders not yet shipped, so the box is left blank instead of
        ' converting DBNull.
        If IsDBNull(dr("ShippedDate")) Then
            txtShipped.Text = ""
        Else
            txtShipped.Text = dr("ShippedDate")
        End If
        dr.Close()

        sSQL = "SELECT [Order Details].UnitPrice, [Order Details].Quantity, " & _
               "[Order Details].Discount, Products.ProductName FROM [Order Details] " & _
               "INNER JOIN Products ON "
        sSQL &= "[Order Details].ProductID = Products.ProductID WHERE "
        sSQL &= "[Order Details].OrderID = @OrderID"
        cm = New SqlClient.SqlCommand(sSQL, cn)
        cm.Parameters.AddWithValue("@OrderID", cmbOrders.Text)
        dr = cm.ExecuteReader()

        lvwOrder.Items.Clear()
        Do While dr.Read()
            lvw = New ListViewItem
            lvw.Text = dr("ProductName")
            qty = dr("Quantity")
            lvw.SubItems.Add(qty.ToString)
            price = dr("UnitPrice")
            lvw.SubItems.Add(price.ToString("N2"))
            disc = dr("Discount")
            lvw.SubItems.Add(disc.ToString("N2"))
            ' Discount is a fraction, so 10 units at 14.00 with discount 0.2 give 10 × 14 × 0.8 =
            ' 112.00.
            total = qty * price * (1 - disc)
            ' grandtotal starts at zero each call, so the TOTAL row sums only this order's lines.
            grandtotal += total
            lvw.SubItems.Add(total.ToString("N2"))
            lvwOrder.Items.Add(lvw)
        Loop

        ' Three empty subitems push the grand total into the fifth column, under Total.
        lvw = New ListViewItem
        lvw.Text = "TOTAL"
        lvw.SubItems.Add("")
        lvw.SubItems.Add("")
        lvw.SubItems.Add("")
        lvw.SubItems.Add(grandtotal.ToString("N2"))
        lvwOrder.Items.Add(lvw)


        dr.Close()
    End Sub

    ''' <summary>
    ''' Selecting the first order fires cmbOrders_SelectedIndexChanged, so the details appear
    ''' without a second click.
    ''' </summary>
    Private Sub cmbCustomers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCustomers.SelectedIndexChanged
        ' --- Load order for this customer
        Call LoadOrders()
        If cmbOrders.Items.Count > 0 Then
            cmbOrders.SelectedIndex = 0
        Else
            cmbOrders.Text = ""
            txtOrdered.Text = ""
            txtShipped.Text = ""
            lvwOrder.Items.Clear()
        End If
    End Sub


    Private Sub cmbOrders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrders.SelectedIndexChanged
        ' --- Load details for this order
        Call LoadOrderDetails()

    End Sub

    ''' <summary>
    ''' The five columns match the order in which LoadOrderDetails adds the text and subitems of
    ''' each row.
    ''' </summary>
    Private Sub FormatListView()
        lvwOrder.View = View.Details
        lvwOrder.Columns.Add("Product", 120, HorizontalAlignment.Left)
        lvwOrder.Columns.Add("Qty", 40, HorizontalAlignment.Right)
        lvwOrder.Columns.Add("Price", 50, HorizontalAlignment.Right)
        lvwOrder.Columns.Add("Disc", 50, HorizontalAlignment.Right)
        lvwOrder.Columns.Add("Total", 60, HorizontalAlignment.Right)

    End Sub

    ''' <summary>
    ''' This closes the connection shared by all the queries.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        cn.Close()
    End Sub
End Class
