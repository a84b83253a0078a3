' What frmMain does on start, on choosing a customer or an order and on close, run against the
' SQL Server stand-in of stubs/ loaded with src/northwind.sql.
Public Class FrmMainTests
    ''' <summary>
    ''' Show raises the form's Load event, so each test begins from the state frmMain reaches on
    ''' start, not just after construction.
    ''' </summary>
    Private Shared Function Open() As frmMain
        Dim f As New frmMain()
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' SubItems includes the item's own text at index 0, so the array lines up with the five
    ''' columns, Product first.
    ''' </summary>
    Private Shared Function Row(ByVal f As frmMain, ByVal i As Integer) As String()
        Return f.lvwOrder.Items(i).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartFillsCustomersAndColumns()
        Dim f = Open()
        Assert.Equal({"Alfreds Futterkiste", "Ana Trujillo Emparedados y helados", "FISSA Fabrica Inter. Salchichas S.A."}, f.cmbCustomers.Items.Cast(Of String)())
        Assert.Equal(0, f.cmbCustomers.SelectedIndex)
        Assert.Equal({"Product", "Qty", "Price", "Disc", "Total"}, f.lvwOrder.Columns.Cast(Of Windows.Forms.ColumnHeader)().Select(Function(c) c.Text))
        f.Close()
    End Sub

    <Fact>
    Public Sub ChoosingACustomerListsItsOrders()
        Dim f = Open()
        ' The first customer is already selected on start; its orders are sorted here so the test
        ' does not depend on query order.
        Assert.Equal({10643, 10692}, f.cmbOrders.Items.Cast(Of Integer)().OrderBy(Function(i) i))
        f.cmbCustomers.SelectedIndex = 1
        Assert.Equal({10308}, f.cmbOrders.Items.Cast(Of Integer)())
        Assert.Equal(0, f.cmbOrders.SelectedIndex)
        f.cmbCustomers.SelectedIndex = 2
        Assert.Equal(0, f.cmbOrders.Items.Count)
        ' Nothing of the previous customer's order stays on screen.
        Assert.Equal({"", "", ""}, {f.cmbOrders.Text, f.txtOrdered.Text, f.txtShipped.Text})
        Assert.Equal(0, f.lvwOrder.Items.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub ChoosingAnOrderShowsDatesLinesAndTotal()
        Dim f = Open()
        f.cmbOrders.SelectedItem = 10643
        ' CStr of the date literal follows the current culture, so the expected text matches
        ' however that culture writes short dates.
        Assert.Equal(CStr(#8/25/1997#), f.txtOrdered.Text)
        Assert.Equal(CStr(#9/2/1997#), f.txtShipped.Text)
        Assert.Equal(4, f.lvwOrder.Items.Count)
        ' 15 x 45.60 x (1 - 0.25)
        Assert.Equal({"Rössle Sauerkraut", "15", CSng(45.6).ToString("N2"), CSng(0.25).ToString("N2"), CSng(513).ToString("N2")}, Row(f, 0))
        ' Four items means three order lines with the TOTAL row last, at index 3.
        Assert.Equal({"TOTAL", "", "", "", CSng(915).ToString("N2")}, Row(f, 3))
        ' The TOTAL row holds this order's lines only, and an unshipped order leaves Ship blank.
        f.cmbOrders.SelectedItem = 10692
        ' For order 10692 the TOTAL sits at index 1, so that order has a single line.
        Assert.Equal(CSng(878).ToString("N2"), Row(f, 1)(4))
        ' Switching customer selects its only order, 10308, whose dates then replace those of
        ' 10692.
        f.cmbCustomers.SelectedIndex = 1
        Assert.Equal(CStr(#9/18/1996#), f.txtOrdered.Text)
        Assert.Equal("", f.txtShipped.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClosingClosesTheConnection()
        Dim f = Open()
        ' Reads the private field "cn" by reflection, so renaming that field in frmMain breaks
        ' this test.
        Dim cn = CType(GetType(frmMain).GetField("cn", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), SqlClient.SqlConnection)
        Assert.Equal(ConnectionState.Open, cn.State)
        f.Close()
        Assert.Equal(ConnectionState.Closed, cn.State)
    End Sub
End Class
