' Fills a list box with company names and shows, for the selected name, a value looked up by a
' second query. Both handlers share the scnNWind connection: each opens it, runs its command and
' closes it in a Finally block, so it is closed between events. The constructor reads the
' connection string from configuration before any handler runs. A separate button shows how a
' division by zero is caught.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class Form1

    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化ロジックは InitializeComponent() 呼び出しの後で行います。
        Me.scnNWind.ConnectionString = ConfigurationManager.ConnectionStrings("NWind").ConnectionString

    End Sub

    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRead.Click

        Dim sdrCompanyName As SqlDataReader
        Dim intCompanyName As Integer
        Dim lngStart As Long
        Dim lngEnd As Long

        Try
            ' Open raises InvalidOperationException if the connection is already open or has no
            ' connection string.
            Me.scnNWind.Open()

        Catch exIO As InvalidOperationException
            MessageBox.Show(exIO.Message)
            Exit Sub

        Catch exSQL As SqlException
            MessageBox.Show(exSQL.Message)
            Exit Sub

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub

        Finally

        End Try

        Try
            ' CloseConnection makes the reader's Close also close scnNWind, and the Finally block
            ' closes it again at no cost.
            sdrCompanyName = Me.scmCompanyName.ExecuteReader(CommandBehavior.CloseConnection)
            intCompanyName = sdrCompanyName.GetOrdinal("CompanyName")
            Me.lstCompanyName.Items.Clear()
            ' Ticks count 100-nanosecond units, so a 2 ms read loop shows 20000 in lblTime.
            lngStart = System.DateTime.Now.Ticks
            ' Redrawing is held back until EndUpdate, after all names are added.
            Me.lstCompanyName.BeginUpdate()
            With sdrCompanyName
                Do While .Read
                    Me.lstCompanyName.Items.Add(sdrCompanyName.GetString(intCompanyName))
                Loop
                lngEnd = System.DateTime.Now.Ticks
                .Close()
            End With

        Catch exSQL As SqlException
            MessageBox.Show(exSQL.Message)
            Exit Sub

        Finally
            Me.scnNWind.Close()
        End Try
        Me.lstCompanyName.EndUpdate()
        Me.lblTime.Text = (lngEnd - lngStart).ToString()


    End Sub

    Private Sub lstCompanyName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCompanyName.SelectedIndexChanged

        Try
            Me.scnNWind.Open()

        Catch exIO As System.InvalidOperationException
            MessageBox.Show(exIO.Message)
            Exit Sub

        Catch exSQL As SqlException
            MessageBox.Show(exSQL.Message)
            Exit Sub

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub

        Finally

        End Try

        Try
            With Me.scmID
                ' The selected item is one of the names added by btnRead, so it fits the
                ' parameter.
                .Parameters.Item("@CompanyName").Value = Me.lstCompanyName.SelectedItem
                Me.lblID.Text = CStr(.ExecuteScalar)
            End With

        Catch exSQL As SqlException
            MessageBox.Show(exSQL.Message)

        Finally
            Me.scnNWind.Close()
        End Try

    End Sub

    Private Sub btnCalc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalc.Click

        Dim intA As Integer = 10
        Dim intB As Integer = 0
        Dim intC As Integer

        Try
            ' The integer division by zero throws, so the first Catch shows the message, and the
            ' Finally message appears either way.
            intC = intA \ intB

        Catch exDZ As System.DivideByZeroException
            MessageBox.Show(exDZ.Message)

        Catch exA As System.Exception
            MessageBox.Show(exA.Message)

        Finally
            MessageBox.Show("演算と結果のチェックを終了しました")
        End Try

    End Sub


End Class
