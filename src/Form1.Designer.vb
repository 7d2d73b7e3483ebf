Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents scnNWind As System.Data.SqlClient.SqlConnection
    Friend WithEvents scmCompanyName As System.Data.SqlClient.SqlCommand
    Friend WithEvents lstCompanyName As System.Windows.Forms.ListBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents scmID As System.Data.SqlClient.SqlCommand
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents btnCalc As System.Windows.Forms.Button

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.scnNWind = New System.Data.SqlClient.SqlConnection
        Me.scmCompanyName = New System.Data.SqlClient.SqlCommand
        Me.lstCompanyName = New System.Windows.Forms.ListBox
        Me.btnRead = New System.Windows.Forms.Button
        Me.lblTime = New System.Windows.Forms.Label
        Me.scmID = New System.Data.SqlClient.SqlCommand
        Me.lblID = New System.Windows.Forms.Label
        Me.btnCalc = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'scnNWind
        '
        Me.scnNWind.ConnectionString = "workstation id=dbhost.example;packet size=4096;integrated security=SSPI;data source=" & _
        "dbhost.example;persist security info=False;initial catalog=Northwind"
        '
        'scmCompanyName
        '
        Me.scmCompanyName.CommandText = "SELECT CompanyName FROM Customers ORDER BY CompanyName"
        Me.scmCompanyName.Connection = Me.scnNWind
        '
        'lstCompanyName
        '
        Me.lstCompanyName.ItemHeight = 12
        Me.lstCompanyName.Location = New System.Drawing.Point(8, 16)
        Me.lstCompanyName.Name = "lstCompanyName"
        Me.lstCompanyName.Size = New System.Drawing.Size(192, 208)
        Me.lstCompanyName.TabIndex = 0
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(8, 240)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.TabIndex = 1
        Me.btnRead.Text = "読込み"
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(152, 240)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(128, 16)
        Me.lblTime.TabIndex = 2
        Me.lblTime.Text = "Label1"
        '
        'scmID
        '
        Me.scmID.CommandText = "SELECT CustomerID, CompanyName FROM Customers WHERE (CompanyName = @CompanyName)"
        Me.scmID.Connection = Me.scnNWind
        Me.scmID.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CompanyName", System.Data.SqlDbType.NVarChar, 40, "CompanyName"))
        '
        'lblID
        '
        Me.lblID.BackColor = System.Drawing.Color.White
        Me.lblID.Location = New System.Drawing.Point(232, 24)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(56, 23)
        Me.lblID.TabIndex = 3
        Me.lblID.Text = "Label1"
        '
        'btnCalc
        '
        Me.btnCalc.Location = New System.Drawing.Point(272, 168)
        Me.btnCalc.Name = "btnCalc"
        Me.btnCalc.Size = New System.Drawing.Size(56, 24)
        Me.btnCalc.TabIndex = 4
        Me.btnCalc.Text = "Button1"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(392, 273)
        Me.Controls.Add(Me.btnCalc)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.lstCompanyName)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub

End Class
