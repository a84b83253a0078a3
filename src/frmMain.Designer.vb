Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents cmbOrders As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCustomers As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrdered As System.Windows.Forms.Label
    Friend WithEvents lblShipped As System.Windows.Forms.Label
    Friend WithEvents lvwOrder As System.Windows.Forms.ListView
    Friend WithEvents txtOrdered As System.Windows.Forms.TextBox
    Friend WithEvents txtShipped As System.Windows.Forms.TextBox

    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.cmbCustomers = New System.Windows.Forms.ComboBox()
        Me.cmbOrders = New System.Windows.Forms.ComboBox()
        Me.lvwOrder = New System.Windows.Forms.ListView()
        Me.lblOrdered = New System.Windows.Forms.Label()
        Me.lblShipped = New System.Windows.Forms.Label()
        Me.txtShipped = New System.Windows.Forms.TextBox()
        Me.txtOrdered = New System.Windows.Forms.TextBox()
        '
        'cmbCustomers
        '
        Me.cmbCustomers.Location = New System.Drawing.Point(8, 8)
        Me.cmbCustomers.Size = New System.Drawing.Size(224, 21)
        Me.cmbCustomers.Text = "ComboBox1"
        '
        'cmbOrders
        '
        Me.cmbOrders.Location = New System.Drawing.Point(8, 32)
        Me.cmbOrders.Size = New System.Drawing.Size(224, 21)
        Me.cmbOrders.Text = "ComboBox1"
        '
        'lvwOrder
        '
        Me.lvwOrder.Location = New System.Drawing.Point(8, 80)
        Me.lvwOrder.Size = New System.Drawing.Size(224, 184)
        '
        'lblOrdered
        '
        Me.lblOrdered.Location = New System.Drawing.Point(8, 60)
        Me.lblOrdered.Size = New System.Drawing.Size(56, 16)
        Me.lblOrdered.Text = "Order:"
        '
        'lblShipped
        '
        Me.lblShipped.Location = New System.Drawing.Point(124, 60)
        Me.lblShipped.Size = New System.Drawing.Size(32, 16)
        Me.lblShipped.Text = "Ship:"
        '
        'txtShipped
        '
        Me.txtShipped.Location = New System.Drawing.Point(156, 56)
        Me.txtShipped.Size = New System.Drawing.Size(72, 20)
        Me.txtShipped.Text = ""
        '
        'txtOrdered
        '
        Me.txtOrdered.Location = New System.Drawing.Point(48, 56)
        Me.txtOrdered.Size = New System.Drawing.Size(72, 21)
        Me.txtOrdered.Text = ""
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(240, 270)
        Me.Controls.Add(Me.txtOrdered)
        Me.Controls.Add(Me.txtShipped)
        Me.Controls.Add(Me.lblShipped)
        Me.Controls.Add(Me.lblOrdered)
        Me.Controls.Add(Me.lvwOrder)
        Me.Controls.Add(Me.cmbOrders)
        Me.Controls.Add(Me.cmbCustomers)
        Me.Menu = Me.MainMenu1
        Me.Text = "Northwind Mobile"

    End Sub
End Class
