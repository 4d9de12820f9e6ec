' Holds a user's choices for a SAS PROC GKPI gauge and turns them into SAS program text. Each
' public property sits over one private field. GetSasCode reads all the fields when it is called
' and writes four parts in order. First, a DATA step copies the chosen actual and target columns
' of Libref.Member into macro variables. Second, a DATA step derives four gauge bounds from the
' actual value. Third, a GOPTIONS statement sizes the image. Last comes the PROC GKPI step. The
' later parts refer to the earlier macro variables by name, so the order of the parts in the
' output matters.
Option Strict On

Imports System
Imports SAS.Shared.AddIns
Imports System.Drawing
Imports System.Text

''' <summary>
''' The attribute lets .NET serialization carry the whole settings object, with every field below,
''' so renaming or removing a field changes the serialized form.
''' </summary>
<Serializable()> _
Public Class GKPISettings

    ''' <summary>
    ''' Name of the column that holds the actual value. When set, it takes priority over
    ''' _actualvalue and is written as a SAS name literal ('name'n).
    ''' </summary>
    Private _actual_var_1 As String = ""
    ''' <summary>
    ''' Name of the column that holds the target value. It takes priority over _targetvalue and is
    ''' written as a name literal in the same way.
    ''' </summary>
    Private _target_var_1 As String = ""
    ''' <summary>
    ''' Value for the mode= option of PROC GKPI. An empty string also produces raised in GetSasCode.
    ''' </summary>
    Private _mode As String = "raised"
    ''' <summary>
    ''' Used for both vsize and hsize, so the gauge image is always square. An empty string falls
    ''' back to 2.5 in.
    ''' </summary>
    Private _gaugesize As String = "2.50 in"
    ''' <summary>
    ''' Typed actual value, copied as-is into the SAS code. It is used only when _actual_var_1 is
    ''' empty.
    ''' </summary>
    Private _actualvalue As String = ""
    ''' <summary>
    ''' Typed target value, used only when _target_var_1 is empty.
    ''' </summary>
    Private _targetvalue As String = ""
    ''' <summary>
    ''' Colors of the three gauge segments, stored as ARGB integers and read back with
    ''' Color.FromArgb. 0 means keep the built-in color for that segment. Opaque black is -16777216,
    ''' not 0, so black can still be chosen.
    ''' </summary>
    Private _bounds1color As Integer = 0
    Private _bounds2color As Integer = 0
    Private _bounds3color As Integer = 0

    ''' <summary>
    ''' An empty value or any of the three speedometer variants writes the speedometer statement.
    ''' Any other value is written verbatim as the statement keyword.
    ''' </summary>
    Private _charttype1 As String = "speedometer full"
    ''' <summary>
    ''' Manual bounds, each written verbatim in place of the matching derived value &amp;mac_b1 to
    ''' &amp;mac_b4. Each one can be set or left empty on its own.
    ''' </summary>
    Private _bounds1 As String = ""
    Private _bounds2 As String = ""
    Private _bounds3 As String = ""
    Private _bounds4 As String = ""

    ''' <summary>
    ''' Label text. Single quotes in it are doubled when it is written.
    ''' </summary>
    Private _label1 As String = ""
    ''' <summary>
    ''' Defaults to 20 PT, which is not empty, so a fresh object always gets lfont=( h= 20 PT)
    ''' unless the height is cleared.
    ''' </summary>
    Private _label1height As String = "20 PT"
    Private _label1color As Integer = 0
    Private _label1font As String = ""

    ''' <summary>
    ''' The footnote statement is written only when this text is non-empty. The font, height and
    ''' color fields below only style it and have no effect without text.
    ''' </summary>
    Private _footnote1text As String = ""
    Private _footnote1height As String = ""
    Private _footnote1color As Integer = 0
    Private _footnote1font As String = ""

    ''' <summary>
    ''' Styling for the bound values. A bfont group is written only when at least one of these three
    ''' is set.
    ''' </summary>
    Private _boundsheight As String = ""
    Private _boundscolor As Integer = 0
    Private _boundsfont As String = ""
    ''' <summary>
    ''' Format name for the bound values. "W" means a bare w.d format with no name. An empty width
    ''' or decimal count becomes 8 or 0.
    ''' </summary>
    Private _boundsformat As String = ""
    Private _boundsformatwidth As String = ""
    Private _boundsformatdecimal As String = ""

    ''' <summary>
    ''' Styling for the actual value. It follows the same rule as the bounds styling, but writes
    ''' afont.
    ''' </summary>
    Private _actualheight As String = ""
    Private _actualcolor As Integer = 0
    Private _actualfont As String = ""


    ''' <summary>
    ''' The setters store values unchecked. All defaulting and formatting happens when GetSasCode
    ''' reads the fields.
    ''' </summary>
    Public Property ActualVar1() As String
        Get
            Return Me._actual_var_1
        End Get
        Set(ByVal value As String)
            Me._actual_var_1 = value
        End Set
    End Property
    Public Property TargetVar1() As String
        Get
            Return Me._target_var_1
        End Get
        Set(ByVal value As String)
            Me._target_var_1 = value
        End Set
    End Property
    Public Property Mode() As String
        Get
            Return Me._mode
        End Get
        Set(ByVal value As String)
            Me._mode = value
        End Set
    End Property
    Public Property GaugeSize() As String
        Get
            Return Me._gaugesize
        End Get
        Set(ByVal value As String)
            Me._gaugesize = value
        End Set
    End Property
    ''' <summary>
    ''' GetSasCode reads this value through the property once and through the field elsewhere, so
    ''' any logic added to the getter would affect only the one place.
    ''' </summary>
    Public Property ActualValue() As String
        Get
            Return Me._actualvalue
        End Get
        Set(ByVal value As String)
            Me._actualvalue = value
        End Set
    End Property
    Public Property TargetValue() As String
        Get
            Return Me._targetvalue
        End Get
        Set(ByVal value As String)
            Me._targetvalue = value
        End Set
    End Property
    ''' <summary>
    ''' Color of the first segment of the colors= list, with 0 meaning the default cxD06959.
    ''' </summary>
    Public Property Bounds1Color() As Integer
        Get
            Return Me._bounds1color
        End Get
        Set(ByVal value As Integer)
            Me._bounds1color = value
        End Set
    End Property
    Public Property Bounds2Color() As Integer
        Get
            Return Me._bounds2color
        End Get
        Set(ByVal value As Integer)
            Me._bounds2color = value
        End Set
    End Property
    Public Property Bounds3Color() As Integer
        Get
            Return Me._bounds3color
        End Get
        Set(ByVal value As Integer)
            Me._bounds3color = value
        End Set
    End Property

    Public Property ChartType1() As String
        Get
            Return Me._charttype1
        End Get
        Set(ByVal value As String)
            Me._charttype1 = value
        End Set
    End Property
    Public Property Bounds1() As String
        Get
            Return Me._bounds1
        End Get
        Set(ByVal value As String)
            Me._bounds1 = value
        End Set
    End Property
    Public Property Bounds2() As String
        Get
            Return Me._bounds2
        End Get
        Set(ByVal value As String)
            Me._bounds2 = value
        End Set
    End Property
    Public Property Bounds3() As String
        Get
            Return Me._bounds3
        End Get
        Set(ByVal value As String)
            Me._bounds3 = value
        End Set
    End Property
    Public Property Bounds4() As String
        Get
            Return Me._bounds4
        End Get
        Set(ByVal value As String)
            Me._bounds4 = value
        End Set
    End Property

    ''' <summary>
    ''' Written as label='...' only when non-empty, while its font group can still appear without
    ''' it.
    ''' </summary>
    Public Property Label1() As String
        Get
            Return Me._label1
        End Get
        Set(ByVal value As String)
            Me._label1 = value
        End Set
    End Property
    Public Property Label1Height() As String
        Get
            Return Me._label1height
        End Get
        Set(ByVal value As String)
            Me._label1height = value
        End Set
    End Property
    Public Property Label1Color() As Integer
        Get
            Return Me._label1color
        End Get
        Set(ByVal value As Integer)
            Me._label1color = value
        End Set
    End Property
    Public Property Label1Font() As String
        Get
            Return Me._label1font
        End Get
        Set(ByVal value As String)
            Me._label1font = value
        End Set
    End Property

    Public Property Footnote1Text() As String
        Get
            Return Me._footnote1text
        End Get
        Set(ByVal value As String)
            Me._footnote1text = value
        End Set
    End Property
    Public Property Footnote1Height() As String
        Get
            Return Me._footnote1height
        End Get
        Set(ByVal value As String)
            Me._footnote1height = value
        End Set
    End Property
    Public Property Footnote1Color() As Integer
        Get
            Return Me._footnote1color
        End Get
        Set(ByVal value As Integer)
            Me._footnote1color = value
        End Set
    End Property
    Public Property Footnote1Font() As String
        Get
            Return Me._footnote1font
        End Get
        Set(ByVal value As String)
            Me._footnote1font = value
        End Set
    End Property

    Public Property BoundsHeight() As String
        Get
            Return Me._boundsheight
        End Get
        Set(ByVal value As String)
            Me._boundsheight = value
        End Set
    End Property
    Public Property BoundsColor() As Integer
        Get
            Return Me._boundscolor
        End Get
        Set(ByVal value As Integer)
            Me._boundscolor = value
        End Set
    End Property
    Public Property BoundsFont() As String
        Get
            Return Me._boundsfont
        End Get
        Set(ByVal value As String)
            Me._boundsfont = value
        End Set
    End Property
    Public Property BoundsFormat() As String
        Get
            Return Me._boundsformat
        End Get
        Set(ByVal value As String)
            Me._boundsformat = value
        End Set
    End Property
    Public Property BoundsFormatWidth() As String
        Get
            Return Me._boundsformatwidth
        End Get
        Set(ByVal value As String)
            Me._boundsformatwidth = value
        End Set
    End Property
    Public Property BoundsFormatDecimal() As String
        Get
            Return Me._boundsformatdecimal
        End Get
        Set(ByVal value As String)
            Me._boundsformatdecimal = value
        End Set
    End Property

    Public Property ActualHeight() As String
        Get
            Return Me._actualheight
        End Get
        Set(ByVal value As String)
            Me._actualheight = value
        End Set
    End Property
    Public Property ActualColor() As Integer
        Get
            Return Me._actualcolor
        End Get
        Set(ByVal value As Integer)
            Me._actualcolor = value
        End Set
    End Property
    Public Property ActualFont() As String
        Get
            Return Me._actualfont
        End Get
        Set(ByVal value As String)
            Me._actualfont = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the whole program as one string from the current field values. Libref and Member name
    ''' the input table as Libref.Member and are inserted unquoted. String fields are written into
    ''' the SAS code as given, apart from the quote doubling in the label and footnote text.
    ''' </summary>
    Public Function GetSasCode(ByVal Libref As String, ByVal Member As String) As String
        Dim sb As New StringBuilder()

        sb.Append(System.Environment.NewLine)
        sb.Append(System.Environment.NewLine)

        ' The actual_1 step reads every row of the table. CALL SYMPUT runs once per row, so the
        ' macro variables end up holding the values from the last row read.
        sb.Append("data actual_1;" & System.Environment.NewLine)
        sb.AppendFormat("set {0}.{1};{2}", Libref, Member, System.Environment.NewLine)
        If _actual_var_1 <> "" Then
            ' Chr(34) supplies the double quotes around the macro variable name. The 'n suffix
            ' makes SAS read the column's value rather than a string.
            sb.Append("call symput(" & Chr(34) & "mac_actual_1" & Chr(34) & ",'" & _actual_var_1 & "'n);" & System.Environment.NewLine)
        End If
        ' A typed actual value, used only when no column is chosen, feeds the bounds step too.
        If _actual_var_1 = "" And _actualvalue <> "" Then
            ' Example: an _actualvalue of 42 writes call symput("mac_actual_1",42); with the
            ' number unquoted.
            sb.Append("call symput(" & Chr(34) & "mac_actual_1" & Chr(34) & "," & _actualvalue & ");" & System.Environment.NewLine)
        End If
        If _target_var_1 <> "" Then
            ' Same pattern as the actual column, but for the target.
            sb.Append("call symput(" & Chr(34) & "mac_target_1" & Chr(34) & ",'" & _target_var_1 & "'n);" & System.Environment.NewLine)
        End If

        ' RUN ends this step before the next one starts, so mac_actual_1 already exists when the
        ' bounds step's &mac_actual_1 references are resolved.
        sb.Append("run;" & System.Environment.NewLine)
        sb.Append(System.Environment.NewLine)

        ' The bounds step reads no data set and runs once. &mac_actual_1 is replaced by its text
        ' before the step compiles, so every comparison below is against a constant.
        sb.Append("data bounds;" & System.Environment.NewLine)
        ' A nonnegative actual fixes b1 at 0, and the first tier whose limit is at least the
        ' actual sets b2, b3 and b4. Example: 42 fails <=1, <=10 and <=25, matches <=50, and gives
        ' bounds 0, 15, 35, 50.
        sb.Append("if &mac_actual_1  >=0 then do;" & System.Environment.NewLine)

        sb.Append("    call symput(" & Chr(34) & "mac_b1" & Chr(34) & ",0);" & System.Environment.NewLine)

        ' Each tier's b4 equals its upper limit, so the actual always lies between 0 and b4. Most
        ' tiers put b2 and b3 at 25% and 75% of the limit, but the 25, 50 and 75 tiers use other
        ' splits.
        sb.Append("  if &mac_actual_1  <=1 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",.25);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",.75);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",1);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=10 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",2.5);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",7.5);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",10);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        ' Example: an actual of 20 passes <=25 after failing <=10, and gives bounds 0, 10, 20, 25.
        sb.Append("  else if &mac_actual_1  <=25 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",10);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",20);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",25);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=50 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",15);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",35);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",50);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=75 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",25);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",50);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",75);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=100 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",25);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",75);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",100);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        ' From here on, each tier is ten times the one before it, with splits at 25% and 75%.
        sb.Append("  else if &mac_actual_1  <=1000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",250);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",750);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",1000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=10000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",2500);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",7500);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",10000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=100000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",25000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",75000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",100000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=1000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",250000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",750000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",1000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if  &mac_actual_1 <=10000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",2500000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",7500000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",10000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=100000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",25000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",75000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",100000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=1000000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",250000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",750000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",1000000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        ' These limits exceed the VB Integer range, which does no harm because they are text in a
        ' SAS string, read as SAS numeric values.
        sb.Append("  else if &mac_actual_1  <=10000000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",2500000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",7500000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",10000000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        sb.Append("  else if &mac_actual_1  <=100000000000 then do;" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",25000000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",75000000000);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",100000000000);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)
        ' Above the last tier, the limit is the next power of ten, split as in the tiers above.
        sb.Append("  else do;" & System.Environment.NewLine)
        ' Example: an actual of 350000000000 gives log10 of about 11.54, ceil 12 and a limit of
        ' 1E12, so b2 = 2.5E11, b3 = 7.5E11 and b4 = 1E12.
        sb.Append("    limit=10**ceil(log10(&mac_actual_1));" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",.25*limit);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",.75*limit);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",limit);" & System.Environment.NewLine)
        sb.Append("  end;" & System.Environment.NewLine)

        sb.Append("end;" & System.Environment.NewLine)
        ' A negative actual gets the mirrored range: from minus the next power of ten up to 0.
        sb.Append("else if &mac_actual_1  <0 then do;" & System.Environment.NewLine)
        ' Example: an actual of -42 gives abs 42, log10 of about 1.62, ceil 2 and a limit of 100,
        ' so the bounds are -100, -75, -25, 0.
        sb.Append("    limit=10**ceil(log10(abs(&mac_actual_1)));" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b1" & Chr(34) & ",-limit);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b2" & Chr(34) & ",-.75*limit);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b3" & Chr(34) & ",-.25*limit);" & System.Environment.NewLine)
        sb.Append("    call symput(" & Chr(34) & "mac_b4" & Chr(34) & ",0);" & System.Environment.NewLine)
        sb.Append("end;" & System.Environment.NewLine)
        sb.Append("run;" & System.Environment.NewLine)
        sb.Append(System.Environment.NewLine)


        ' reset=all clears earlier graphics options before the device and size are set.
        sb.Append("goptions reset=all device=javaimg")
        ' An empty size gives 2.5 in. Otherwise the stored text, such as the default 2.50 in, is
        ' used for both dimensions.
        If _gaugesize = "" Then
            sb.Append(" vsize= 2.5 in hsize= 2.5 in")
        Else
            sb.Append(" vsize= " & _gaugesize & " hsize= " & _gaugesize)
        End If
        sb.Append(";" & System.Environment.NewLine)

        sb.Append(System.Environment.NewLine)


        ' Opens the procedure. An empty mode writes raised, so mode= is never left without a
        ' value.
        sb.Append("proc gkpi mode=")
        If _mode = "" Then
            sb.Append("raised")
        Else
            sb.Append(_mode)
        End If
        sb.Append(";" & System.Environment.NewLine)

        ' All three speedometer variants share the speedometer keyword. Half and quarter are told
        ' apart later by type=.
        If _charttype1 = "" Or _charttype1 = "speedometer full" Or _charttype1 = "speedometer half" Or _charttype1 = "speedometer quarter" Then
            sb.Append(" speedometer")
        Else
            sb.Append(" " & _charttype1)
        End If

        ' A chosen column is referenced through the macro variable set in the first DATA step. As
        ' with target=, only one actual= is written, and a typed value is used only without a column.
        If _actual_var_1 <> "" Then
            ' The reference resolves to the last row's value stored by the actual_1 step.
            sb.Append(" actual=&mac_actual_1")
        End If
        If _actual_var_1 = "" And ActualValue <> "" Then
            sb.Append(" actual=" & ActualValue)
        End If

        ' Each of the four bounds comes from the matching Bounds field when that field is
        ' non-empty, and from the derived macro variable otherwise. Example: setting only Bounds4
        ' to 200 gives bounds=(&mac_b1 &mac_b2 &mac_b3 200).
        sb.Append(" bounds=(")

        If _bounds1 = "" Then
            sb.Append("&mac_b1")
        Else
            sb.Append(_bounds1)
        End If
        If _bounds2 = "" Then
            sb.Append(" &mac_b2")
        Else
            sb.Append(" " & _bounds2)
        End If
        If _bounds3 = "" Then
            sb.Append(" &mac_b3")
        Else
            sb.Append(" " & _bounds3)
        End If
        If _bounds4 = "" Then
            ' Both branches of the fourth bound close the parenthesis, so the list is closed
            ' whichever source is used.
            sb.Append(" &mac_b4)")
        Else
            sb.Append(" " & _bounds4 & ")")
        End If
        ' The slash separates the statement's required parts from its options, and every option
        ' below is written after it.
        sb.Append(" / ")

        If _target_var_1 <> "" Then
            sb.Append(System.Environment.NewLine)
            ' Options start on new lines, and SAS treats these line breaks as ordinary spaces.
            sb.Append(" target=&mac_target_1")
        End If
        If _target_var_1 = "" And _targetvalue <> "" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" target=" & _targetvalue)
        End If

        ' Label text is placed between single quotes, with each quote in it doubled.
        If _label1 <> "" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" label='" & _label1.Replace("'", "''") & "'")
        End If

        ' The lfont group is written when any of font, height or color is set, and holds only the
        ' parts that are set. It follows the label on the same line and appears even when there is
        ' no label.
        If _label1font <> "" Or _label1color <> 0 Or _label1height <> "" Then
            sb.Append(" lfont=(")
            If _label1font <> "" Then
                sb.Append("f= '" & _label1font & "'")
            End If
            If _label1height <> "" Then
                sb.Append(" h= " & _label1height)
            End If
            If _label1color <> 0 Then
                ' Only the red, green and blue bytes are used, and alpha is dropped. Example:
                ' &HFF336699 gives cx336699, each byte written as two lowercase hex digits.
                Dim c As Color = Color.FromArgb(_label1color)
                sb.Append(" c= " & String.Format("cx{0}{1}{2}", c.R.ToString("x2"), c.G.ToString("x2"), c.B.ToString("x2")))
            End If
            sb.Append(")")
        End If
        sb.Append(System.Environment.NewLine)
        ' colors= always lists three colors, matching the three spans between the four bounds. A
        ' zero field keeps the built-in default for that position.
        sb.Append(" colors=(")
        If _bounds1color = 0 Then
            sb.Append("cxD06959 ")
        Else
            Dim c1 As Color = Color.FromArgb(_bounds1color)
            sb.Append(" " & String.Format("cx{0}{1}{2}", c1.R.ToString("x2"), c1.G.ToString("x2"), c1.B.ToString("x2")))
        End If
        If _bounds2color = 0 Then
            sb.Append(" cxF1DC63 ")
        Else
            Dim c2 As Color = Color.FromArgb(_bounds2color)
            sb.Append(" " & String.Format("cx{0}{1}{2}", c2.R.ToString("x2"), c2.G.ToString("x2"), c2.B.ToString("x2")))
        End If
        If _bounds3color = 0 Then
            sb.Append(" cx84AF5B ")
        Else
            Dim c3 As Color = Color.FromArgb(_bounds3color)
            sb.Append(" " & String.Format("cx{0}{1}{2}", c3.R.ToString("x2"), c3.G.ToString("x2"), c3.B.ToString("x2")))
        End If
        sb.Append(")")

        ' Only half and quarter write type=. The full speedometer writes none.
        If _charttype1 = "speedometer half" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" type= half")
        End If
        If _charttype1 = "speedometer quarter" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" type= quarter")
        End If

        ' Follows the same rules as lfont, but the group starts on its own line.
        If _boundsfont <> "" Or _boundscolor <> 0 Or _boundsheight <> "" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" bfont=(")
            If _boundsfont <> "" Then
                sb.Append("f= '" & _boundsfont & "'")
            End If
            If _boundsheight <> "" Then
                sb.Append(" h= " & _boundsheight)
            End If
            If _boundscolor <> 0 Then
                Dim c As Color = Color.FromArgb(_boundscolor)
                sb.Append(" c= " & String.Format("cx{0}{1}{2}", c.R.ToString("x2"), c.G.ToString("x2"), c.B.ToString("x2")))
            End If
            sb.Append(")")
        End If

        ' Follows the same pattern for the actual value's font group.
        If _actualfont <> "" Or _actualcolor <> 0 Or _actualheight <> "" Then
            sb.Append(System.Environment.NewLine)
            sb.Append(" afont=(")
            If _actualfont <> "" Then
                sb.Append("f= '" & _actualfont & "'")
            End If
            If _actualheight <> "" Then
                sb.Append(" h= " & _actualheight)
            End If
            If _actualcolor <> 0 Then
                Dim c As Color = Color.FromArgb(_actualcolor)
                sb.Append(" c= " & String.Format("cx{0}{1}{2}", c.R.ToString("x2"), c.G.ToString("x2"), c.B.ToString("x2")))
            End If
            sb.Append(")")
        End If


        ' An empty format name writes no format= at all, even when a width or decimal count is
        ' set.
        If _boundsformat <> "" Then
            sb.Append(System.Environment.NewLine)
            ' W writes a bare width.decimals format. Example: width 10 and decimals 2 give format=
            ' '10.2', and both empty give '8.0'.
            If _boundsformat = "W" Then
                sb.Append(" format= '")

                If _boundsformatwidth = "" Then
                    sb.Append("8.")
                End If
                If _boundsformatwidth <> "" Then
                    sb.Append(_boundsformatwidth & ".")
                End If

                If _boundsformatdecimal = "" Then
                    sb.Append("0")
                End If
                If _boundsformatdecimal <> "" Then
                    sb.Append(_boundsformatdecimal)
                End If

                sb.Append("'")
            End If
            ' Any other name is placed before the same width.decimals text. Example: COMMA with an
            ' empty width and decimal count gives format= 'COMMA8.0'.
            If _boundsformat <> "W" Then
                sb.Append(" format= '" & _boundsformat)

                If _boundsformatwidth = "" Then
                    sb.Append("8.")
                End If
                If _boundsformatwidth <> "" Then
                    sb.Append(_boundsformatwidth & ".")
                End If

                If _boundsformatdecimal = "" Then
                    sb.Append("0")
                End If
                If _boundsformatdecimal <> "" Then
                    sb.Append(_boundsformatdecimal)
                End If

                sb.Append("'")
            End If

        End If

        ' This semicolon ends the chart statement. The footnote below is a separate statement
        ' within the same PROC GKPI step.
        sb.Append(";" & System.Environment.NewLine)


        ' The footnote is written only when it has text. Styling options come first, then the
        ' quoted text, and the statement carries its own semicolon.
        If _footnote1text <> "" Then
            sb.Append(" footnote1 ")

            ' The outer check only wraps the three inner ones, and each part is still written only
            ' when it is set.
            If _footnote1font <> "" Or _footnote1color <> 0 Or _footnote1height <> "" Then

                If _footnote1font <> "" Then
                    sb.Append("f= '" & _footnote1font & "'")
                End If
                If _footnote1height <> "" Then
                    sb.Append(" h= " & _footnote1height)
                End If
                If _footnote1color <> 0 Then
                    Dim c As Color = Color.FromArgb(_footnote1color)
                    sb.Append(" c= " & String.Format("cx{0}{1}{2}", c.R.ToString("x2"), c.G.ToString("x2"), c.B.ToString("x2")))
                End If

            End If
            ' Footnote text is placed between single quotes, with each quote in it doubled.
            sb.Append(" '" & _footnote1text.Replace("'", "''") & "';")
            sb.Append(System.Environment.NewLine)
        End If
        ' RUN executes the procedure and QUIT ends it. Both are appended whatever the settings.
        sb.Append("RUN;" & System.Environment.NewLine)
        sb.Append("QUIT;" & System.Environment.NewLine)
        sb.Append(System.Environment.NewLine)
        ' Returns the finished program without changing the object, so calling again with the same
        ' settings and arguments gives the same text.
        Return sb.ToString

    End Function

End Class
