Imports SAS.Shared.AddIns
Imports SAS.Tasks.Examples.GKPI
Imports SAS.Tasks.Toolkit

' The task as the host joins it: found by its attributes, handed a data set, saved and restored.
Public Class TaskTests

    ''' <summary>
    ''' A task on WORK.SALES with columns Revenue and Goal, shared with DialogTests.
    ''' </summary>
    Friend Shared Function OnSales() As GKPI
        Return New GKPI() With {.Consumer = New TaskConsumer(New ActiveData("WORK", "SALES", {"Revenue", "Goal"}))}
    End Function

    ''' <summary>
    ''' Produces the XmlSerializer form of the settings, which these tests feed to
    ''' RestoreStateFromXml as saved state.
    ''' </summary>
    Friend Shared Function StateOf(ByVal settings As GKPISettings) As String
        Using w As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(GKPISettings))
            serializer.Serialize(w, settings)
            Return w.ToString()
        End Using
    End Function

    <Fact>
    Public Sub HostFindsTheTaskItsInputAndItsIcon()
        ' These are the same checks Host uses to pick the task type out of an assembly: a SasTask
        ' subclass carrying ClassIdAttribute.
        Dim t As Type = GetType(GKPI)
        Assert.True(t.IsSubclassOf(GetType(SasTask)))
        Assert.NotNull(Attribute.GetCustomAttribute(t, GetType(ClassIdAttribute)))
        Dim input = CType(Attribute.GetCustomAttribute(t, GetType(InputRequiredAttribute)), InputRequiredAttribute)
        Assert.Equal(InputResourceType.Data, input.InputType)
        Dim iconAt = CType(Attribute.GetCustomAttribute(t, GetType(IconLocationAttribute)), IconLocationAttribute)
        ' The icon named by IconLocationAttribute must be an embedded resource that loads as a
        ' 16-pixel-wide icon.
        Using s As Stream = t.Assembly.GetManifestResourceStream(iconAt.Location), icon As New Icon(s)
            Assert.Equal(16, icon.Width)
        End Using
    End Sub

    <Fact>
    Public Sub GetSasCodeReadsTheConsumersDataSetAndChosenColumns()
        Dim task As GKPI = OnSales()
        ' Restored state supplies only the chosen columns; the data set comes from the consumer.
        task.RestoreStateFromXml(StateOf(New GKPISettings() With {.ActualVar1 = "Revenue", .TargetVar1 = "Goal"}))
        Dim code As String = task.GetSasCode()
        Assert.Contains("set WORK.SALES;", code)
        ' Columns are passed as name literals, such as 'Revenue'n, into macro variables that the
        ' chart options then reference.
        Assert.Contains("call symput(""mac_actual_1"",'Revenue'n);", code)
        Assert.Contains("call symput(""mac_target_1"",'Goal'n);", code)
        Assert.Contains(" actual=&mac_actual_1", code)
        Assert.Contains(" target=&mac_target_1", code)
    End Sub

    <Fact>
    Public Sub SavedStateRestoresTheSameProgram()
        Dim task As GKPI = OnSales()
        ' An apostrophe and a non-zero colour make the round trip through GetXmlState test both
        ' quoting and colour storage.
        task.RestoreStateFromXml(StateOf(New GKPISettings() With {.Label1 = "Bob's Sales", .Bounds1Color = Color.SteelBlue.ToArgb(), .ChartType1 = "hslider"}))
        Dim restored As GKPI = OnSales()
        restored.RestoreStateFromXml(task.GetXmlState())
        Assert.Contains("label='Bob''s Sales'", restored.GetSasCode())
        Assert.Equal(task.GetSasCode(), restored.GetSasCode())
    End Sub
End Class
