' Stand-in for the host application: loads a task assembly, hands the task a data set, shows
' it, and on RunNow prints the program that the host would submit to the SAS server.
Imports SAS.Shared.AddIns
Imports SAS.Tasks.Toolkit

Module Host

    <STAThread()> _
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Host <task assembly> <state file> <LIB.MEMBER> [column ...]")
            Return 2
        End If
        Dim asm As [Assembly] = [Assembly].LoadFrom(args(0))
        Dim taskType As Type = asm.GetExportedTypes().First(Function(t) t.IsSubclassOf(GetType(SasTask)) AndAlso t.IsDefined(GetType(ClassIdAttribute), False))
        Dim task As SasTask = CType(Activator.CreateInstance(taskType), SasTask)
        Console.WriteLine("Task:        " & task.TaskName)
        Console.WriteLine("Category:    " & task.TaskCategory)
        Console.WriteLine("Description: " & task.TaskDescription)
        Console.WriteLine("Procedures:  " & task.ProcsUsed)
        Console.WriteLine("Products:    " & task.ProductsRequired)
        Dim iconAt = CType(Attribute.GetCustomAttribute(taskType, GetType(IconLocationAttribute)), IconLocationAttribute)
        If iconAt IsNot Nothing Then
            Using s As Stream = asm.GetManifestResourceStream(iconAt.Location), icon As New System.Drawing.Icon(s)
                Console.WriteLine("Icon:        " & iconAt.Location & " " & icon.Width & "x" & icon.Height)
            End Using
        End If

        Dim input = CType(Attribute.GetCustomAttribute(taskType, GetType(InputRequiredAttribute)), InputRequiredAttribute)
        If input IsNot Nothing AndAlso input.InputType = InputResourceType.Data AndAlso args.Length < 3 Then
            Console.WriteLine("This task needs a data set: give it as LIB.MEMBER.")
            Return 1
        End If
        If args.Length >= 3 Then
            Dim parts As String() = args(2).Split("."c)
            task.Consumer = New TaskConsumer(New ActiveData(parts(0), parts(1), args.Skip(3).ToArray()))
        End If

        Dim stateFile As String = args(1)
        If File.Exists(stateFile) Then task.RestoreStateFromXml(File.ReadAllText(stateFile))
        If task.Show(Nothing) = ShowResult.RunNow Then
            Console.WriteLine(task.GetSasCode())
            File.WriteAllText(stateFile, task.GetXmlState())
        Else
            Console.WriteLine("Canceled: " & stateFile & " left as it was.")
        End If
        Return 0
    End Function
End Module
