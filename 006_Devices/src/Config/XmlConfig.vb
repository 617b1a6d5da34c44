' Saves the device object tree and a few migrated settings as XML, and loads them back. Saving
' builds a document with a WholeHouseAudioControl root and writes every descendant of RootObj
' under it, breadth-first. The file goes to the all-users application data folder, or to the
' folder named by the ApplicationDataPath app setting. Loading tries Config.xml first and
' LastKnownGoodConfig.xml second, and it reads any Settings element into
' glbMigratedConfigSettings. It rebuilds objects under RootObj and creates every object before it
' initializes any. After a load that adds children, the file that worked is copied over the other
' one.
Option Explicit On
Option Strict On

Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports ApplicationGlobals
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Devices.Register
Imports FENDAVAN.Support

Namespace Config
''' <summary>
''' Handle Xml Configuration
''' </summary>
Public Module XmlConfig

    ''' <summary>
    ''' Save the XML Configuration to file
    ''' </summary>
    ''' 
    Public Sub SaveXMLConfigurationToFile()
        ' Any failure is logged here and not passed on, including one rethrown by
        ' SaveObjectsAsXML. In that case the file is not written and glbSetupChanged keeps its
        ' value.
        Try
            ' Save the document to a file
            Dim FileName As String

            ' Create an XMLDoc to hold the Config
            Dim doc As New XmlDocument()

            Dim node As XmlNode
            Dim EmptyConfig As String = "<WholeHouseAudioControl></WholeHouseAudioControl>"

            doc.Load(New StringReader(EmptyConfig))
            node = doc.DocumentElement

            'save the full object config tree into doc
            SaveAsXML(doc, node)

            ' The ApplicationDataPath app setting, when present, replaces this default path.
            ' LoadXMLConfigurationFromFile builds its paths the same way, so saving and loading
            ' use the same folder.
            FileName = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Config.xml"

            If ConfigurationManager.AppSettings("ApplicationDataPath") Is Nothing = False Then
                FileName = ConfigurationManager.AppSettings("ApplicationDataPath") & "\config.xml"
            End If

            doc.Save(FileName)

            ' reset Setup Changed Flag
            glbSetupChanged = False

        Catch ex As Exception
            glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Failed to save 'config.xml': " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Save all objects on system into Xml
    ''' </summary>
    ''' 
    Public Sub SaveAsXML(doc As XmlDocument, node As XmlNode)

        ' Passing False leaves RootObj itself out of the file, so only its descendants are
        ' written. This matches the load side, which hangs the top elements back under RootObj.
        SaveObjectsAsXML(doc, node, RootObj, False)

    End Sub

    ''' <summary>
    '''     Load XML Configuration from file
    ''' </summary>
    ''' 
    Public Sub LoadXMLConfigurationFromFile()
        ' Index 0 is the working config and index 1 the backup. The loop tries them in that order
        ' and stops at the first one that yields objects.
        Dim ConfigFiles() As String = New String() {My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Config.xml",
                                    My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\LastKnownGoodConfig.xml"}

        Dim doc As New XmlDocument
        ' Loading resolves no external resources, such as DTDs, named in the file.
        doc.XmlResolver = Nothing

        If ConfigurationManager.AppSettings("ApplicationDataPath") Is Nothing = False Then
            ConfigFiles(0) = ConfigurationManager.AppSettings("ApplicationDataPath") & "\config.xml"
            ConfigFiles(1) = ConfigurationManager.AppSettings("ApplicationDataPath") & "\LastKnownGoodConfig.xml"
        End If

        For Each ConfigFile As String In ConfigFiles
            ' The flag is reset for each file, so it reflects only the current attempt. If both
            ' files fail, it is left True.
            glbAppSetupRequired = False

            Try
                ' Open the Config file
                doc.Load(ConfigFile)

                If doc.DocumentElement Is Nothing Then
                    glbAppSetupRequired = True
                Else
                    Dim node As XmlNode

                    ' Child elements are read in document order. A Settings element is applied
                    ' only if it comes before the object element that ends the load.
                    For Each node In doc.DocumentElement.ChildNodes
                        Dim NodeName As String = node.LocalName

                        If NodeName = "Settings" Then
                            LoadConfigFromXML(node)
                        Else
                            ' The root gets a new GUID on every run, so the saved tree is hung
                            ' under the root whatever root GUID its top ParentID names.
                            LoadObjectsFromXML(node, RootObj)

                            ' An object element that adds nothing to RootObj marks setup as
                            ' required. The loop then moves on to the next child element, and
                            ' after that to the next file.
                            If RootObj.HasChildren = False Then
                                glbAppSetupRequired = True
                            Else
                                ' If Config.xml loaded, it is copied to LastKnownGoodConfig.xml.
                                ' If only the backup loaded, it is copied back over Config.xml.
                                If ConfigFile.CompareTo(ConfigFiles(0)) = 0 Then
                                    SaveAsLastKnownGoodConfig(ConfigFile, ConfigFiles(1))
                                Else
                                    SaveAsLastKnownGoodConfig(ConfigFile, ConfigFiles(0))
                                End If

                                CurrentMatrix.Matrix = MatrixInfo.GetMatrix

                                glbAppSetupRequired = False

                                Exit Sub
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                ' A missing file, a parse error or a bad value in Settings all end up here, and
                ' then the next file in the list is tried.
                glbAppSetupRequired = True
                glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Failed to load/parse: " & ConfigFile & " Error: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Save the current configuration file as the last know good config
    ''' </summary>
    ''' <param name="OriginalPath">the path of the original config file to save</param>
    ''' <param name="BackupPath">the path of the last know good config to save to</param>
    Private Sub SaveAsLastKnownGoodConfig(OriginalPath As String, BackupPath As String)
        Try
            ' The third argument overwrites an existing backup. A failed copy is only logged, and
            ' the load still counts as successful.
            File.Copy(OriginalPath, BackupPath, True)
        Catch ex As Exception
            glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Failed to save Last Known Good 'config.xml': " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
        End Try
    End Sub

    Private Sub LoadConfigFromXML(node As XmlNode)
        ' A new settings object replaces any earlier one, so an element that is absent leaves the
        ' new object's initial value in place.
        glbMigratedConfigSettings = New MigratedConfigSettings

        With glbMigratedConfigSettings
            For Each subnode As XmlNode In node.ChildNodes
                ' Unknown element names are ignored. Text that CBool or CInt cannot convert
                ' throws, and the caller's Catch treats that as a failed file.
                Select Case subnode.LocalName
                    Case "EnableLanraLorSync"
                        .SyncEnable = CBool(subnode.InnerText)
                    Case "LanraLorSyncFolder"
                        .SyncFolder = subnode.InnerText
                    Case "LanraLorSyncAggregate"
                        .SyncAggregate = CBool(subnode.InnerText)
                    Case "ShoutCastMinBitRate"
                        .SHOUTcastMinBitRate = CInt(subnode.InnerText)
                    Case "ShoutCastMinListenerCount"
                        .SHOUTcastMinListenerCount = CInt(subnode.InnerText)
                    Case "ShoutCastSortByPopular"
                        .SHOUTcastSortByPopularity = CBool(subnode.InnerText)
                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds an object tree breadth-first from node. Each element needs ID and ParentID
    ''' attributes, and its local name, with underscores turned into spaces, picks the type to
    ''' create. A child element whose first child is text is a property value and goes to
    ''' LoadFromXml; any other child element is a nested object and is queued. Init runs only after
    ''' every object exists, in creation order, so each parent initializes before its children.
    ''' </summary>
    Public Sub LoadObjectsFromXML(node As XmlNode, ParentObj As BaseObject)

        Dim ObjectQueue As New Queue
        Dim initQueue As New Queue
        Dim AfterConfigStack As New Stack

        Try
            If node Is Nothing = False Then
                Dim AttributeCurrent As XmlAttribute = Nothing
                Dim ChildNode As XmlNode
                Dim InitialParentGuid As New Guid

                ObjectQueue.Enqueue(node)

                Do While ObjectQueue.Count <> 0
                    Dim CurrentNode As XmlNode = DirectCast(ObjectQueue.Dequeue(), XmlNode)
                    Dim HasID As Boolean = False
                    Dim HasParentID As Boolean = False
                    Dim newGUID As New Guid
                    Dim newParentGuid As New Guid
                    Dim Obj As BaseObject

                    ' Get Parent ID
                    For Each AttributeCurrent In CurrentNode.Attributes
                        Select Case AttributeCurrent.Name.ToUpper
                            Case "PARENTID"

                                ' A ParentID or ID that is not a valid GUID string throws here.
                                ' The outer Catch then disposes everything created so far.
                                newParentGuid = New Guid(AttributeCurrent.Value)

                                HasParentID = True

                            Case "ID"

                                newGUID = New Guid(AttributeCurrent.Value)

                                HasID = True

                        End Select

                    Next

                    If ParentObj Is Nothing = False Then
                        If CurrentNode Is node Then InitialParentGuid = New Guid(newParentGuid.ToString) 'HACK CreateDefault ensures uniqueness of name, but then we are compaing intials to new values. so set them the same.
                        ' Only ParentIDs equal to the top element's ParentID are remapped. For
                        ' example, with a saved root GUID R, the top element's ParentID R becomes
                        ' ParentObj.GUID, while a child whose ParentID is the top element's ID
                        ' keeps it.
                        If newParentGuid.CompareTo(InitialParentGuid) = 0 Then newParentGuid = ParentObj.GUID
                    End If

                    If HasID AndAlso HasParentID Then

                        ' If the type cannot be created, the element and all its nested objects
                        ' are skipped without an error.
                        Obj = Register.CreateObjectByType(CurrentNode.LocalName.Replace("_", " "), newGUID, newParentGuid)

                        If Obj Is Nothing = False Then
                            AfterConfigStack.Push(Obj)

                            initQueue.Enqueue(Obj)

                            ' Add any and all children
                            For Each ChildNode In CurrentNode.ChildNodes
                                If ChildNode.NodeType = XmlNodeType.Element Then
                                    If ChildNode.HasChildNodes Then
                                        ' If the first child is text then assume it is a string
                                        If ChildNode.FirstChild.NodeType = XmlNodeType.Text Then
                                            Obj.LoadFromXml(ChildNode)
                                        Else
                                            ObjectQueue.Enqueue(ChildNode)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Else
                        Throw New ArgumentException("No Parent ID or ID Attribute in XMLElement")
                    End If
                Loop

                Do While initQueue.Count <> 0

                    Try
                        ' The cast requires a BaseDevice, so any other object throws here. That is
                        ' logged like an Init failure, and the remaining objects still get Init.
                        DirectCast(initQueue.Dequeue(), Devices.BaseObjects.BaseDevice).Init()
                    Catch ex As Exception
                        glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
                    End Try

                Loop
            End If
        Catch ex As Exception
            glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)

            ' Objects are disposed in reverse order of creation, so children go before their
            ' parents.
            Do While AfterConfigStack.Count > 0
                DirectCast(AfterConfigStack.Pop(), BaseObject).Dispose()
            Loop
        End Try

    End Sub

    ''' <summary>
    ''' The queue holds pairs of an object and its parent XML element. They must be enqueued and
    ''' dequeued together, two at a time. If an exception occurs, the save stops there, only the
    ''' elements added so far stay in the document, and the exception is passed on to the caller.
    ''' </summary>
    Public Sub SaveObjectsAsXML(doc As XmlDocument, node As XmlNode, ParentObj As BaseObject, IncludeParent As Boolean)
        Dim ObjectQueue As New Queue

        Try
            If IncludeParent Then
                ObjectQueue.Enqueue(ParentObj)
                ObjectQueue.Enqueue(node)
            Else
                For Each Child As BaseObject In ParentObj.GetObjectChildren()
                    ObjectQueue.Enqueue(Child)
                    ObjectQueue.Enqueue(node)
                Next
            End If

            Do While ObjectQueue.Count <> 0
                Dim CurrentObj As BaseObject = DirectCast(ObjectQueue.Dequeue(), BaseObject)
                Dim CurrentElement As XmlElement = DirectCast(ObjectQueue.Dequeue(), XmlElement)

                ' Each object gets an element named by its Type, appended under its parent
                ' object's element. The object then writes its own contents into that element.
                Dim NewNode As XmlElement = FENDAVAN.Support.xmlHelper.AddXmlElement(doc, CurrentElement, CurrentObj.Type, Nothing)

                CurrentObj.SaveAsXML(doc, NewNode)

                For Each Child As BaseObject In CurrentObj.GetObjectChildren
                    ObjectQueue.Enqueue(Child)
                    ObjectQueue.Enqueue(NewNode)
                Next

            Loop
        Catch ex As Exception
            glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
            ' The rethrow reaches SaveXMLConfigurationToFile, which logs it again and skips
            ' writing the file.
            Throw
        End Try
    End Sub

End Module
End Namespace
