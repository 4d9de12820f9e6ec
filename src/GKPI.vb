' Wraps a settings object in a SAS add-in task: the dialog edits it, code generation reads it
' together with the active data's library and member, and XML serialization saves and restores it.
' Settings only change through a confirmed dialog or a state restore.
Imports System.IO
Imports System.Xml.Serialization

Imports SAS.Shared.AddIns
Imports SAS.Tasks.Toolkit

<ClassId("35508b67-85e6-478b-a062-cb2562cf94e0"), _
IconLocation("SAS.Tasks.Examples.GKPI.task.ico"), _
InputRequired(SAS.Shared.AddIns.InputResourceType.Data) > _
Public Class GKPI
    Inherits SasTask

    Dim _settings As GKPISettings

    Sub New()
        MyBase.New()
        ' Settings are created before anything else so that GetSasCode and GetXmlState have a
        ' value even if Show never runs.
        _settings = New GKPISettings()
        InitializeComponent()
    End Sub

    Sub InitializeComponent()
        Me.ProcsUsed = "GKPI"
        Me.ProductsRequired = "GRAPH"
        Me.TaskCategory = "SAS Custom Examples"
        Me.TaskDescription = "Creates a KPI chart"
        Me.TaskName = "KPI - custom add-in"
    End Sub

    Public Overrides Function Show(ByVal Owner As System.Windows.Forms.IWin32Window) As SAS.Shared.AddIns.ShowResult
        Dim f As New GKPIForm()
        f.Consumer = Me.Consumer
        f.TaskModel = _settings
        Dim result = f.ShowDialog(Owner)
        If System.Windows.Forms.DialogResult.OK = result Then
            ' Only an OK result takes the dialog's model back. On cancel the field is not
            ' reassigned.
            Me._settings = f.TaskModel
            Return SAS.Shared.AddIns.ShowResult.RunNow
        Else
            Return SAS.Shared.AddIns.ShowResult.Canceled
        End If
    End Function

    Public Overrides Function GetSasCode() As String
        ' Needs an active data source on Consumer, whose library and member names are passed in to
        ' build the code.
        Return _settings.GetSasCode(Me.Consumer.ActiveData.Library, Me.Consumer.ActiveData.Member)
    End Function

    Public Overrides Function GetXmlState() As String
        Using s As New StringWriter()
            Dim serializer As New XmlSerializer(GetType(GKPISettings))
            serializer.Serialize(s, _settings)
            Return s.ToString
        End Using
    End Function

    Public Overrides Sub RestoreStateFromXml(ByVal xmlState As String)
        Using s As New StringReader(xmlState)
            Dim serializer As New XmlSerializer(GetType(GKPISettings))
            ' Reads the XML that GetXmlState writes and replaces the current settings with the
            ' result.
            _settings = CType(serializer.Deserialize(s), GKPISettings)
        End Using
    End Sub
End Class
