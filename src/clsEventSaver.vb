' Persists a list of clsEvent objects and their tasks to Events.xml under clsCommon.DataPath, and
' reads them back. SaveEvents rebuilds the whole document from the given list: BuildEventNode
' makes one Event element per event, and BuildTaskNode makes one Task element per task. LoadEvents
' reverses this through PopulateEvent and PopulateTasks, which must read the same element names
' the builders write. Every method catches its own exceptions, reports them through
' clsError.ShowError and returns whatever it had built so far, so callers get partial results
' instead of exceptions.
Imports System.Xml

Public Class clsEventSaver

    Public Shared Sub SaveEvents(ByVal Events As List(Of clsEvent))
        Try
            Dim path As String = clsCommon.DataPath
            ' DataPath is joined by plain concatenation, so it must already end with a directory
            ' separator for the file to land inside that directory.
            Dim file As String = path + "Events.xml"
            If Not IO.Directory.Exists(path) Then
                IO.Directory.CreateDirectory(path)
            End If
            Dim doc As New XmlDocument
            Dim xmlDec As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
            Dim root As XmlElement = doc.DocumentElement
            ' The document is still empty here, so root is Nothing and InsertBefore appends the
            ' declaration, making it the first node ahead of the Events root.
            doc.InsertBefore(xmlDec, root)
            Dim xmlEvents As XmlNode = doc.CreateNode(XmlNodeType.Element, "Events", String.Empty)
            doc.AppendChild(xmlEvents)
            For Each evnt As clsEvent In Events
                Dim xmlEvent As XmlNode = BuildEventNode(evnt, doc)
                xmlEvents.AppendChild(xmlEvent)
            Next
            doc.AppendChild(xmlEvents)
            ' Overwrites any existing file, so the saved list replaces every previously stored
            ' event rather than merging with them.
            doc.Save(file)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The node is returned even when a step throws, so after a reported error the caller still
    ''' appends an Event element that may lack later children such as Tasks.
    ''' </summary>
    Private Shared Function BuildEventNode(ByVal [Event] As clsEvent, ByVal doc As XmlDocument) As XmlNode
        Dim xmlEvent As XmlElement = Nothing
        Try
            xmlEvent = doc.CreateNode(XmlNodeType.Element, "Event", String.Empty)

            Dim xmlenabled As XmlNode = doc.CreateNode(XmlNodeType.Element, "Enabled", String.Empty)
            xmlenabled.InnerText = [Event].Enabled.ToString
            xmlEvent.AppendChild(xmlenabled)

            Dim xmlRepeatType As XmlNode = doc.CreateNode(XmlNodeType.Element, "RepeatType", String.Empty)
            ' The enum is stored as its integer value, which PopulateEvent turns back with CInt;
            ' renumbering the enum would change the meaning of saved files.
            xmlRepeatType.InnerText = CType([Event].RepeatType, Integer).ToString
            xmlEvent.AppendChild(xmlRepeatType)

            Dim xmlRepeatOccurence As XmlNode = doc.CreateNode(XmlNodeType.Element, "RepeatOccurence", String.Empty)
            xmlRepeatOccurence.InnerText = [Event].RepeatOccurence.ToString
            xmlEvent.AppendChild(xmlRepeatOccurence)

            Dim xmlEventTime As XmlNode = doc.CreateNode(XmlNodeType.Element, "EventTime", String.Empty)
            ' Only the short time form is kept; clsScheduler compares just the hour and minute,
            ' and PopulateEvent reads the text back with CDate.
            xmlEventTime.InnerText = [Event].EventTime.ToShortTimeString
            xmlEvent.AppendChild(xmlEventTime)

            Dim xmlNextEventDate As XmlNode = doc.CreateNode(XmlNodeType.Element, "NextEventDate", String.Empty)
            ' Written in the current culture's short date format, and read back by CDate, which
            ' also uses the current culture.
            xmlNextEventDate.InnerText = [Event].NextEventDate.ToShortDateString
            xmlEvent.AppendChild(xmlNextEventDate)

            Dim xmlName As XmlNode = doc.CreateNode(XmlNodeType.Element, "EventName", String.Empty)
            xmlName.InnerText = [Event].EventName
            xmlEvent.AppendChild(xmlName)

            Dim xmlID As XmlNode = doc.CreateNode(XmlNodeType.Element, "ID", String.Empty)
            xmlID.InnerText = [Event].ID.ToString
            xmlEvent.AppendChild(xmlID)

            Dim xmlTasks As XmlNode = doc.CreateNode(XmlNodeType.Element, "Tasks", String.Empty)
            ' Tasks whose TaskType is not a defined member of eTaskType are left out of the file,
            ' so a task holding a type cast from an integer with no matching member is dropped
            ' without any error.
            Dim taskTypes As clsCommon.eTaskType() = [Enum].GetValues(GetType(clsCommon.eTaskType))
            For Each eTask As clsTask In [Event].Tasks
                If taskTypes.Contains(eTask.TaskType) Then
                    Dim xmlTask As XmlNode = BuildTaskNode(eTask, doc)
                    xmlTasks.AppendChild(xmlTask)
                End If
            Next
            xmlEvent.AppendChild(xmlTasks)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return xmlEvent
    End Function

    Private Shared Function BuildTaskNode(ByVal Task As clsTask, ByVal doc As XmlDocument) As XmlNode
        Dim xmlTask As XmlElement = Nothing
        Try
            xmlTask = doc.CreateNode(XmlNodeType.Element, "Task", String.Empty)
            Dim xmlTaskType As XmlElement = doc.CreateNode(XmlNodeType.Element, "TaskType", String.Empty)
            xmlTaskType.InnerText = CType(Task.TaskType, Integer).ToString
            xmlTask.AppendChild(xmlTaskType)
            Dim xmlTaskData As XmlElement = doc.CreateNode(XmlNodeType.Element, "TaskData", String.Empty)
            xmlTaskData.InnerText = Task.TaskData
            xmlTask.AppendChild(xmlTaskData)
            Dim xmlTaskDesc As XmlElement = doc.CreateNode(XmlNodeType.Element, "TaskDesc", String.Empty)
            xmlTaskDesc.InnerText = Task.TaskDescription
            xmlTask.AppendChild(xmlTaskDesc)
            Dim xmlTaskID As XmlElement = doc.CreateNode(XmlNodeType.Element, "TaskID", String.Empty)
            xmlTaskID.InnerText = Task.ID.ToString
            xmlTask.AppendChild(xmlTaskID)
            ' BackupOptions is written only for Backup tasks, which is why PopulateTasks treats
            ' that element as optional.
            If Task.TaskType = clsCommon.eTaskType.Backup Then
                Dim xmlBackupOptions As XmlNode = doc.CreateNode(XmlNodeType.Element, "BackupOptions", String.Empty)
                xmlBackupOptions.InnerText = Task.BackupOptions
                xmlTask.AppendChild(xmlBackupOptions)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return xmlTask
    End Function

    ''' <summary>
    ''' Returns an empty list when the file does not exist, and the events read so far if loading
    ''' fails partway.
    ''' </summary>
    Public Shared Function LoadEvents() As List(Of clsEvent)
        Dim ret As New List(Of clsEvent)
        Try
            Dim file As String = clsCommon.DataPath + "Events.xml"
            If IO.File.Exists(file) Then
                Dim doc As New XmlDocument
                doc.Load(file)
                ' The path matches the layout SaveEvents writes: an Events root whose direct
                ' children are Event elements.
                Dim xmlEvents As XmlNodeList = doc.SelectNodes("Events/Event")
                For Each xmlEvent As XmlNode In xmlEvents
                    Dim evnt As clsEvent = PopulateEvent(xmlEvent)
                    ret.Add(evnt)
                Next
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' A missing element makes SelectSingleNode return Nothing and the InnerText access throw; the
    ''' error is reported and the event comes back with only the fields set before that point and
    ''' without loaded tasks.
    ''' </summary>
    Private Shared Function PopulateEvent(ByVal EventNode As XmlNode) As clsEvent
        Dim evnt As New clsEvent
        Try
            With evnt
                .Enabled = CBool(EventNode.SelectSingleNode("Enabled").InnerText)
                .RepeatType = CInt(EventNode.SelectSingleNode("RepeatType").InnerText)
                .RepeatOccurence = CInt(EventNode.SelectSingleNode("RepeatOccurence").InnerText)
                .EventTime = CDate(EventNode.SelectSingleNode("EventTime").InnerText)
                .NextEventDate = CDate(EventNode.SelectSingleNode("NextEventDate").InnerText)
                .EventName = EventNode.SelectSingleNode("EventName").InnerText
                ' TryParse does not throw on a malformed ID; the parsed value is written back into
                ' the event's ID.
                Guid.TryParse(EventNode.SelectSingleNode("ID").InnerText, .ID)
            End With
            Dim TasksNode As XmlNode = EventNode.SelectSingleNode("Tasks")
            ' If the Tasks element is missing, PopulateTasks receives Nothing; its own handler
            ' reports the failure and returns an empty list.
            evnt.Tasks = PopulateTasks(TasksNode)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return evnt
    End Function

    Private Shared Function PopulateTasks(ByVal TasksNode As XmlNode) As List(Of clsTask)
        Dim ret As New List(Of clsTask)
        Try
            Dim xmlTasks As XmlNodeList = TasksNode.SelectNodes("Task")
            For Each xmlTask As XmlNode In xmlTasks
                Dim task As New clsTask
                With task
                    .TaskType = CInt(xmlTask.SelectSingleNode("TaskType").InnerText)
                    .TaskData = xmlTask.SelectSingleNode("TaskData").InnerText
                    .TaskDescription = xmlTask.SelectSingleNode("TaskDesc").InnerText
                    Guid.TryParse(xmlTask.SelectSingleNode("TaskID").InnerText, .ID)
                    If .TaskType = clsCommon.eTaskType.Backup Then
                        Dim xmlBackupOptions As XmlElement = xmlTask.SelectSingleNode("BackupOptions")
                        If xmlBackupOptions IsNot Nothing Then
                            .BackupOptions = xmlBackupOptions.InnerText
                        End If
                    End If
                End With
                ' A task element that fails to parse leaves the loop through the Catch, so that
                ' task and the remaining tasks of this event are not loaded.
                ret.Add(task)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

End Class
