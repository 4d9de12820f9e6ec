Imports SAS.Tasks.Examples.GKPI

' The rules of GKPISettings.GetSasCode that the task's program rests on.
Public Class SettingsTests

    ''' <summary>
    ''' Fixes the data set as WORK.SALES so each test varies only the settings.
    ''' </summary>
    Private Shared Function Code(ByVal settings As GKPISettings) As String
        Return settings.GetSasCode("WORK", "SALES")
    End Function

    <Fact>
    Public Sub TargetColumnWinsOverTypedTargetValue()
        ' The column takes precedence; the typed value is used only when no target column is set.
        Dim both As String = Code(New GKPISettings() With {.TargetVar1 = "Goal", .TargetValue = "90"})
        Assert.Contains(" target=&mac_target_1", both)
        Assert.DoesNotContain("target=90", both)
        Assert.Contains(" target=90", Code(New GKPISettings() With {.TargetValue = "90"}))
    End Sub

    <Fact>
    Public Sub ColoursBecomeCxRrggbbAndZeroFallsBackToTheSegmentDefault()
        ' Alpha is dropped, so &HFF336699 gives cx336699 and &H80ABCDEF gives cxabcdef;
        ' Bounds2Color left at 0 takes the segment default cxF1DC63. Spaces are asserted exactly
        ' and differ between chosen and default colours.
        Dim c As String = Code(New GKPISettings() With {.Bounds1Color = &HFF336699, .Bounds3Color = &H80ABCDEF, .Label1Color = &HFF010203})
        Assert.Contains(" colors=( cx336699 cxF1DC63  cxabcdef)", c)
        Assert.Contains(" lfont=( h= 20 PT c= cx010203)", c)
        Assert.Contains(" colors=(cxD06959  cxF1DC63  cx84AF5B )", Code(New GKPISettings()))
    End Sub

    <Fact>
    Public Sub SpeedometerHalfAndQuarterAddTypeAndOtherChartsAreKeywords()
        ' The default chart is a plain speedometer with no type= option.
        Assert.Contains(" speedometer bounds=(", Code(New GKPISettings()))
        Assert.DoesNotContain("type=", Code(New GKPISettings()))
        Dim half As String = Code(New GKPISettings() With {.ChartType1 = "speedometer half"})
        Assert.Contains(" speedometer bounds=(", half)
        Assert.Contains(" type= half", half)
        Assert.Contains(" type= quarter", Code(New GKPISettings() With {.ChartType1 = "speedometer quarter"}))
        Assert.Contains(" hbullet bounds=(", Code(New GKPISettings() With {.ChartType1 = "hbullet"}))
    End Sub

    <Fact>
    Public Sub BoundsFormatWAndNamedFormatFillEmptyWidthAndDecimals()
        ' Empty width and decimals become 8 and 0, so W yields '8.0' and DOLLAR yields
        ' 'DOLLAR8.0'.
        Assert.Contains(" format= '8.0';", Code(New GKPISettings() With {.BoundsFormat = "W"}))
        Assert.Contains(" format= 'DOLLAR8.0';", Code(New GKPISettings() With {.BoundsFormat = "DOLLAR"}))
        Assert.Contains(" format= 'COMMA10.2';", Code(New GKPISettings() With {.BoundsFormat = "COMMA", .BoundsFormatWidth = "10", .BoundsFormatDecimal = "2"}))
        Assert.DoesNotContain("format=", Code(New GKPISettings()))
    End Sub

    <Fact>
    Public Sub TypedActualValueFeedsTheDefaultBoundsForAnySign()
        Dim c As String = Code(New GKPISettings() With {.ActualValue = "-5"})
        Assert.Contains("call symput(""mac_actual_1"",-5);", c)
        Assert.Contains(" speedometer actual=-5 bounds=(", c)
        Assert.Contains("else if &mac_actual_1  <0 then do;", c)
        ' Both branches are generated for -5, so the sign is decided by the generated program when
        ' it runs, not by GetSasCode.
        Assert.Contains("  else do;" & Environment.NewLine & "    limit=10**ceil(log10(&mac_actual_1));", c)
    End Sub

    <Fact>
    Public Sub FootnoteIsLeftOutWithoutText()
        ' Font and height alone produce no footnote; with text, the apostrophe is doubled inside
        ' the quotes and the footnote is the last statement before RUN.
        Assert.DoesNotContain("footnote1", Code(New GKPISettings() With {.Footnote1Font = "Arial", .Footnote1Height = "8 PT"}))
        Assert.Contains(" footnote1 f= 'Arial' h= 8 PT 'Q4''s';" & Environment.NewLine & "RUN;", _
            Code(New GKPISettings() With {.Footnote1Text = "Q4's", .Footnote1Font = "Arial", .Footnote1Height = "8 PT"}))
    End Sub

    <Fact>
    Public Sub EmptyModeAndGaugeSizeFallBackToRaisedAnd25Inches()
        ' Empty Mode falls back to raised, and empty GaugeSize gives 2.5 in for both height and
        ' width.
        Dim c As String = Code(New GKPISettings() With {.Mode = "", .GaugeSize = ""})
        Assert.Contains("device=javaimg vsize= 2.5 in hsize= 2.5 in;", c)
        Assert.Contains("proc gkpi mode=raised;", c)
        Assert.Contains("proc gkpi mode=flat;", Code(New GKPISettings() With {.Mode = "flat"}))
    End Sub
End Class
