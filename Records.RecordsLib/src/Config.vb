' Models a settings tree in which each Config node is either a category holding child nodes or a
' typed leaf value, and saves it as XML. A category keeps its children in a ConfigCollenction
' stored in the node's Value, and each child points back through Parent, which Path, XPath, Root,
' Description and Default climb. SelectNodes resolves slash-separated paths with optional [index]
' steps; the default indexer and the add and load methods rely on it. Save writes only names and
' leaf values, and Load(path, template) reads them back, using a template tree to rebuild the node
' types. ConfigItemCollection holds the choice list a leaf shows through DisplayText.
Imports System.Collections.Generic
Imports System.Xml
Imports System.IO

''' <summary>
''' List of Config nodes used as a category's child store; Clone copies each node deeply, so the
''' copy shares no nodes with the source.
''' </summary>
Public Class ConfigCollenction
    Inherits List(Of Config)
    Implements ICloneable

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim r As New ConfigCollenction
        Dim i As Integer
        Dim child As Config

        For i = 0 To Count - 1
            child = Me.Item(i)
            ' Clones made here still point at their old parents; Config.Clone and Load(config)
            ' re-point Parent afterwards.
            r.Add(child.Clone)
        Next

        Return r
    End Function

    ''' <summary>
    ''' Returns the matching child's sub-node named name, not the child itself: the first child
    ''' whose sub-node value equals value wins, and Nothing when none does. Because child(name) goes
    ''' through SelectSingleNode, name may also be a relative path.
    ''' </summary>
    Public Function Find(ByVal name As String, ByVal value As Object) As Config
        Dim i As Integer
        Dim child As Config

        For i = 0 To Count - 1
            child = Me.Item(i)
            If child(name) IsNot Nothing AndAlso child(name).Value = value Then
                Return child(name)
            End If
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' Node of the settings tree; a Category node keeps its children in _Value, and any other type
''' keeps a scalar there.
''' </summary>
Public Class Config
    Implements ICloneable

    Private _Name As String
    Private _Type As ConfigTypes
    ''' <summary>
    ''' Holds a ConfigCollenction for Category nodes and the converted scalar otherwise; Items,
    ''' Modified, Clone and CreateChilds cast it according to _Type.
    ''' </summary>
    Private _Value As Object
    Private _Label As String
    Private _Description As String
    Private _List As Boolean
    Private _AllowAdd As Boolean
    Private _Visible As Boolean
    Private _Parent As Config
    Private _Min As Integer
    Private _Max As Integer
    ''' <summary>
    ''' Optional list of allowed values, exposed as DefaultValues and read by DisplayText; clones
    ''' share it by reference.
    ''' </summary>
    Private _ConfigItemCollection As ConfigItemCollection
    Private _Modified As Boolean
    Private _Required As Boolean
    Private _ReadOnly As Boolean
    ''' <summary>
    ''' Explicit default node; when it is Nothing, the Default property looks up the nearest
    ''' ancestor's default tree instead.
    ''' </summary>
    Private _Default As Config

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            ' The flag is raised when the stored value differs from the incoming argument,
            ' compared before the conversion below; a first assignment over Nothing always raises
            ' it.
            If _Value IsNot Nothing Then
                If _Value.Equals(Value) = False Then
                    _Modified = True
                End If
            Else
                _Modified = True
            End If
            Select Case _Type
                ' Integer leaves always keep an Integer: "12" stores 12, and text that does not
                ' parse, such as "abc", stores 0.
                Case ConfigTypes.Integer
                    _Value = 0
                    Integer.TryParse(Value, _Value)
                ' Boolean leaves accept "True" or "False" in any letter case; anything else stores
                ' False.
                Case ConfigTypes.Boolean
                    _Value = False
                    Boolean.TryParse(Value, _Value)
                ' Category and String nodes store the argument unchanged, which is how Clone swaps
                ' in a new child collection.
                Case Else
                    _Value = Value
            End Select
        End Set
    End Property

    Public Property Label() As String
        Get
            Select Case _Label
                ' Marker label that borrows the first child's display text; it needs a category
                ' with at least one child, because Items throws on leaves and Items(0) needs an
                ' element.
                Case "@FirstItemValue"
                    Return Items(0).DisplayText
                Case Else
                    Return _Label
            End Select
        End Get
        Set(ByVal Value As String)
            _Label = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            ' An empty description is inherited from the nearest ancestor that has one, ending
            ' with "" at the root.
            If _Description.Length > 0 Then
                Return _Description
            Else
                If _Parent IsNot Nothing Then
                    Return _Parent.Description
                Else
                    Return ""
                End If
            End If
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property Type() As ConfigTypes
        Get
            Return _Type
        End Get
        Set(ByVal Value As ConfigTypes)
            _Type = Value
        End Set
    End Property

    Public Property List() As Boolean
        Get
            Return _List
        End Get
        Set(ByVal Value As Boolean)
            _List = Value
        End Set
    End Property

    Public Property AllowAdd() As Boolean
        Get
            Return _AllowAdd
        End Get
        Set(ByVal Value As Boolean)
            _AllowAdd = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal Value As Boolean)
            _Visible = Value
        End Set
    End Property

    Public Property Parent() As Config
        Get
            Return _Parent
        End Get
        Set(ByVal Value As Config)
            _Parent = Value
        End Set
    End Property

    Public Property Min() As Integer
        Get
            Return _Min
        End Get
        Set(ByVal Value As Integer)
            _Min = Value
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal Value As Integer)
            _Max = Value
        End Set
    End Property

    Public Property DefaultValues() As ConfigItemCollection
        Get
            Return _ConfigItemCollection
        End Get
        Set(ByVal Value As ConfigItemCollection)
            _ConfigItemCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer that takes a path, so node("a/b") and node("/Root/a") both work; it returns
    ''' Nothing when nothing matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As Config
        Get
            Return Me.SelectSingleNode(name)
        End Get
    End Property

    Public ReadOnly Property Items() As ConfigCollenction
        Get
            ' Leaf nodes hold a scalar in _Value, so a request for children is rejected here
            ' instead of failing in the cast.
            If _Type <> ConfigTypes.Category Then
                Throw New Exception("このNodeはConfigCollenctionではありません。")
            End If

            Return CType(_Value, ConfigCollenction)
        End Get
    End Property

    Public ReadOnly Property Root() As Config
        Get
            If Me.Parent IsNot Nothing Then
                Return Me.Parent.Root()
            End If
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Joins names only, for example "/Root/Colors/Back"; unlike XPath it carries no index, so
    ''' siblings in a list share one Path.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            If Me.Parent IsNot Nothing Then
                Return Me.Parent.Path & "/" & Me.Name
            End If
            Return "/" & Me.Name
        End Get
    End Property

    Public ReadOnly Property XPath() As String
        Get
            Dim i As Integer
            If Me.Parent IsNot Nothing Then
                ' Inside a list, siblings with the same name need an index to tell them apart. i
                ' is the position among all of the parent's items, which is what SelectNodes
                ' compares [n] against. For example, the second of three Row children under
                ' /Root/List gives /Root/List/Row[1].
                If Me.Parent.List Then
                    For i = 0 To Me.Parent.Items.Count - 1
                        If Me.Parent.Items(i) Is Me Then
                            Return Me.Parent.XPath & "/" & Me.Name & "[" & i & "]"
                        End If
                    Next
                End If
                ' Reached for parents that are not lists, or when this node is not in its parent's
                ' Items.
                Return Me.Parent.XPath & "/" & Me.Name
            End If
            Return "/" & Me.Name
        End Get
    End Property

    Public Property Modified() As Boolean
        Get
            Dim r As Boolean
            Dim child As Config

            ' True when this node's own flag or any descendant's flag is set; the loop can only
            ' raise r, never clear it.
            r = _Modified

            If _Type = ConfigTypes.Category Then
                For Each child In CType(_Value, ConfigCollenction)
                    If child.Modified Then
                        r = child.Modified
                    End If
                Next
            End If

            Return r
        End Get
        Set(ByVal Value As Boolean)
            Dim child As Config
            ' Setting the flag cascades to every descendant, so clearing it on a category clears
            ' the whole subtree.
            _Modified = Value
            If _Type = ConfigTypes.Category Then
                For Each child In CType(_Value, ConfigCollenction)
                    child.Modified = Value
                Next
            End If
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value
        End Set
    End Property

    Public ReadOnly Property DisplayText() As String
        Get
            ' With a choice list, the value is shown through the matching item's Text, or through
            ' the item's Value when Text is empty; with no list or no match, the raw value is
            ' returned.
            If _ConfigItemCollection IsNot Nothing Then
                For Each item As ConfigItem In _ConfigItemCollection
                    If item.Value = _Value Then
                        Return IIf(item.Text.Length > 0, item.Text, item.Value)
                    End If
                Next
            End If

            Return _Value
        End Get
    End Property

    Public Property Required() As Boolean
        Get
            Return _Required
        End Get
        Set(ByVal Value As Boolean)
            _Required = Value
        End Set
    End Property

    Public Property [Default]() As Config
        Get
            ' Resolution order: the node's own _Default first, then the nearest ancestor's default
            ' tree at this node's path relative to that ancestor, and otherwise this node's own
            ' path looked up from the root.
            If _Default IsNot Nothing Then
                Return _Default
            End If
            Dim p As Config = Me.Parent
            While p IsNot Nothing
                If p._Default IsNot Nothing Then
                    ' Example: an ancestor Path of "/Root/View" and this Path of "/Root/View/Font"
                    ' give the relative path "Font", which is looked up in the ancestor's default
                    ' node.
                    Return p._Default(Me.Path.Substring(p.Path.Length + 1))
                End If
                p = p.Parent
            End While
            Return Me.Root(Me.Path)
        End Get
        Set(ByVal Value As Config)
            _Default = Value
        End Set
    End Property

    Public ReadOnly Property IsColorName() As Boolean
        Get
            ' Expects a String value; a leading '#' marks a hex code of the kind GetColor parses,
            ' and anything else is treated as a color name.
            If _Value.StartsWith("#") Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Sub New()
        ' The parameterless form makes an empty category named "Config".
        Me.New("Config", "")
    End Sub

    ''' <summary>
    ''' Builds an empty category with the label defaulting to name; Min starts at 0 and Max at
    ''' Integer.MaxValue, and a new node counts as modified until its flag is cleared.
    ''' </summary>
    Public Sub New(ByVal name As String, Optional ByVal label As String = "")
        If label.Length = 0 Then
            label = name
        End If
        _Name = name
        _Type = ConfigTypes.Category
        _Value = New ConfigCollenction
        _Label = label
        _Description = ""
        _List = False
        _AllowAdd = False
        _Visible = True
        _Parent = Nothing
        _Min = Nothing
        _Max = Integer.MaxValue
        _ConfigItemCollection = Nothing
        _Modified = True
        _Required = True
        _ReadOnly = False
        _Default = Nothing
    End Sub

    ''' <summary>
    ''' Builds a leaf. With ConfigTypes.None the type comes from the value's runtime type: String
    ''' maps to String, the listed integral types map to Integer, and Boolean maps to Boolean. Other
    ''' runtime types leave _Type at its field default. The value is stored as given, without the
    ''' conversion that the Value setter applies.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal label As String, ByVal value As Object, Optional ByVal type As ConfigTypes = ConfigTypes.None)
        _Name = name
        _Value = value
        If type = ConfigTypes.None Then
            Select Case True
                Case TypeOf value Is String
                    _Type = ConfigTypes.String
                Case TypeOf value Is Integer
                    _Type = ConfigTypes.Integer
                Case TypeOf value Is Byte
                    _Type = ConfigTypes.Integer
                Case TypeOf value Is Short
                    _Type = ConfigTypes.Integer
                Case TypeOf value Is Long
                    _Type = ConfigTypes.Integer
                Case TypeOf value Is Boolean
                    _Type = ConfigTypes.Boolean
            End Select
        Else
            _Type = type
        End If
        _Label = label
        _Description = ""
        _List = False
        _AllowAdd = False
        _Visible = True
        _Parent = Nothing
        _Min = Integer.MinValue
        _Max = Integer.MaxValue
        _ConfigItemCollection = Nothing
        _Modified = True
        _Required = True
        _ReadOnly = False
        _Default = Nothing
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Leaves are copied shallowly, so DefaultValues, Default and Parent are shared with the
        ' source.
        If _Type <> ConfigTypes.Category Then
            Return Me.MemberwiseClone()
        End If

        ' The memberwise copy still shares the child collection, so it is replaced with a deep
        ' copy and each cloned child is pointed at the new node. The copy keeps the source's
        ' Parent but is not in that parent's Items. Assigning through Value also marks the copy as
        ' modified.
        Dim r As Config = Me.MemberwiseClone

        r.Value = Me.Items.Clone()

        For Each child As Config In r.Items
            child.Parent = r
        Next

        Return r
    End Function

    ''' <summary>
    ''' Creates an empty child category and attaches it; label defaults to name.
    ''' </summary>
    Public Function AddCategory(ByVal name As String, Optional ByVal label As String = "", Optional ByVal description As String = "") As Config
        If label = "" Then
            label = name
        End If
        If _Type <> ConfigTypes.Category Then
            Throw New Exception("このNodeはすでに定義済みです。子Nodeは追加出来ません。")
        End If
        ' Names must be unique under a node that is not a list; list nodes allow repeated names,
        ' which LoadChild relies on for repeated elements.
        If _List = False AndAlso Me.SelectSingleNode(name) IsNot Nothing Then
            Throw New Exception(String.Format("すでに同一の名前が存在します:{0}", name))
        End If

        Dim r As Config = New Config(name)
        r.Label = label
        r.Description = description
        r.Parent = Me
        _Modified = True
        Me.Items.Add(r)
        Return r
    End Function

    ''' <summary>
    ''' Attaches the given node itself, not a copy, and re-points its Parent; the node is not
    ''' removed from any previous parent's Items.
    ''' </summary>
    Public Function Add(ByVal config As Config) As Config
        If _Type <> ConfigTypes.Category Then
            Throw New Exception("このNodeはすでに定義済みです。子Nodeは追加出来ません。")
        End If
        If _List = False AndAlso Me.SelectSingleNode(config.Name) IsNot Nothing Then
            Throw New Exception(String.Format("すでに同一の名前が存在します:{0}", config.Name))
        End If

        config.Parent = Me
        Me.Items.Add(config)
        _Modified = True

        Return config
    End Function

    ''' <summary>
    ''' Builds a leaf through the typed constructor and attaches it under the same rules as the
    ''' other overloads.
    ''' </summary>
    Public Function Add(ByVal name As String, ByVal label As String, ByVal value As Object, Optional ByVal type As ConfigTypes = ConfigTypes.None) As Config
        If _Type <> ConfigTypes.Category Then
            Throw New Exception("このNodeはすでに定義済みです。子Nodeは追加出来ません。")
        End If
        If _List = False AndAlso Me.SelectSingleNode(name) IsNot Nothing Then
            Throw New Exception(String.Format("すでに同一の名前が存在します:{0}", name))
        End If

        Dim r As Config = New Config(name, label, value, type)
        r.Parent = Me
        Me.Items.Add(r)
        _Modified = True

        Return r
    End Function

    ''' <summary>
    ''' Detaches this node from its parent, so a parent is required. Setting the parent's Modified
    ''' cascades through the parent's whole subtree.
    ''' </summary>
    Public Sub Remove()
        Me.Parent.Remove(Me)
        Me.Parent.Modified = True
        Me.Parent = Nothing
    End Sub

    ''' <summary>
    ''' Unlike Add, these edits go through the Modified property, so every descendant of this node
    ''' is flagged too; Insert does not check for duplicate names.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal config As Config)
        config.Parent = Me
        Items.Insert(index, config)
        Modified = True
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
        Items.RemoveAt(index)
        Modified = True
    End Sub

    Public Sub Remove(ByVal config As Config)
        Items.Remove(config)
        Modified = True
    End Sub

    Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        Items.RemoveRange(index, count)
        Modified = True
    End Sub

    ''' <summary>
    ''' Resolves one path step per call and recurses on the rest, collecting every match in tree
    ''' order; it throws when called on a leaf.
    ''' </summary>
    Public Function SelectNodes(ByVal path As String) As ConfigCollenction
        Dim r As New ConfigCollenction
        Dim name As String
        Dim Index As Integer
        Dim i As Integer
        Dim child As Config

        If _Type <> ConfigTypes.Category Then
            Throw New Exception("このNodeはConfigCollenctionではありません。")
        End If

        name = ""
        Index = -1

        ' The search starts at index 1 so that a leading '/' stays with the first step:
        ' "/Root/Colors/Back" splits into "/Root" and "Colors/Back". A path with no further '/' is
        ' the last step.
        i = path.IndexOf("/", 1)
        If i >= 0 Then
            name = path.Substring(0, i)
            path = path.Substring(i + 1)
        Else
            name = path
            path = ""
        End If

        ' A trailing [n] selects by position: "Row[2]" gives Index 2 and the name "Row", with the
        ' digits read by dropping the brackets. An Index of -1 means any position.
        i = name.IndexOf("[")
        If i >= 0 Then
            Index = CInt(name.Substring(i + 1, name.Length - i - 2))
            name = name.Substring(0, i)
        End If

        ' An absolute step must name this node itself, and the rest of the path is then resolved
        ' from here; a bracket index on that step is ignored.
        If name.StartsWith("/") Then
            name = name.Substring(1)

            If Me.Name = name Then
                If path.Length = 0 Then
                    r.Add(Me)
                Else
                    r.AddRange(Me.SelectNodes(path))
                End If
            End If
        Else
            Dim matchs As New ConfigCollenction

            For i = 0 To Me.Items.Count - 1
                child = Me.Items(i)
                ' Index is compared with the child's position among all items, not among items
                ' with the same name.
                If child.Name = name AndAlso (Index = -1 Or Index = i) Then
                    matchs.Add(child)
                End If
            Next

            If path.Length = 0 Then
                r.AddRange(matchs)
            Else
                For Each child In matchs
                    r.AddRange(child.SelectNodes(path))
                Next
            End If
        End If

        Return r
    End Function

    ''' <summary>
    ''' Returns the first match of SelectNodes in tree order, or Nothing.
    ''' </summary>
    Public Function SelectSingleNode(ByVal path As String) As Config
        Dim result As ConfigCollenction

        result = Me.SelectNodes(path)

        If result.Count > 0 Then
            Return result.Item(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes only names and leaf values, as nested elements under a root named after this node and
    ''' declared as shift_jis. Labels, types and other metadata are not saved, so Load needs a
    ''' template to rebuild them.
    ''' </summary>
    Public Sub Save(ByVal path As String)
        Dim doc As New XmlDocument
        Dim root As XmlElement

        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "shift_jis", Nothing))
        root = doc.CreateElement(_Name)
        doc.AppendChild(root)
        Me.CreateChilds(root)

        doc.Save(path)
    End Sub

    Friend Sub CreateChilds(ByVal node As XmlElement)
        Dim doc As XmlDocument
        Dim element As XmlElement
        Dim child As Config

        doc = node.OwnerDocument

        If _Type = ConfigTypes.Category Then
            For Each child In CType(_Value, ConfigCollenction)
                element = doc.CreateElement(child.Name)
                node.AppendChild(element)
                ' Leaves become text elements through ToString, and Nothing becomes empty text;
                ' categories recurse.
                If child.Type <> ConfigTypes.Category Then
                    If child.Value IsNot Nothing Then
                        element.InnerText = child.Value.ToString
                    Else
                        element.InnerText = ""
                    End If
                Else
                    child.CreateChilds(element)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Overwrites every field with the fields of config. Category children are deep-cloned and
    ''' re-pointed here, while DefaultValues and Default are shared. Parent is copied without adding
    ''' this node to that parent's Items.
    ''' </summary>
    Public Sub Load(ByVal config As Config)

        Me.Finalize()

        With config
            _Name = .Name
            _Type = .Type
            If _Type <> ConfigTypes.Category Then
                _Value = .Value
            Else
                _Value = CType(.Value, ConfigCollenction).Clone
                For Each clonedChild As Config In CType(_Value, ConfigCollenction)
                    clonedChild.Parent = Me
                Next
            End If
            _Label = .Label
            _Description = .Description
            _List = .List
            _AllowAdd = .AllowAdd
            _Visible = .Visible
            _Parent = .Parent
            _Min = .Min
            _Max = .Max
            _ConfigItemCollection = .DefaultValues
            _Modified = .Modified
            _ReadOnly = .ReadOnly
            _Required = .Required
            _Default = .Default
        End With
    End Sub

    Public Sub Load(ByVal path As String, ByVal template As Config, Optional ByVal updatereadonly As Boolean = True)
        Dim doc As New XmlDocument

        ' With no resolver, external entities and DTDs that the file references are not fetched.
        doc.XmlResolver = Nothing
        doc.Load(path)
        ' The document element is looked up by this node's Name.
        Me.LoadChild(doc.SelectSingleNode(Name), template, updatereadonly)
    End Sub

    ''' <summary>
    ''' Merges one XML element's children into this node. template decides which element names are
    ''' known and whether each one is a leaf or a category; names absent from template are skipped.
    ''' </summary>
    Friend Sub LoadChild(ByVal node As XmlNode, ByVal template As Config, ByVal updatereadonly As Boolean)
        Dim cnt As Integer = 0
        Dim lastname As String = ""
        Dim child As XmlNode
        Dim conf As Config
        Dim c As ConfigCollenction
        Dim root As Config

        root = Me.Root()

        ' For lists, existing items beyond the XML child count are dropped first, without setting
        ' Modified.
        If Me.List Then
            If node.ChildNodes.Count < Me.Items.Count Then
                Me.Items.RemoveRange(node.ChildNodes.Count, Me.Items.Count - node.ChildNodes.Count)
            End If
        End If
        For Each child In node.ChildNodes
            c = Me.SelectNodes(child.Name)
            ' cnt is the occurrence number within a run of equal names, so the nth repeated
            ' element maps to the nth existing match. For example, three Row elements over one
            ' existing Row update that Row and then add two clones. A name that reappears after a
            ' different name starts again at 0.
            If child.Name = lastname Then
                cnt += 1
            Else
                cnt = 0
            End If
            If template(child.Name) IsNot Nothing Then
                If template(child.Name).Type <> ConfigTypes.Category Then
                    ' Missing nodes are created from a clone of the template entry; values go
                    ' through the Value setter, so the text is converted to the leaf's type.
                    If (c.Count = 0) Or (cnt >= c.Count) Then
                        conf = Me.Add(template(child.Name).Clone)
                        conf.Value = child.InnerText
                    Else
                        ' Read-only leaves keep their current value unless updatereadonly is set.
                        If c(cnt).ReadOnly = False Or updatereadonly Then
                            c(cnt).Value = child.InnerText
                        End If
                    End If
                Else
                    If (c.Count = 0) Or (cnt >= c.Count) Then
                        conf = Me.Add(template(child.Name).Clone)
                    Else
                        conf = c(cnt)
                    End If
                    conf.LoadChild(child, template(child.Name), updatereadonly)
                End If
            End If
            lastname = child.Name
        Next
    End Sub

    ''' <summary>
    ''' Finds the position by reference identity; returns -1 for leaves or when the node is absent.
    ''' </summary>
    Public Function IndexOf(ByVal config As Config) As Integer
        Dim cnt As Integer = 0
        If _Type = ConfigTypes.Category Then
            For Each it As Config In Me.Items
                If it Is config Then
                    Return cnt
                End If
                cnt += 1
            Next
            Return -1
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Searches two levels down and returns the direct child, such as a list row, that has a child
    ''' with this name whose value has the same runtime type and equals value. For example,
    ''' FindChild("Id", 5) matches an Id of 5 but not "5". Every direct child must be a category,
    ''' because entry.Items throws otherwise.
    ''' </summary>
    Public Function FindChild(ByVal name As String, ByVal value As Object) As Config
        If _Type = ConfigTypes.Category Then
            For Each entry As Config In Me.Items
                For Each child As Config In entry.Items
                    If child.Name = name AndAlso child.Value.GetType Is value.GetType AndAlso child.Value = value Then
                        Return entry
                    End If
                Next
            Next
            Return Nothing
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the other removal methods, Clear does not raise Modified.
    ''' </summary>
    Public Sub Clear()
        Items.Clear()
    End Sub

    Public Function GetColor() As System.Drawing.Color
        Dim value As String = CStr(_Value)
        Dim color As Integer = 0

        ' In the hex form, six digits get an opaque FF alpha and eight digits carry their own
        ' alpha. For example, "#FF0000" becomes FFFF0000, which is opaque red. Any other length
        ' leaves color at 0, which is transparent black.
        If value.StartsWith("#") Then
            value = value.Substring(1)
            If value.Length = 6 Then
                color = Convert.ToInt32("FF" & value, 16)
            End If
            If value.Length = 8 Then
                color = Convert.ToInt32(value, 16)
            End If
            Return System.Drawing.Color.FromArgb(color)
        End If
        ' Without a '#', the value is treated as a known color name.
        Return System.Drawing.Color.FromName(value)
    End Function

    ''' <summary>
    ''' Parses "Name,Size[,Style...]" as written by SetFont; for example, "Name,10.5,Bold,Italic"
    ''' gives a 10.5-point bold italic font. Val reads the size with '.' as the decimal separator,
    ''' matching SetFont's invariant formatting. Unrecognized style words are ignored.
    ''' </summary>
    Public Function GetFont() As System.Drawing.Font
        Dim prm() As String

        prm = _Value.Split(",")

        Try
            Dim fontstyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular

            For i As Integer = 2 To prm.Length - 1
                Select Case prm(i)
                    Case "Italic"
                        fontstyle = fontstyle Or Drawing.FontStyle.Italic
                    Case "Bold"
                        fontstyle = fontstyle Or Drawing.FontStyle.Bold
                    Case "Strikeout"
                        fontstyle = fontstyle Or Drawing.FontStyle.Strikeout
                    Case "Underline"
                        fontstyle = fontstyle Or Drawing.FontStyle.Underline
                End Select
            Next

            Return New System.Drawing.Font(prm(0), Val(prm(1)), fontstyle, Drawing.GraphicsUnit.Point)
        Catch ex As Exception
            Return New System.Drawing.Font("ＭＳ ゴシック", 9, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
        End Try
    End Function

    Public Sub SetColor(ByVal color As Object)
        ' Strings are stored as given; other values need a ToArgb method, which is called
        ' late-bound.
        If TypeOf (color) Is String Then
            Value = color
        Else
            ' Formats eight lowercase hex digits and drops the alpha pair. For example, Color.Red
            ' gives "ffff0000" and stores "#ff0000", so GetColor reads it back as opaque.
            Dim xx As String = String.Format("{0:x8}", color.ToArgb)
            Value = "#" & xx.Substring(2)
        End If
    End Sub

    ''' <summary>
    ''' Writes the comma format that GetFont parses, with the size in points using the invariant
    ''' culture; style names are appended in a fixed order.
    ''' </summary>
    Public Sub SetFont(ByVal font As System.Drawing.Font)
        Dim value As String = ""

        value = font.Name & "," & font.SizeInPoints.ToString(System.Globalization.CultureInfo.InvariantCulture)
        If font.Italic Then
            value &= ",Italic"
        End If
        If font.Bold Then
            value &= ",Bold"
        End If
        If font.Strikeout Then
            value &= ",Strikeout"
        End If
        If font.Underline Then
            value &= ",Underline"
        End If

        Me.Value = value
    End Sub
End Class

Public Class ConfigItemCollection
    Inherits List(Of ConfigItem)

    ''' <summary>
    ''' Returns the first item flagged Default, otherwise the first item, or Nothing for an empty
    ''' list.
    ''' </summary>
    Public ReadOnly Property GetDefaultItem() As ConfigItem
        Get
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Me.Item(i).Default = True Then
                    Return Me.Item(i)
                End If
            Next
            If Me.Count > 0 Then
                Return Me.Item(0)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Looks up an item by Value and returns the first match or Nothing; Find does the same.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As ConfigItem
        Get
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Me.Item(i).Value = key Then
                    Return Me.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Add(ByVal value As String, Optional ByVal text As String = "", Optional ByVal description As String = "", Optional ByVal [default] As Boolean = False)
        Dim item As New ConfigItem(value, text, description, [default])
        MyBase.Add(item)
    End Sub

    ''' <summary>
    ''' The order comes from ConfigItemComparer; an exception during sorting is caught and ignored.
    ''' </summary>
    Public Sub Sort()
        Dim configitemcomparer As New ConfigItemComparer
        Try
            MyBase.Sort(configitemcomparer)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-column table (Value, Text) with one row per item in list order; Text falls back
    ''' to Value when it is empty.
    ''' </summary>
    Public Function CreateDataTable() As System.Data.DataTable
        Dim r As Integer = 0
        Dim dt As New System.Data.DataTable
        dt.Columns.Add("Value")
        dt.Columns.Add("Text")
        For r = 0 To Me.Count - 1
            Dim item As ConfigItem = Me.Item(r)
            Dim row As System.Data.DataRow = dt.NewRow
            row("Value") = item.Value
            row("Text") = IIf(item.Text.Length > 0, item.Text, item.Value)
            dt.Rows.Add(row)
        Next
        Return dt
    End Function

    Public Function Find(ByVal value As String) As ConfigItem
        For Each item As ConfigItem In Me
            If item.Value = value Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Class ConfigItemComparer
        Implements IComparer(Of ConfigItem)

        Public Function Compare(ByVal x As ConfigItem, ByVal y As ConfigItem) As Integer Implements System.Collections.Generic.IComparer(Of ConfigItem).Compare
            ' Orders by each item's Text, or by its Value when it has no Text.
            Dim xs As String = x.Text
            If xs = "" Then
                xs = x.Value
            End If
            Dim ys As String = y.Text
            If ys = "" Then
                ys = y.Value
            End If
            ' String.Compare here is both culture-sensitive and case-sensitive.
            Return String.Compare(xs, ys)
        End Function
    End Class
End Class

''' <summary>
''' A single choice: the stored Value, an optional display Text, a description, and a flag marking
''' the preferred default.
''' </summary>
Public Class ConfigItem

    Private _Value As String
    Private _Text As String
    Private _Description As String
    Private _Default As Boolean

    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property [Default]() As Boolean
        Get
            Return _Default
        End Get
        Set(ByVal Value As Boolean)
            _Default = Value
        End Set
    End Property

    Public Sub New(ByVal value As String, Optional ByVal text As String = "", Optional ByVal description As String = "", Optional ByVal [default] As Boolean = False)
        _Value = value
        _Text = text
        _Description = description
        _Default = [default]
    End Sub

End Class
