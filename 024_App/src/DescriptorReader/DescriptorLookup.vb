Imports CalneZa
Imports DevComponents.AdvTree
Imports AppState.CalibrationGlobals

Namespace DescriptorReader
''' <summary>
''' The calibration's descriptor as the window shows it: the tree of groups and objects (each node
''' keyed by a GridRowKey), and the descriptor objects looked up by their type.
''' </summary>
Module DescriptorLookup

    ''' <summary>What a tree node stands for. Object nodes are 0, the kind the selection acts on.</summary>
    Public Enum NodeKind As Integer
        Row = 0
        ObjectNode = 0
        Variabile_in_gruppi = 0
        Group = 1
        GroupNode = 1
        gruppo = 1
        SubGroup = 2
        CategoryNode = 3
        Lista_incompleta_di_variabili = 3
        MemberNode = 4
        SubObjectNode = 4
        ram3 = 5
    End Enum

    ''' <summary>The key of a tree node: its kind, its object (0 for none) and its group.</summary>
    Public Structure GridRowKey
        Public Kind As NodeKind
        Public ObjectIndex As Integer
        Public GroupIndex As Integer
        Public Index As Integer
        ''' <summary>The colour the node's row was last given (compare marks).</summary>
        Public BackColor As Color
        Public Property NodeKind As NodeKind
            Get
                Return Kind
            End Get
            Set(ByVal value As NodeKind)
                Kind = value
            End Set
        End Property
        Public ReadOnly Property RowKind As NodeKind
            Get
                Return Kind
            End Get
        End Property
        Public ReadOnly Property Tipo_di_nodo As NodeKind
            Get
                Return Kind
            End Get
        End Property
        Public ReadOnly Property ManagementIndex As Integer
            Get
                Return ObjectIndex
            End Get
        End Property
        Public ReadOnly Property NodeType As NodeKind
            Get
                Return Kind
            End Get
        End Property
        Public ReadOnly Property RowId As Integer
            Get
                Return ObjectIndex
            End Get
        End Property
        ''' <summary>The node's group (the print form's group of the node selected).</summary>
        Public ReadOnly Property DeviceID As Integer
            Get
                Return GroupIndex
            End Get
        End Property
        Public ReadOnly Property IND_GRUPPO As Integer
            Get
                Return GroupIndex
            End Get
        End Property
    End Structure

    ''' <summary>Letters an object's name must hold to be listed (the print and search filter); "" lists all.</summary>
    Public FilterLetters As String = ""

    ''' <summary>The first loaded descriptor object of the type (50: the calibration's name field).</summary>
    Private Function FindObjectOfType(ByVal calIndex As Integer, ByVal objectType As Integer, ByRef found As OggettoDescrittoreClass) As Boolean
        With Calibrations(calIndex)
            For i As Integer = 1 To .num_oggetti
                If .OGGETTI_ARRAY(i).tipo = objectType Then
                    found = .OGGETTI_ARRAY(i)
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' The name field of the calibration's descriptor (category 1), at its table's address. None
    ''' found is no error (notFound, which stops the callers' load, stays False): the table is then
    ''' named by its number.
    ''' </summary>
    Public Function FindDescriptor(ByVal dataset As DataSet, ByVal category As Integer, ByVal calIndex As Integer, ByRef address As AddressS, ByRef descriptor As OggettoDescrittoreClass, ByRef notFound As Boolean) As Boolean
        notFound = False
        Return FindObjectOfType(calIndex, TalvaLor.TypeNumber.AsciiTemp, descriptor)
    End Function
    Public Function TryReadDescriptor(ByVal dataset As DataSet, ByVal category As Integer, ByVal calIndex As Integer, ByRef address As AddressS, ByRef descriptor As OggettoDescrittoreClass, ByRef notFound As Boolean) As Boolean
        Return FindDescriptor(dataset, category, calIndex, address, descriptor, notFound)
    End Function

    ''' <summary>
    ''' A field of the ECU's static table (category 3). The static table's descriptor is not part of
    ''' an opened calibration, so it is not found: the callers then read no name from the ECU.
    ''' </summary>
    Public Function FindDescriptorField(ByVal dataset As DataSet, ByVal category As Integer, ByVal calIndex As Integer, ByRef address As AddressS, ByRef descriptor As OggettoDescrittoreClass, ByRef notFound As Boolean) As Boolean
        If category = 1 Then Return FindDescriptor(dataset, category, calIndex, address, descriptor, notFound)
        notFound = True
        Return False
    End Function
    Public Function GetDBTable(ByVal dataset As DataSet, ByVal category As Integer, ByVal calIndex As Integer, ByRef address As AddressS, ByRef descriptor As OggettoDescrittoreClass, ByRef notFound As Boolean) As Boolean
        Return FindDescriptorField(dataset, category, calIndex, address, descriptor, notFound)
    End Function

    ''' <summary>The byte count of the calibration type's descriptor in the device data.</summary>
    Public Function Trova_descrittore(ByVal calibrationData As DataSet, ByVal descriptorName As String, ByVal calIndex As Integer) As Integer
        Return ECTCalibrationMethods.DimensioneDescrittore(calibrationData, descriptorName)
    End Function

    ''' <summary>
    ''' The tree of a calibration just loaded: the complete list of its objects, then one node per
    ''' visible group with the group's objects.
    ''' </summary>
    Public Sub DefinisciAree_conDescrittoreCaricato(ByVal calIndex As Integer)
        Dim tree As AdvTree = CalibrationMenus(calIndex).ElencoGruppiEOggettiTreeDEV
        tree.Nodes.Clear()
        Calibrations(calIndex).numero_variabili_in_albero = 0
        Dim root As New Node(Calibrations(calIndex).NomeInCalibrazione)
        root.Style = New DevComponents.DotNetBar.ElementStyle()
        root.Style.Font = tree.Font
        Dim rootKey As GridRowKey
        rootKey.Kind = NodeKind.Group
        root.DataKey = rootKey
        tree.Nodes.Add(root)
        With Calibrations(calIndex)
            For g As Integer = 1 To .num_gruppi
                If Not .GRUPPI_ARRAY(g).GroupISVisible Then Continue For
                Dim groupNode As New Node(Trim(StringModule.StringaNonNull(.GRUPPI_ARRAY(g).nome(LanguageId + 1))))
                groupNode.Style = New DevComponents.DotNetBar.ElementStyle()
                groupNode.Style.Font = tree.Font
                Dim key As GridRowKey
                key.Kind = NodeKind.Group
                key.GroupIndex = g
                groupNode.DataKey = key
                root.Nodes.Add(groupNode)
            Next
        End With
        PopulateTreeNodes(calIndex, root, True)
        root.Expand()
        tree.Visible = True
    End Sub

    ''' <summary>Each group node under node (and node itself) is filled again with its objects.</summary>
    Public Sub PopulateTreeNodes(ByVal calIndex As Integer, ByVal node As Node, ByVal recurse As Boolean)
        If node Is Nothing Then Exit Sub
        Dim key As GridRowKey = CType(node.DataKey, GridRowKey)
        If key.Kind = NodeKind.Group AndAlso (key.GroupIndex > 0 OrElse node.Nodes.Count = 0) Then
            Dim path As String = ""
            Dim target As Node = Nothing
            App.Calibration.CalibrationGridHelper.BuildColumnHeaders(calIndex, key.GroupIndex, node, False, path, target)
            App.Calibration.CalibrationGridHelper.PopulateNodeChildren(calIndex, key.GroupIndex, path, target)
        ElseIf recurse Then
            For Each child As Node In node.Nodes.Cast(Of Node).ToList()
                PopulateTreeNodes(calIndex, child, True)
            Next
        End If
    End Sub
    Public Sub LoadNodeDescriptors(ByVal calIndex As Integer, ByVal node As Node, ByVal recurse As Boolean)
        PopulateTreeNodes(calIndex, node, recurse)
    End Sub
    Public Sub RefreshTreeNode(ByVal calIndex As Integer, ByVal node As Node, ByVal recurse As Boolean)
        PopulateTreeNodes(calIndex, node, recurse)
    End Sub
    Public Sub ReleaseTreeNodes(ByVal calIndex As Integer, ByVal node As Node, ByVal recurse As Boolean)
        PopulateTreeNodes(calIndex, node, recurse)
    End Sub
End Module
End Namespace

Namespace App.Calibration
Partial Module CalibrationGridHelper
    ''' <summary>An object is listed when its names hold the filter letters (all when there are none).</summary>
    Public Function ShouldShowObject(ByVal calIndex As Integer, ByVal descriptor As OggettoDescrittoreClass) As Boolean
        If descriptor Is Nothing Then Return False
        Dim letters As String = UCase(Trim(DescriptorReader.DescriptorLookup.FilterLetters))
        If letters = "" Then Return True
        Return UCase(StringModule.StringaNonNull(descriptor.FactoryName)).Contains(letters) OrElse UCase(StringModule.StringaNonNull(descriptor.ASAPName)).Contains(letters)
    End Function
End Module
End Namespace
