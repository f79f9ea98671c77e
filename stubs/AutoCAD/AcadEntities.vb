' A plain stand-in for AutoCAD's blocks and entities, written for this project's calls.

#Region " Blocks "

''' <summary>
''' Keeps block definitions and their entities in memory lists. Each definition and entity writes
''' itself to an XElement through Save and rebuilds from one through Load, and CopyIn uses that same
''' XML to bring a definition and its nested definitions in from another document. Block references
''' hold only their definition's name and look the definition up for units, constant attributes and
''' extents. Moves go through Shift, so a reference's attributes move with its insertion point.
''' </summary>
Public Class AcadBlocks
    Inherits AcadCollection(Of AcadBlock)

    ' A block definition with its base point; an existing one of that name is returned as it is.
    Public Function Add(InsertionPoint As Object, Name As String) As AcadBlock
        Dim o = Find(Name)
        If o Is Nothing Then
            o = New AcadBlock With {.m_sName = Name, .Origin = InsertionPoint}
            o.Register(m_oDoc, Me)
            m_lst.Add(o)
        End If
        Return o
    End Function

    Friend Function NewBlock(xe As XElement) As AcadBlock
        Dim o As New AcadBlock
        o.Register(m_oDoc, Me, Id(xe))
        m_lst.Add(o)
        o.Load(xe)
        Return o
    End Function

    ' A copy of another drawing's definition with the nested ones missing here; one here is kept.
    Friend Function CopyIn(oBlock As AcadBlock) As AcadBlock
        If Find(oBlock.Name) IsNot Nothing Then Return Find(oBlock.Name)
        Dim xe = oBlock.Save
        xe.DescendantsAndSelf.Attributes("Handle").Remove()
        Dim o = NewBlock(xe)
        For Each r In o.m_lst.OfType(Of AcadBlockReference)
            Dim oNested = oBlock.m_oDoc.Blocks.Find(r.m_sName)
            If oNested IsNot Nothing Then CopyIn(oNested)
        Next
        Return o
    End Function
End Class

Public Class AcadBlock
    Inherits AcadCollection(Of AcadEntity)
    Friend m_sName As String
    Friend m_lstDyn As New List(Of AcadDynamicBlockReferenceProperty)
    Private m_dOrigin As Double() = {0, 0, 0}
    Private Const sPROPS As String = "Name,Origin,Units,Explodable"
    ' AcInsertUnits: 0 unitless, 1 inches, 2 feet, 3 miles, 4 millimetres, 5 centimetres, 6 metres.
    Public Property Units As Integer
    Public Property Explodable As Boolean = True
    Public ReadOnly Property IsXRef As Boolean

    Friend Function Save() As XElement
        Dim xe = <Block Handle=<%= Handle %> IsXRef=<%= IsXRef %>/>
        SaveProps(Me, sPROPS, xe)
        SaveDyn(m_lstDyn, xe)
        For Each o In m_lst
            xe.Add(o.Save)
        Next
        Return xe
    End Function

    Friend Sub Load(xe As XElement)
        LoadProps(Me, sPROPS, xe)
        _IsXRef = CBool(xe.@IsXRef)
        LoadDyn(m_lstDyn, xe)
        For Each x In xe.Elements.Where(Function(e) e.Name <> "Dyn")
            m_oDoc.NewEntity(x.Name.LocalName, Me, x)
        Next
    End Sub

    ' Renaming also renames the references, as they point at the definition.
    Public Property Name As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            For Each r In m_oDoc.m_dicObj.Values.OfType(Of AcadBlockReference)
                If String.Equals(r.m_sName, m_sName, StringComparison.OrdinalIgnoreCase) Then r.m_sName = value
            Next
            m_sName = value
        End Set
    End Property

    Public Property Origin As Object
        Get
            Return m_dOrigin.Clone
        End Get
        Set(value As Object)
            m_dOrigin = ToPt(value)
        End Set
    End Property

    Public ReadOnly Property Layout As AcadLayout
        Get
            Return m_oDoc.Layouts.m_lst.FirstOrDefault(Function(l) l.Block Is Me)
        End Get
    End Property

    Public ReadOnly Property IsLayout As Boolean
        Get
            Return Layout IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsDynamicBlock As Boolean
        Get
            Return m_lstDyn.Count > 0
        End Get
    End Property

    Friend Function Referenced() As Boolean
        Return m_oDoc.m_dicObj.Values.OfType(Of AcadBlockReference).Any(Function(r) String.Equals(r.m_sName, m_sName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' This library's own way to make a dynamic block: a property with its default value and the
    ''' values it allows (none for any), given to each reference inserted afterwards.
    ''' </summary>
    Public Sub AddDynamicProperty(PropertyName As String, Value As Object, AllowedValues As Object)
        m_lstDyn.Add(New AcadDynamicBlockReferenceProperty With {.PropertyName = PropertyName, .m_oValue = Value, .m_oAllowed = CType(AllowedValues, IEnumerable).Cast(Of Object).ToArray})
    End Sub

    Public Function AddLine(StartPoint As Object, EndPoint As Object) As AcadLine
        Dim o = m_oDoc.NewEntity("AcDbLine", Me)
        o.StartPoint = StartPoint : o.EndPoint = EndPoint
        Return o
    End Function

    Public Function AddText(TextString As String, InsertionPoint As Object, Height As Double) As AcadText
        Dim o = m_oDoc.NewEntity("AcDbText", Me)
        o.TextString = TextString : o.InsertionPoint = InsertionPoint : o.Height = Height
        Return o
    End Function

    ' Mode sums AcAttributeMode: 1 invisible, 2 constant, 4 verify, 8 preset.
    Public Function AddAttribute(Height As Double, Mode As Integer, Prompt As String, InsertionPoint As Object, Tag As String, Value As String) As AcadAttribute
        Dim o = m_oDoc.NewEntity("AcDbAttributeDefinition", Me)
        o.Height = Height : o.Mode = Mode : o.PromptString = Prompt : o.InsertionPoint = InsertionPoint : o.TagString = Tag : o.TextString = Value
        Return o
    End Function

    ''' <summary>
    ''' A reference to the definition Name, with an attribute (its default value) for each of the
    ''' definition's attributes that is not constant, and the definition's dynamic properties.
    ''' </summary>
    Public Function InsertBlock(InsertionPoint As Object, Name As String, Xscale As Double, Yscale As Double, Zscale As Double, Rotation As Double) As AcadBlockReference
        ' Name is only looked up among this document's definitions. AutoCAD's InsertBlock also
        ' accepts the path of a drawing file and inserts that drawing as a block, which this stub
        ' does not do.
        Dim oDef = m_oDoc.Blocks(Name)
        Dim r As AcadBlockReference = m_oDoc.NewEntity("AcDbBlockReference", Me)
        r.m_sName = oDef.Name : r.InsertionPoint = InsertionPoint
        r.XScaleFactor = Xscale : r.YScaleFactor = Yscale : r.ZScaleFactor = Zscale : r.Rotation = Rotation
        For Each d In oDef.m_lst.OfType(Of AcadAttribute).Where(Function(a) Not a.Constant)
            Dim a = m_oDoc.NewEntity("AcDbAttribute", r)
            a.TagString = d.TagString : a.TextString = d.TextString : a.Layer = d.Layer
            a.Height = d.Height * Math.Abs(Yscale) : a.InsertionPoint = r.Xf(d.InsertionPoint, oDef)
        Next
        For Each p In oDef.m_lstDyn
            r.m_lstDyn.Add(New AcadDynamicBlockReferenceProperty With {.PropertyName = p.PropertyName, .m_oValue = p.m_oValue, .m_oAllowed = p.m_oAllowed})
        Next
        Return r
    End Function

    Public Overrides Sub Delete()
        If IsLayout OrElse Referenced() Then Fail("The block is referenced.")
        MyBase.Delete()
    End Sub
End Class

#End Region

#Region " Entities "

Public MustInherit Class AcadEntity
    Inherits AcadObject
    Friend m_sObjectName As String
    Friend m_dicX As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)
    Public Property Layer As String = "0"
    Public Property Color As Integer = 256
    Public Property Linetype As String = "ByLayer"
    Public Property LinetypeScale As Double = 1
    Public Property Lineweight As Integer = -1
    Public Property PlotStyleName As String = "ByLayer"
    Public Property Visible As Boolean = True

    Public ReadOnly Property ObjectName As String
        Get
            Return m_sObjectName
        End Get
    End Property

    ' The properties the file keeps, those the entity has.
    Private Const sPROPS As String = "Layer,Color,Linetype,LinetypeScale,Lineweight,PlotStyleName,Visible,StartPoint,EndPoint,TextString,Height,InsertionPoint,TagString,PromptString,Mode,Rotation,XScaleFactor,YScaleFactor,ZScaleFactor"

    Friend MustOverride Function Pts() As List(Of Double())

    Friend MustOverride Sub Shift(d As Double())

    Friend Overridable Function Save() As XElement
        Dim xe As New XElement(m_sObjectName, New XAttribute("Handle", Handle))
        SaveProps(Me, sPROPS, xe)
        For Each a In m_dicX.Values
            For i As Integer = 0 To a(0).Length - 1
                xe.Add(<x c=<%= a(0)(i) %>><%= Fmt(a(1)(i)) %></x>)
            Next
        Next
        Return xe
    End Function

    Friend Overridable Sub Load(xe As XElement)
        LoadProps(Me, sPROPS, xe)
        Dim lstT As New List(Of Short), lstV As New List(Of Object)
        For Each x In xe.<x>.Concat({<x c="1001"/>})
            Dim c = CShort(x.@c)
            If c = 1001 AndAlso lstT.Count > 0 Then SetXData(lstT.ToArray, lstV.ToArray) : lstT.Clear() : lstV.Clear()
            lstT.Add(c)
            lstV.Add(If(c >= 1010 AndAlso c <= 1013, StrPt(x.Value), If(c >= 1040 AndAlso c <= 1042, Double.Parse(x.Value, ci), If(c = 1070, CShort(x.Value), If(c = 1071, CInt(x.Value), CObj(x.Value))))))
        Next
    End Sub

    ' Replaces the data of the application the first item (type 1001) names; the name alone removes it.
    Public Sub SetXData(XDataType As Object, XDataValue As Object)
        If CInt(XDataType(0)) <> 1001 Then Fail("Invalid input: XData must begin with 1001.")
        Dim n = UBound(XDataType)
        Dim t(n) As Short, v(n) As Object
        For i As Integer = 0 To n
            t(i) = CShort(XDataType(i))
            v(i) = If(IsArray(XDataValue(i)), ToPt(XDataValue(i)), XDataValue(i))
        Next
        m_dicX.Remove(CStr(v(0)))
        If n > 0 Then m_dicX(CStr(v(0))) = {t, v}
    End Sub

    ' The data of AppName, or of every application when AppName is ""; Nothing when there is none.
    Public Sub GetXData(AppName As String, ByRef XDataType As Object, ByRef XDataValue As Object)
        Dim lst = m_dicX.Where(Function(kv) AppName = "" OrElse String.Equals(kv.Key, AppName, StringComparison.OrdinalIgnoreCase)).Select(Function(kv) kv.Value).ToList
        XDataType = Nothing : XDataValue = Nothing
        If lst.Count = 0 Then Return
        XDataType = lst.SelectMany(Function(a) CType(a(0), Short())).ToArray
        XDataValue = lst.SelectMany(Function(a) CType(a(1), Object())).ToArray
    End Sub

    Public Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
        Dim d = Box(Pts)
        If d Is Nothing Then Fail("Null extents.")
        MinPoint = d(0) : MaxPoint = d(1)
    End Sub

    Public Sub Move(FromPoint As Object, ToPoint As Object)
        Dim f = ToPt(FromPoint), t = ToPt(ToPoint)
        Shift({t(0) - f(0), t(1) - f(1), t(2) - f(2)})
    End Sub

    Friend Shared Function Add(p As Double(), d As Double()) As Double()
        Return {p(0) + d(0), p(1) + d(1), p(2) + d(2)}
    End Function
End Class

Public Class AcadLine
    Inherits AcadEntity
    Private m_dStart As Double() = {0, 0, 0}, m_dEnd As Double() = {0, 0, 0}

    Public Property StartPoint As Object
        Get
            Return m_dStart.Clone
        End Get
        Set(value As Object)
            m_dStart = ToPt(value)
        End Set
    End Property

    Public Property EndPoint As Object
        Get
            Return m_dEnd.Clone
        End Get
        Set(value As Object)
            m_dEnd = ToPt(value)
        End Set
    End Property

    Friend Overrides Function Pts() As List(Of Double())
        Return New List(Of Double()) From {m_dStart, m_dEnd}
    End Function

    Friend Overrides Sub Shift(d As Double())
        m_dStart = Add(m_dStart, d) : m_dEnd = Add(m_dEnd, d)
    End Sub
End Class

Public Class AcadText
    Inherits AcadEntity
    Private m_dIns As Double() = {0, 0, 0}
    Public Property TextString As String = ""
    Public Property Height As Double

    Public Property InsertionPoint As Object
        Get
            Return m_dIns.Clone
        End Get
        Set(value As Object)
            m_dIns = ToPt(value)
        End Set
    End Property

    ' Each character is taken as a square of the text height.
    Friend Overrides Function Pts() As List(Of Double())
        Return New List(Of Double()) From {m_dIns, Add(m_dIns, {Height * TextString.Length, Height, 0})}
    End Function

    Friend Overrides Sub Shift(d As Double())
        m_dIns = Add(m_dIns, d)
    End Sub
End Class

Public Class AcadAttributeReference
    Inherits AcadText
    Public Property TagString As String = ""
End Class

Public Class AcadAttribute
    Inherits AcadAttributeReference
    Public Property PromptString As String = ""
    Public Property Mode As Integer

    Public ReadOnly Property Constant As Boolean
        Get
            Return (Mode And 2) <> 0
        End Get
    End Property
End Class

Public Class AcadBlockReference
    Inherits AcadEntity
    Friend m_sName As String
    Friend m_lstAtt As New List(Of AcadAttributeReference)
    Friend m_lstDyn As New List(Of AcadDynamicBlockReferenceProperty)
    Private m_dIns As Double() = {0, 0, 0}
    Private Shared ReadOnly m_sUnits As String() = {"Unitless", "Inches", "Feet", "Miles", "Millimeters", "Centimeters", "Meters"}
    Private Shared ReadOnly m_dUnitMM As Double() = {1, 25.4, 304.8, 1609344, 1, 10, 1000}
    Public Property Rotation As Double
    Public Property XScaleFactor As Double = 1
    Public Property YScaleFactor As Double = 1
    Public Property ZScaleFactor As Double = 1

    Friend Overrides Function Save() As XElement
        Dim xe = MyBase.Save
        xe.@Block = m_sName
        SaveDyn(m_lstDyn, xe)
        For Each a In m_lstAtt
            xe.Add(a.Save)
        Next
        Return xe
    End Function

    Friend Overrides Sub Load(xe As XElement)
        MyBase.Load(xe)
        m_sName = xe.@Block
        LoadDyn(m_lstDyn, xe)
        For Each x In xe.<AcDbAttribute>
            m_oDoc.NewEntity("AcDbAttribute", Me, x)
        Next
    End Sub

    Friend Overrides Function Items() As IList
        Return m_lstAtt
    End Function

    Private Function Def() As AcadBlock
        Return m_oDoc.Blocks.Find(m_sName)
    End Function

    ' Setting the name makes this a reference to another existing definition.
    Public Property Name As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            m_sName = m_oDoc.Blocks(value).Name
        End Set
    End Property

    Public ReadOnly Property EffectiveName As String
        Get
            ' This is always the same as Name here. In AutoCAD, a dynamic block reference whose
            ' properties were changed points at an anonymous definition, and then EffectiveName
            ' gives the original block's name while Name does not.
            Return m_sName
        End Get
    End Property

    ' Moving the insertion point moves the attributes with it.
    Public Property InsertionPoint As Object
        Get
            Return m_dIns.Clone
        End Get
        Set(value As Object)
            Dim p = ToPt(value)
            Shift({p(0) - m_dIns(0), p(1) - m_dIns(1), p(2) - m_dIns(2)})
        End Set
    End Property

    Public ReadOnly Property XEffectiveScaleFactor As Double
        Get
            Return XScaleFactor
        End Get
    End Property

    Public ReadOnly Property YEffectiveScaleFactor As Double
        Get
            Return YScaleFactor
        End Get
    End Property

    Public ReadOnly Property ZEffectiveScaleFactor As Double
        Get
            Return ZScaleFactor
        End Get
    End Property

    Public ReadOnly Property InsUnits As String
        Get
            Return m_sUnits(Def.Units)
        End Get
    End Property

    ' From the definition's units to the drawing's INSUNITS; 1 when either is unitless.
    Public ReadOnly Property InsUnitsFactor As Double
        Get
            Dim iTo = CInt(m_oDoc.GetVariable("INSUNITS"))
            Return If(Def.Units = 0 OrElse iTo = 0, 1, m_dUnitMM(Def.Units) / m_dUnitMM(iTo))
        End Get
    End Property

    Public ReadOnly Property HasAttributes As Boolean
        Get
            Return m_lstAtt.Count > 0
        End Get
    End Property

    Public Function GetAttributes() As Object
        Return m_lstAtt.Cast(Of Object).ToArray
    End Function

    Public Function GetConstantAttributes() As Object
        Return Def.m_lst.OfType(Of AcadAttribute).Where(Function(a) a.Constant).Cast(Of Object).ToArray
    End Function

    Public ReadOnly Property IsDynamicBlock As Boolean
        Get
            Return m_lstDyn.Count > 0
        End Get
    End Property

    Public Function GetDynamicBlockProperties() As Object
        Return m_lstDyn.Cast(Of Object).ToArray
    End Function

    Friend Function Xf(oPoint As Object, oDef As AcadBlock) As Double()
        Dim p = ToPt(oPoint), o = ToPt(oDef.Origin)
        Dim x = (p(0) - o(0)) * XScaleFactor, y = (p(1) - o(1)) * YScaleFactor
        Return {m_dIns(0) + x * Math.Cos(Rotation) - y * Math.Sin(Rotation), m_dIns(1) + x * Math.Sin(Rotation) + y * Math.Cos(Rotation), m_dIns(2) + (p(2) - o(2)) * ZScaleFactor}
    End Function

    ' The definition's entities placed here (attribute definitions only when constant), and the attributes.
    Friend Overrides Function Pts() As List(Of Double())
        Dim lst As New List(Of Double()), oDef = Def()
        If oDef IsNot Nothing Then
            For Each e In oDef.m_lst.Where(Function(x) Not TypeOf x Is AcadAttribute OrElse CType(x, AcadAttribute).Constant)
                lst.AddRange(e.Pts.Select(Function(p) Xf(p, oDef)))
            Next
        End If
        lst.AddRange(m_lstAtt.SelectMany(Function(a) a.Pts))
        Return lst
    End Function

    Friend Overrides Sub Shift(d As Double())
        m_dIns = Add(m_dIns, d)
        m_lstAtt.ForEach(Sub(a) a.Shift(d))
    End Sub
End Class

' A dynamic property of a block reference; Value takes only AllowedValues when some are given.
Public Class AcadDynamicBlockReferenceProperty
    Friend m_oValue As Object
    Friend m_oAllowed As Object()
    Public Property PropertyName As String
    ''' <summary>
    ''' Nothing in this stub sets this, so it is always False, whereas AutoCAD reports True for some
    ''' dynamic properties.
    ''' </summary>
    Public ReadOnly Property [ReadOnly] As Boolean

    Public Property Value As Object
        Get
            Return m_oValue
        End Get
        Set(value As Object)
            If m_oAllowed.Length > 0 AndAlso Not m_oAllowed.Any(Function(a) Fmt(a) = Fmt(value)) Then Fail("Invalid input: " & Fmt(value))
            m_oValue = value
        End Set
    End Property

    Public ReadOnly Property AllowedValues As Object
        Get
            Return m_oAllowed.Clone
        End Get
    End Property
End Class

#End Region
