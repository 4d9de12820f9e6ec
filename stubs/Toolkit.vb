' Stand-in for the host's task toolkit (SAS.Tasks.Toolkit): the base class that a custom task
' inherits, with only the members that the task sets or overrides.
Imports SAS.Shared.AddIns

Namespace SAS.Tasks.Toolkit

    Public MustInherit Class SasTask
        Public Property ProcsUsed As String
        Public Property ProductsRequired As String
        Public Property TaskCategory As String
        Public Property TaskDescription As String
        Public Property TaskName As String
        Public Property Consumer As ISASTaskConsumer

        Public MustOverride Function Show(ByVal Owner As System.Windows.Forms.IWin32Window) As ShowResult
        Public MustOverride Function GetSasCode() As String
        Public MustOverride Function GetXmlState() As String
        Public MustOverride Sub RestoreStateFromXml(ByVal xmlState As String)
    End Class
End Namespace
