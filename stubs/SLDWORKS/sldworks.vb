' Stand-in for SOLIDWORKS' interop assembly (SolidWorks.Interop.sldworks): the types and members
' that CybeTra calls, working on plain-text documents (the real ones are binary).
' An assembly (.SLDASM) holds a line a component: instance name|document file|referenced configuration|state,
' the file relative to the assembly's folder, the state resolved, lightweight or suppressed.
' A part (.SLDPRT) holds a line a configuration: configuration|material|library path.
' The session comes from the environment: SLDWORKS_ACTIVEDOC is the open document, and
' SLDWORKS_MATERIALDBS the folders of the material databases, separated by ';'.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    <ProgId("SldWorks.Application")>
    Public Class SldWorks

        ''' <summary>
        ''' Each read opens a new document object from the environment, so the Selection and Root of
        ''' one result are not seen through another; in SOLIDWORKS, selections made on the active
        ''' document stay on that one document.
        ''' </summary>
        Public ReadOnly Property ActiveDoc As Object
            Get
                Dim docPath As String = Environment.GetEnvironmentVariable("SLDWORKS_ACTIVEDOC")
                If String.IsNullOrEmpty(docPath) Then Return Nothing
                Return ModelDoc2.Open(docPath)
            End Get
        End Property

        Public Function GetUserPreferenceStringValue(ByVal UserPreferenceValue As Integer) As String
            ' Every preference other than the material database folders gives "" in this stub,
            ' unlike SOLIDWORKS, which returns the setting's value.
            If UserPreferenceValue <> swUserPreferenceStringValue_e.swFileLocationsMaterialDatabases Then Return ""
            Return If(Environment.GetEnvironmentVariable("SLDWORKS_MATERIALDBS"), "")
        End Function

        ''' <summary>The full paths of the .sldmat files in the material database folders, or Nothing when there is none.</summary>
        Public Function GetMaterialDatabases() As Object
            Dim found As New List(Of String)
            For Each folder As String In GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsMaterialDatabases).Split(";"c)
                If folder <> "" AndAlso Directory.Exists(folder) Then
                    Dim files As String() = Directory.GetFiles(folder, "*.sldmat")
                    Array.Sort(files, StringComparer.Ordinal)
                    found.AddRange(files)
                End If
            Next
            If found.Count = 0 Then Return Nothing
            Return found.ToArray()
        End Function

    End Class

    Public Class ModelDoc2

        Private ReadOnly _path As String
        Friend ReadOnly Root As Component2
        Friend ReadOnly Selection As New List(Of Component2)

        Friend Sub New(ByVal path As String)
            _path = System.IO.Path.GetFullPath(path)
            Root = New Component2(Me, Nothing, "", _path, "", "resolved")
        End Sub

        Friend Shared Function Open(ByVal path As String) As ModelDoc2
            If IsAssembly(path) Then Return New AssemblyDoc(path)
            Return New ModelDoc2(path)
        End Function

        Friend Shared Function IsAssembly(ByVal path As String) As Boolean
            Return System.IO.Path.GetExtension(path).ToUpperInvariant() = ".SLDASM"
        End Function

        Public Function GetPathName() As String
            Return _path
        End Function

        Public Shadows Function [GetType]() As Integer
            Return If(IsAssembly(_path), swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocPART)
        End Function

        Private Function ConfigurationLines() As List(Of String())
            Dim result As New List(Of String())
            If IsAssembly(_path) Then Return result
            For Each line As String In File.ReadAllLines(_path)
                If line.Trim() <> "" Then result.Add(line.Split("|"c))
            Next
            Return result
        End Function

        ''' <summary>The material folder of a part in one configuration (the first when configuration is ""); an assembly has no features.</summary>
        Friend Function FirstFeatureIn(ByVal configuration As String) As Feature
            For Each fields As String() In ConfigurationLines()
                If configuration = "" OrElse fields(0) = configuration Then
                    Return New Feature(If(fields.Length > 1, fields(1), ""), "MaterialFolder", Nothing)
                End If
            Next
            Return Nothing
        End Function

        Public Function FirstFeature() As Feature
            Return FirstFeatureIn("")
        End Function

        Public ReadOnly Property FeatureManager As FeatureManager
            Get
                Return New FeatureManager(Me)
            End Get
        End Property

        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Return New ConfigurationManager(Me)
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return New ModelDocExtension(Me)
            End Get
        End Property

        Public ReadOnly Property SelectionManager As SelectionMgr
            Get
                Return New SelectionMgr(Me)
            End Get
        End Property

        Public Sub ClearSelection()
            Selection.Clear()
        End Sub

        ''' <summary>
        ''' This stub only returns True, while SOLIDWORKS rebuilds the features that need it and
        ''' reports whether that succeeded.
        ''' </summary>
        Public Function EditRebuild3() As Boolean
            Return True
        End Function

        ''' <summary>Sets the material and its library of one configuration of this part and writes the part file back.</summary>
        Public Function SetMaterialPropertyName2(ByVal ConfigName As String, ByVal Database As String, ByVal Name As String) As Boolean
            Dim lines As New List(Of String)
            Dim found As Boolean = False
            For Each fields As String() In ConfigurationLines()
                If fields(0) = ConfigName Then
                    lines.Add(ConfigName & "|" & Name & "|" & Database)
                    found = True
                Else
                    lines.Add(String.Join("|", fields))
                End If
            Next
            If found Then File.WriteAllLines(_path, lines)
            Return found
        End Function

    End Class

    Public Class AssemblyDoc
        Inherits ModelDoc2

        Friend Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub

        ''' <summary>The components, the top-level ones or all of them, or Nothing when there is none.</summary>
        Public Function GetComponents(ByVal TopLevelOnly As Boolean) As Object
            Dim found As List(Of Component2) = If(TopLevelOnly, New List(Of Component2)(Root.Children()), Root.Descendants())
            If found.Count = 0 Then Return Nothing
            Return found.ToArray()
        End Function

        Public Function GetLightWeightComponentCount() As Integer
            Return Root.Descendants().FindAll(Function(c) c.State = "lightweight").Count
        End Function

    End Class

    Public Class Component2

        Private ReadOnly _doc As ModelDoc2
        Private ReadOnly _parent As Component2
        Private ReadOnly _instance As String
        Private ReadOnly _path As String
        Private ReadOnly _configuration As String
        Friend ReadOnly State As String
        Private _children As Component2()

        Friend Sub New(ByVal doc As ModelDoc2, ByVal parent As Component2, ByVal instance As String,
                       ByVal path As String, ByVal configuration As String, ByVal state As String)
            _doc = doc
            _parent = parent
            _instance = instance
            _path = path
            _configuration = configuration
            Me.State = state
        End Sub

        Friend Function Children() As Component2()
            If _children Is Nothing Then
                Dim found As New List(Of Component2)
                If ModelDoc2.IsAssembly(_path) Then
                    For Each line As String In File.ReadAllLines(_path)
                        If line.Trim() = "" Then Continue For
                        Dim fields As String() = line.Split("|"c)
                        ' The components of a suppressed or lightweight sub-assembly share its state.
                        Dim childState As String = If(State = "resolved", fields(3).Trim().ToLowerInvariant(), State)
                        found.Add(New Component2(_doc, Me, fields(0),
                            System.IO.Path.GetFullPath(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), fields(1))),
                            fields(2), childState))
                    Next
                End If
                _children = found.ToArray()
            End If
            Return _children
        End Function

        Friend Function Descendants() As List(Of Component2)
            Dim found As New List(Of Component2)
            For Each child As Component2 In Children()
                found.Add(child)
                found.AddRange(child.Descendants())
            Next
            Return found
        End Function

        Public ReadOnly Property Name As String
            Get
                If _parent Is Nothing OrElse _parent._parent Is Nothing Then Return _instance
                Return _parent.Name & "/" & _instance
            End Get
        End Property

        Public Function GetPathName() As String
            Return _path
        End Function

        Public ReadOnly Property ReferencedConfiguration As String
            Get
                Return _configuration
            End Get
        End Property

        Public Function GetSelectByIDString() As String
            Dim own As String = _instance & "@" & System.IO.Path.GetFileNameWithoutExtension(_parent.GetPathName())
            If _parent._parent Is Nothing Then Return own
            Return _parent.GetSelectByIDString() & "/" & own
        End Function

        Public Function GetChildren() As Object
            Return Children()
        End Function

        Public Function FirstFeature() As Feature
            Return ModelDoc2.Open(_path).FirstFeatureIn(_configuration)
        End Function

        ''' <summary>The component's document, or Nothing while it is suppressed or lightweight.</summary>
        Public Function GetModelDoc2() As Object
            If State <> "resolved" Then Return Nothing
            Return ModelDoc2.Open(_path)
        End Function

        Public Function GetModelDoc() As Object
            Return GetModelDoc2()
        End Function

    End Class

    Public Class Feature

        Private ReadOnly _name As String
        Private ReadOnly _typeName As String
        Private ReadOnly _next As Feature

        Friend Sub New(ByVal name As String, ByVal typeName As String, ByVal nextFeature As Feature)
            _name = name
            _typeName = typeName
            _next = nextFeature
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public Function GetTypeName2() As String
            Return _typeName
        End Function

        Public Function GetNextFeature() As Feature
            Return _next
        End Function

    End Class

    Public Class FeatureManager

        Private ReadOnly _doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            _doc = doc
        End Sub

        ''' <summary>
        ''' TopLevelOnly is ignored, and the chain holds at most the one material feature;
        ''' SOLIDWORKS returns every feature of the tree.
        ''' </summary>
        Public Function GetFeatures(ByVal TopLevelOnly As Boolean) As Object
            Dim found As New List(Of Feature)
            Dim feat As Feature = _doc.FirstFeature()
            Do While feat IsNot Nothing
                found.Add(feat)
                feat = feat.GetNextFeature()
            Loop
            Return found.ToArray()
        End Function

    End Class

    Public Class ConfigurationManager

        Private ReadOnly _doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            _doc = doc
        End Sub

        Public ReadOnly Property ActiveConfiguration As Configuration
            Get
                Return New Configuration(_doc)
            End Get
        End Property

    End Class

    Public Class Configuration

        Private ReadOnly _doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            _doc = doc
        End Sub

        ''' <summary>
        ''' Resolve is ignored, so lightweight components stay lightweight here; in SOLIDWORKS, True
        ''' resolves them.
        ''' </summary>
        Public Function GetRootComponent3(ByVal Resolve As Boolean) As Component2
            Return _doc.Root
        End Function

        Public Function GetComponentSuppressionState(ByVal ComponentName As String) As Boolean
            Return _doc.Root.Descendants().Exists(Function(c) c.Name = ComponentName AndAlso c.State = "suppressed")
        End Function

    End Class

    Public Class ModelDocExtension

        Private ReadOnly _doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            _doc = doc
        End Sub

        ''' <summary>Selects the component whose select-by-ID string is Name; says whether there was one.</summary>
        Public Function SelectByID2(ByVal Name As String, ByVal Type As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double,
                                    ByVal Append As Boolean, ByVal Mark As Integer, ByVal Callout As Object, ByVal SelectOption As Integer) As Boolean
            ' Only components are found, and only by their select-by-ID string; Type, the
            ' coordinates, Mark, Callout and SelectOption are ignored.
            Dim found As Component2 = _doc.Root.Descendants().Find(Function(c) c.GetSelectByIDString() = Name)
            If found Is Nothing Then Return False
            If Not Append Then _doc.Selection.Clear()
            _doc.Selection.Add(found)
            Return True
        End Function

    End Class

    Public Class SelectionMgr

        Private ReadOnly _doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            _doc = doc
        End Sub

        ''' <summary>
        ''' Mark is ignored, so Index counts every selection; in SOLIDWORKS, only -1 takes all
        ''' marks.
        ''' </summary>
        Public Function GetSelectedObject6(ByVal Index As Integer, ByVal Mark As Integer) As Object
            If Index < 1 OrElse Index > _doc.Selection.Count Then Return Nothing
            Return _doc.Selection(Index - 1)
        End Function

    End Class

End Namespace
