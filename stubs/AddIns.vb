' Stand-in for the host application's add-in API (SAS.Shared.AddIns): only the types and
' members that the task calls, plus the consumer that holds the active data set.
Namespace SAS.Shared.AddIns

    Public Enum InputResourceType
        Data
    End Enum

    Public Enum ShowResult
        RunNow
        Canceled
    End Enum

    <AttributeUsage(AttributeTargets.Class)> _
    Public Class ClassIdAttribute
        Inherits Attribute
        Public ReadOnly ClassId As String
        Public Sub New(ByVal classId As String)
            Me.ClassId = classId
        End Sub
    End Class

    ''' <summary>Names the embedded resource that holds the task's icon.</summary>
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class IconLocationAttribute
        Inherits Attribute
        Public ReadOnly Location As String
        Public Sub New(ByVal location As String)
            Me.Location = location
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)> _
    Public Class InputRequiredAttribute
        Inherits Attribute
        Public ReadOnly InputType As InputResourceType
        Public Sub New(ByVal inputType As InputResourceType)
            Me.InputType = inputType
        End Sub
    End Class

    ''' <summary>A data set as LIB.MEMBER with its column names.</summary>
    Public Class ActiveData
        Public ReadOnly Library As String
        Public ReadOnly Member As String
        Public ReadOnly Columns As String()
        Public Sub New(ByVal library As String, ByVal member As String, ByVal columns As String())
            Me.Library = library
            Me.Member = member
            Me.Columns = columns
        End Sub
    End Class

    Public Interface ISASTaskConsumer
        ReadOnly Property ActiveData() As ActiveData
    End Interface

    ''' <summary>What the host hands a task: the data set it runs on.</summary>
    Public Class TaskConsumer
        Implements ISASTaskConsumer
        Private ReadOnly _data As ActiveData
        Public Sub New(ByVal data As ActiveData)
            _data = data
        End Sub
        Public ReadOnly Property ActiveData() As ActiveData Implements ISASTaskConsumer.ActiveData
            Get
                Return _data
            End Get
        End Property
    End Class
End Namespace
