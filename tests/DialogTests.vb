Imports SAS.Shared.AddIns
Imports SAS.Tasks.Examples.GKPI

' GKPI.Show with its dialog, driven as a user would: a timer acts on the open dialog.
Public Class DialogTests

    ''' <summary>
    ''' Show blocks in a modal dialog, so a Windows Forms timer, which ticks on the dialog's message
    ''' loop, runs the action while the dialog is open; stopping the timer first makes the action
    ''' run only once.
    ''' </summary>
    Private Shared Function ShowAndDo(ByVal task As GKPI, ByVal act As Action(Of Form)) As ShowResult
        Using timer As New Timer() With {.Interval = 200}
            AddHandler timer.Tick, _
                Sub()
                    timer.Stop()
                    ' Single fails the test unless exactly one GKPIForm is open.
                    act(Application.OpenForms.OfType(Of GKPIForm)().Single())
                End Sub
            timer.Start()
            Return task.Show(Nothing)
        End Using
    End Function

    Private Shared Function Field(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    <Fact>
    Public Sub OkAdoptsWhatTheUserSet()
        Dim task As GKPI = TaskTests.OnSales()
        Dim result As ShowResult = ShowAndDo(task, _
            Sub(f)
                ' The list is an empty entry followed by the consumer's columns.
                Assert.Equal({"", "Revenue", "Goal"}, CType(Field(f, "ActualVar1"), ComboBox).Items.Cast(Of String)())
                CType(Field(f, "ActualVar1"), ComboBox).SelectedItem = "Revenue"
                Field(f, "Label1").Text = "Sales"
                CType(Field(f, "ChartType1"), ComboBox).SelectedItem = "speedometer half"
                f.AcceptButton.PerformClick()
            End Sub)
        Assert.Equal(ShowResult.RunNow, result)
        Dim code As String = task.GetSasCode()
        Assert.Contains(" actual=&mac_actual_1", code)
        Assert.Contains(" label='Sales'", code)
        ' Choosing "speedometer half" shows up in the program as type= half.
        Assert.Contains(" type= half", code)
    End Sub

    <Fact>
    Public Sub CancelKeepsTheSettings()
        Dim task As GKPI = TaskTests.OnSales()
        Dim before As String = task.GetSasCode()
        Dim result As ShowResult = ShowAndDo(task, _
            Sub(f)
                Field(f, "Label1").Text = "Changed"
                CType(Field(f, "Mode"), ComboBox).SelectedItem = "flat"
                f.CancelButton.PerformClick()
            End Sub)
        Assert.Equal(ShowResult.Canceled, result)
        ' The whole program is compared, so no edit made before Cancel may reach the settings.
        Assert.Equal(before, task.GetSasCode())
    End Sub
End Class
