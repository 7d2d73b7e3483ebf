Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports TestReader
Imports Xunit

Public Class Form1Tests

    ' Runs action on the shown form, closing each MessageBox that it opens (Mono keeps its text in
    ' msgbox_text); returns their messages in order.
    Private Shared Function MessageBoxes(form As Form1, action As Action) As List(Of String)
        Dim messages As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                    messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return messages
    End Function

    ' Runs test on a shown Form1 while the SQL Server stand-in, which the tests' build puts beside them, listens.
    Private Shared Sub WithStandIn(test As Action(Of Form1))
        Dim standIn As Process = Process.Start(New ProcessStartInfo("mono", "SqlServerStandIn.exe") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        standIn.StandardOutput.ReadLine()
        Try
            Using form As New Form1
                form.Show()
                test(form)
            End Using
        Finally
            standIn.Kill()
        End Try
    End Sub

    ' Runs sql on the stand-in over a connection of its own.
    Private Shared Sub OnStandIn(form As Form1, sql As String)
        Using connection As New SqlConnection(form.scnNWind.ConnectionString), command As New SqlCommand(sql, connection)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub CalcShowsTheDivideByZeroThenTheEndOfTheCheck()
        Using form As New Form1
            form.Show()
            Assert.Equal({New DivideByZeroException().Message, "演算と結果のチェックを終了しました"}, MessageBoxes(form, AddressOf form.btnCalc.PerformClick))
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ReadListsEveryCompanyInNameOrderAndTimesTheRead()
        WithStandIn(
            Sub(form)
                OnStandIn(form, "ALTER TABLE Customers RENAME TO Gone")
                Assert.Single(MessageBoxes(form, AddressOf form.btnRead.PerformClick))
                OnStandIn(form, "ALTER TABLE Gone RENAME TO Customers")
                Assert.Empty(MessageBoxes(form, AddressOf form.btnRead.PerformClick))
                Assert.Equal({"Alfreds Futterkiste", "Antonio Moreno Taquería", "Bólido Comidas preparadas", "Ernst Handel", "Frankenversand", "Königlich Essen"},
                             form.lstCompanyName.Items.Cast(Of String)())
                Assert.Matches("^[0-9]+$", form.lblTime.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SelectingACompanyShowsItsCustomerID()
        WithStandIn(
            Sub(form)
                Dim ids As New List(Of String)
                Assert.Single(MessageBoxes(form,
                    Sub()
                        form.btnRead.PerformClick()
                        OnStandIn(form, "ALTER TABLE Customers RENAME TO Gone")
                        form.lstCompanyName.SelectedItem = "Ernst Handel"
                        OnStandIn(form, "ALTER TABLE Gone RENAME TO Customers")
                        form.lstCompanyName.SelectedItem = "Königlich Essen"
                        ids.Add(form.lblID.Text)
                        form.lstCompanyName.SelectedItem = "Alfreds Futterkiste"
                        ids.Add(form.lblID.Text)
                    End Sub))
                Assert.Equal({"KOENE", "ALFKI"}, ids)
            End Sub)
    End Sub

    <Fact>
    Public Sub WhereNothingListensReadAndLookUpShowTheConnectionError()
        Using form As New Form1
            form.Show()
            Dim messages As List(Of String) = MessageBoxes(form, AddressOf form.btnRead.PerformClick)
            Assert.Equal({Record.Exception(AddressOf form.scnNWind.Open).Message}, messages)
            Assert.Empty(form.lstCompanyName.Items)
            form.lstCompanyName.Items.Add("Ernst Handel")
            Assert.Single(MessageBoxes(form, Sub() form.lstCompanyName.SelectedIndex = 0))
            Assert.Equal("Label1", form.lblID.Text)
        End Using
    End Sub

End Class
