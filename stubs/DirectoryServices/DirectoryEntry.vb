' Stand-in for IIS's metabase as System.DirectoryServices reaches it with "IIS://localhost/W3SVC":
' a plain stand-in, not IIS, that keeps the web sites and their virtual folders in one XML file.
' The setting SSWI_IIS (an environment variable) names that file; by default it is iis.xml beside
' this assembly. A new file holds one site, IIsWebServer "1" ("Default Web Site"), with its
' IIsWebVirtualDir "Root".
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace System.DirectoryServices

    ''' <summary>
    ''' Keeps IIS's W3SVC tree as nested Entry elements in one XML file. Each DirectoryEntry wraps
    ''' one element. One built from a path loads the whole file afresh, and CommitChanges writes the
    ''' whole document back, so entries built separately do not see each other's unsaved changes.
    ''' </summary>
    Public Class DirectoryEntry

        Private ReadOnly element As XmlElement

        ''' <summary>An entry of IIS's directory: "IIS://localhost/W3SVC", or a path below it.</summary>
        Public Sub New(ByVal path As String)
            Dim document As New XmlDocument
            If File.Exists(StorePath) Then
                document.Load(StorePath)
            Else
                document.LoadXml("<Entry name=""W3SVC"" class=""IIsWebService""><Entry name=""1"" class=""IIsWebServer"">" & _
                    "<Property name=""ServerComment"">Default Web Site</Property><Entry name=""Root"" class=""IIsWebVirtualDir"" /></Entry></Entry>")
            End If
            element = document.DocumentElement
            Dim parts As String() = path.Split("/"c)
            ' The library's constructor binds nothing until the entry is first used. This one
            ' walks the path at once, so a path naming no entry throws here, from Find.
            For i As Integer = Array.IndexOf(parts, "W3SVC") + 1 To parts.Length - 1
                element = New DirectoryEntry(element).Children.Find(parts(i), Nothing).element
            Next
        End Sub

        Private Sub New(ByVal element As XmlElement)
            Me.element = element
        End Sub

        Friend Shared ReadOnly Property StorePath() As String
            Get
                Dim setting As String = Environment.GetEnvironmentVariable("SSWI_IIS")
                If String.IsNullOrEmpty(setting) Then
                    Return Path.Combine(Path.GetDirectoryName(GetType(DirectoryEntry).Assembly.Location), "iis.xml")
                End If
                Return setting
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return element.GetAttribute("name")
            End Get
        End Property

        Public ReadOnly Property SchemaClassName() As String
            Get
                Return element.GetAttribute("class")
            End Get
        End Property

        Public ReadOnly Property Children() As DirectoryEntries
            Get
                Return New DirectoryEntries(element)
            End Get
        End Property

        Public ReadOnly Property Properties() As PropertyCollection
            Get
                Return New PropertyCollection(element)
            End Get
        End Property

        ''' <summary>Writes the whole directory, with this entry's changes, to the store.</summary>
        Public Sub CommitChanges()
            element.OwnerDocument.Save(StorePath)
        End Sub

        ''' <summary>AppCreate(inProcess) makes the entry an application root, at once.</summary>
        Public Function Invoke(ByVal methodName As String, ByVal ParamArray args As Object()) As Object
            ' Only AppCreate is known; any other method name throws NotSupportedException. The
            ' library instead passes the name on to the directory object.
            If methodName <> "AppCreate" Then
                Throw New NotSupportedException(methodName)
            End If
            Dim metabasePath As String = ""
            Dim entry As XmlElement = element
            Do While entry IsNot Nothing
                metabasePath = "/" & entry.GetAttribute("name") & metabasePath
                entry = TryCast(entry.ParentNode, XmlElement)
            Loop
            Properties("AppRoot")(0) = "/LM" & metabasePath
            Properties("AppIsolated")(0) = If(CBool(args(0)), 0, 2)
            CommitChanges()
            Return Nothing
        End Function

        Public Class DirectoryEntries
            Implements IEnumerable(Of DirectoryEntry)

            Private ReadOnly parent As XmlElement

            Friend Sub New(ByVal parent As XmlElement)
                Me.parent = parent
            End Sub

            ''' <summary>The child of that name (and class, when one is given); throws when there is none.</summary>
            Public Function Find(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
                For Each child As DirectoryEntry In Me
                    If String.Equals(child.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso (schemaClassName Is Nothing OrElse child.SchemaClassName = schemaClassName) Then
                        Return child
                    End If
                Next
                Throw New IOException("The IIS directory has no entry " & name)
            End Function

            ''' <summary>A new child; it reaches the store with CommitChanges.</summary>
            Public Function Add(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
                Dim child As XmlElement = parent.OwnerDocument.CreateElement("Entry")
                child.SetAttribute("name", name)
                child.SetAttribute("class", schemaClassName)
                parent.AppendChild(child)
                Return New DirectoryEntry(child)
            End Function

            Public Function GetEnumerator() As IEnumerator(Of DirectoryEntry) Implements IEnumerable(Of DirectoryEntry).GetEnumerator
                Dim entries As New List(Of DirectoryEntry)
                For Each child As XmlElement In parent.SelectNodes("Entry")
                    entries.Add(New DirectoryEntry(child))
                Next
                Return entries.GetEnumerator()
            End Function

            Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
                Return GetEnumerator()
            End Function
        End Class

        Public Class PropertyCollection
            Private ReadOnly owner As XmlElement

            Friend Sub New(ByVal owner As XmlElement)
                Me.owner = owner
            End Sub

            Default Public ReadOnly Property Item(ByVal name As String) As PropertyValueCollection
                Get
                    Return New PropertyValueCollection(owner, name)
                End Get
            End Property
        End Class

        ''' <summary>A property's values; each is kept as text.</summary>
        Public Class PropertyValueCollection
            Private ReadOnly owner As XmlElement
            Private ReadOnly name As String

            Friend Sub New(ByVal owner As XmlElement, ByVal name As String)
                Me.owner = owner
                Me.name = name
            End Sub

            Private Function Values() As XmlNodeList
                Return owner.SelectNodes("Property[@name='" & name & "']")
            End Function

            Default Public Property Item(ByVal index As Integer) As Object
                Get
                    ' Every value comes back as text: a flag reads as "True" and a number as a
                    ' string. Through the library, IIS's metabase gives typed values.
                    Return Values()(index).InnerText
                End Get
                Set(ByVal value As Object)
                    If index < Values().Count Then
                        Values()(index).InnerText = Convert.ToString(value)
                    Else
                        Dim added As XmlElement = owner.OwnerDocument.CreateElement("Property")
                        added.SetAttribute("name", name)
                        added.InnerText = Convert.ToString(value)
                        owner.InsertBefore(added, owner.SelectSingleNode("Entry"))
                    End If
                End Set
            End Property

            ''' <summary>The first value, or Nothing.</summary>
            Public Property Value() As Object
                Get
                    If Values().Count = 0 Then Return Nothing
                    Return Item(0)
                End Get
                Set(ByVal value As Object)
                    Item(0) = value
                End Set
            End Property
        End Class

    End Class

End Namespace
