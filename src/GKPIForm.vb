Imports SAS.Shared.AddIns

''' <summary>
''' The task's dialog: a labelled control for every GKPISettings property, named after that
''' property. OK writes the controls into TaskModel; Cancel leaves TaskModel as it was handed in.
''' </summary>
Public Class GKPIForm
    Inherits Form

    ''' <summary>
    ''' Must be set before the form loads, since OnLoad reads the active data set's column names
    ''' from it.
    ''' </summary>
    Public Property Consumer As ISASTaskConsumer
    ''' <summary>
    ''' Each name in Fields must be a readable and writable property of this object; both OnLoad and
    ''' OnOk reach these properties by name at run time.
    ''' </summary>
    Public Property TaskModel As GKPISettings

    ' Property name and label, in the order shown, two to a row.
    Private Shared ReadOnly Fields As String(,) = { _
        {"ActualVar1", "Actual column"}, {"ActualValue", "Actual value"}, _
        {"TargetVar1", "Target column"}, {"TargetValue", "Target value"}, _
        {"ChartType1", "Chart type"}, {"Mode", "Mode"}, _
        {"GaugeSize", "Gauge size"}, {"BoundsFormat", "Bounds format"}, _
        {"Bounds1", "Bound 1"}, {"Bounds2", "Bound 2"}, _
        {"Bounds3", "Bound 3"}, {"Bounds4", "Bound 4"}, _
        {"BoundsFormatWidth", "Format width"}, {"BoundsFormatDecimal", "Format decimals"}, _
        {"Bounds1Color", "Segment 1 colour"}, {"Bounds2Color", "Segment 2 colour"}, _
        {"Bounds3Color", "Segment 3 colour"}, {"BoundsColor", "Bounds colour"}, _
        {"BoundsFont", "Bounds font"}, {"BoundsHeight", "Bounds height"}, _
        {"Label1", "Label"}, {"Label1Color", "Label colour"}, _
        {"Label1Font", "Label font"}, {"Label1Height", "Label height"}, _
        {"Footnote1Text", "Footnote"}, {"Footnote1Color", "Footnote colour"}, _
        {"Footnote1Font", "Footnote font"}, {"Footnote1Height", "Footnote height"}, _
        {"ActualFont", "Actual value font"}, {"ActualHeight", "Actual value height"}, _
        {"ActualColor", "Actual value colour"}}

    ' "W" is the plain w.d format; any other format name may be typed as well.
    Private Shared ReadOnly Choices As New Dictionary(Of String, String()) From { _
        {"ChartType1", {"speedometer full", "speedometer half", "speedometer quarter", "hbullet", "vbullet", "hslider", "vslider", "htrafficlight", "vtrafficlight"}}, _
        {"Mode", {"raised", "flat", "basic"}}, _
        {"BoundsFormat", {"", "W", "DOLLAR", "COMMA", "PERCENT"}}}

    ' ARGB of each colour setting; 0 stays "not chosen" until the user picks a colour.
    Private ReadOnly _colors As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Four table columns give two label-and-control pairs per row, in Fields order, with OK and
    ''' Cancel after the last field; MyBase.OnLoad runs last so Load handlers see the built
    ''' controls.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Text = "KPI - custom add-in"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim table As New TableLayoutPanel With {.ColumnCount = 4, .AutoSize = True, .Padding = New Padding(8)}
        ' With columns Revenue and Goal the list is "", "Revenue", "Goal"; the empty entry means
        ' no column.
        Dim columns As String() = New String() {""}.Concat(Consumer.ActiveData.Columns).ToArray()
        For i As Integer = 0 To Fields.GetUpperBound(0)
            Dim name As String = Fields(i, 0)
            Dim value As Object = CallByName(TaskModel, name, CallType.Get)
            Dim c As Control
            ' The runtime type of the value picks the control: Integer values are colours, kept in
            ' _colors, which OnOk writes back instead of any control text.
            If TypeOf value Is Integer Then
                _colors(name) = CInt(value)
                c = ColorButton(name)
            ElseIf name = "ActualVar1" OrElse name = "TargetVar1" Then
                c = Choice(columns, CStr(value), ComboBoxStyle.DropDownList)
            ElseIf Choices.ContainsKey(name) Then
                ' Only BoundsFormat is DropDown, so a format name outside the list can be typed.
                c = Choice(Choices(name), CStr(value), If(name = "BoundsFormat", ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList))
            Else
                c = New TextBox With {.Text = CStr(value)}
            End If
            ' OnOk and the tests find each control by this name.
            c.Name = name
            c.Width = 160
            table.Controls.Add(New Label With {.Text = Fields(i, 1), .AutoSize = True, .Anchor = AnchorStyles.Left})
            table.Controls.Add(c)
        Next
        Dim ok As New Button With {.Text = "OK"}
        ' Cancel closes the modal dialog without running OnOk, so TaskModel is not written; OK
        ' closes only after OnOk sets DialogResult.
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler ok.Click, AddressOf OnOk
        table.Controls.Add(ok)
        table.Controls.Add(cancel)
        AcceptButton = ok
        CancelButton = cancel
        Controls.Add(table)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' A value missing from the items is added, so a saved setting outside the list stays selected;
    ''' for example, BoundsFormat "COMMAX" becomes a sixth item.
    ''' </summary>
    Private Shared Function Choice(ByVal items As String(), ByVal value As String, ByVal style As ComboBoxStyle) As ComboBox
        Dim cb As New ComboBox With {.DropDownStyle = style}
        cb.Items.AddRange(items)
        If Not cb.Items.Contains(value) Then cb.Items.Add(value)
        cb.SelectedItem = value
        Return cb
    End Function

    Private Function ColorButton(ByVal name As String) As Button
        ' A stored 0 shows "(default)" with the button's normal colour.
        Dim b As New Button With {.Text = If(_colors(name) = 0, "(default)", "")}
        If _colors(name) <> 0 Then b.BackColor = Color.FromArgb(_colors(name))
        ' The handler captures name and b, so each button updates only its own entry; cancelling
        ' the colour dialog keeps the earlier value.
        AddHandler b.Click, _
            Sub()
                Using d As New ColorDialog()
                    If d.ShowDialog(Me) = DialogResult.OK Then
                        _colors(name) = d.Color.ToArgb()
                        b.BackColor = d.Color
                        b.Text = ""
                    End If
                End Using
            End Sub
        Return b
    End Function

    ''' <summary>
    ''' Colour fields come from _colors and the rest from the control's Text, which for a combo box
    ''' is the selected or typed text.
    ''' </summary>
    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        For i As Integer = 0 To Fields.GetUpperBound(0)
            Dim name As String = Fields(i, 0)
            If _colors.ContainsKey(name) Then
                CallByName(TaskModel, name, CallType.Let, _colors(name))
            Else
                ' Find searches recursively because the controls sit inside the table panel rather
                ' than directly on the form.
                CallByName(TaskModel, name, CallType.Let, Controls.Find(name, True)(0).Text)
            End If
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class
