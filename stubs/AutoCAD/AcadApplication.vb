' A plain stand-in for AutoCAD's ActiveX object model, written for this project's calls. A drawing
' is kept as this library's own XML under its *.dwg name; plots are written as text records.
Imports System.Globalization

#Region " Helpers "

Friend Module modAcad
    Friend ReadOnly ci As CultureInfo = CultureInfo.InvariantCulture

    ' -2145386493 is AutoCAD's "Invalid input".
    Friend Sub Fail(sMessage As String)
        Throw New Runtime.InteropServices.COMException(sMessage, -2145386493)
    End Sub

    Friend Function ToPt(oPoint As Object, Optional iSize As Integer = 3) As Double()
        Dim d(iSize - 1) As Double
        For i As Integer = 0 To Math.Min(iSize - 1, UBound(oPoint))
            d(i) = CDbl(oPoint(i))
        Next
        Return d
    End Function

    Friend Function StrPt(s As String) As Double()
        Return s.Split(","c).Select(Function(x) Double.Parse(x, ci)).ToArray
    End Function

    Friend Function Fmt(o As Object) As String
        If TypeOf o Is Double() Then Return String.Join(",", CType(o, Double()).Select(Function(d) d.ToString("R", ci)))
        Return Convert.ToString(o, ci)
    End Function

    Friend Function Id(xe As XElement) As Long
        Return If(xe Is Nothing, 0, Convert.ToInt64(xe.@Handle, 16))
    End Function

    ' Writes the listed properties the object has as attributes of xe.
    Friend Sub SaveProps(o As Object, sList As String, xe As XElement)
        For Each s As String In sList.Split(","c)
            If o.GetType.GetProperty(s) Is Nothing Then Continue For
            xe.SetAttributeValue(s, Fmt(CallByName(o, s, CallType.Get)))
        Next
    End Sub

    ' Reads the listed properties back; a property typed Object holds a point.
    Friend Sub LoadProps(o As Object, sList As String, xe As XElement)
        For Each s As String In sList.Split(","c)
            Dim p = o.GetType.GetProperty(s)
            If p Is Nothing OrElse xe.Attribute(s) Is Nothing Then Continue For
            p.SetValue(o, If(p.PropertyType Is GetType(Object), StrPt(xe.Attribute(s).Value), Convert.ChangeType(xe.Attribute(s).Value, p.PropertyType, ci)), Nothing)
        Next
    End Sub

    ' The lower left and upper right corners around the points, or Nothing when there are none.
    Friend Function Box(lstPts As List(Of Double())) As Double()()
        If lstPts.Count = 0 Then Return Nothing
        Dim dMin = CType(lstPts(0).Clone, Double()), dMax = CType(lstPts(0).Clone, Double())
        For Each p In lstPts
            For i As Integer = 0 To 2
                dMin(i) = Math.Min(dMin(i), p(i)) : dMax(i) = Math.Max(dMax(i), p(i))
            Next
        Next
        Return {dMin, dMax}
    End Function

    Friend Sub SaveDyn(lst As List(Of AcadDynamicBlockReferenceProperty), xe As XElement)
        For Each p In lst
            xe.Add(<Dyn PropertyName=<%= p.PropertyName %> Value=<%= Fmt(p.m_oValue) %> AllowedValues=<%= String.Join("|", p.m_oAllowed.Select(AddressOf Fmt)) %>/>)
        Next
    End Sub

    ' Values that read as numbers come back as Double.
    Friend Sub LoadDyn(lst As List(Of AcadDynamicBlockReferenceProperty), xe As XElement)
        Dim fVal As Func(Of String, Object) = Function(s) If(Double.TryParse(s, NumberStyles.Float, ci, Nothing), CObj(Double.Parse(s, ci)), s)
        For Each x In xe.<Dyn>
            lst.Add(New AcadDynamicBlockReferenceProperty With {.PropertyName = x.@PropertyName, .m_oValue = fVal(x.@Value),
                    .m_oAllowed = If(x.@AllowedValues = "", New Object() {}, x.@AllowedValues.Split("|"c).Select(fVal).ToArray)})
        Next
    End Sub
End Module

#End Region

#Region " Application and collections "

<Runtime.InteropServices.ProgId("AutoCAD.Application")>
Public Class AcadApplication
    Friend Shared ReadOnly m_oDocs As New AcadDocuments

    ' The drawings open when AutoCAD starts: ACAD_STANDIN_DRAWINGS, separated by IO.Path.PathSeparator,
    ' opened in that order; the last one is active.
    Shared Sub New()
        For Each sPath In (Environment.GetEnvironmentVariable("ACAD_STANDIN_DRAWINGS") & "").Split({IO.Path.PathSeparator}, StringSplitOptions.RemoveEmptyEntries)
            m_oDocs.Open(sPath)
        Next
    End Sub

    Public ReadOnly Property Documents As AcadDocuments = m_oDocs

    Public ReadOnly Property ActiveDocument As AcadDocument
        Get
            If m_oDocs.m_oActive Is Nothing Then Fail("No document is open.")
            Return m_oDocs.m_oActive
        End Get
    End Property
End Class

Public MustInherit Class AcadObject
    Friend m_oDoc As AcadDocument
    Friend m_oOwner As AcadObject
    Public ReadOnly Property ObjectID As Long

    Public ReadOnly Property Handle As String
        Get
            Return Hex(ObjectID)
        End Get
    End Property

    Public ReadOnly Property OwnerID As Long
        Get
            Return m_oOwner.ObjectID
        End Get
    End Property

    Friend Sub Register(oDoc As AcadDocument, oOwner As AcadObject, Optional lID As Long = 0)
        m_oDoc = oDoc : m_oOwner = oOwner
        If lID = 0 Then lID = oDoc.m_lNext + 1
        oDoc.m_lNext = Math.Max(oDoc.m_lNext, lID)
        _ObjectID = lID
        oDoc.m_dicObj(lID) = Me
    End Sub

    Friend Overridable Function Items() As IList
        Return Nothing
    End Function

    Public Overridable Sub Delete()
        If Items() IsNot Nothing Then
            For Each o As AcadObject In Items().Cast(Of AcadObject).ToArray
                o.Delete()
            Next
        End If
        m_oOwner.Items.Remove(Me)
        m_oDoc.m_dicObj.Remove(ObjectID)
    End Sub
End Class

Public Class AcadCollection(Of T)
    Inherits AcadObject
    Implements IEnumerable
    Friend m_lst As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return m_lst.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As T
        Get
            If Not TypeOf Index Is String Then Return m_lst(CInt(Index))
            Dim o = Find(Index)
            If o Is Nothing Then Fail("Key not found: " & Index)
            Return o
        End Get
    End Property

    Friend Function Find(sName As String) As T
        For Each o As Object In m_lst
            If String.Equals(o.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return o
        Next
        Return Nothing
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_lst.ToArray.GetEnumerator
    End Function

    Friend Overrides Function Items() As IList
        Return m_lst
    End Function
End Class

Public Class AcadDocuments
    Inherits AcadCollection(Of AcadDocument)
    Friend m_oActive As AcadDocument
    Private m_iNew As Integer

    Public Function Add() As AcadDocument
        m_iNew += 1
        Dim oDoc As New AcadDocument
        oDoc.SetPath("Drawing" & m_iNew & ".dwg", False)
        oDoc.NewDrawing()
        m_lst.Add(oDoc)
        oDoc.Activate()
        Return oDoc
    End Function

    ' A drawing already open is read again as another document.
    Public Function Open(Name As String, Optional [ReadOnly] As Boolean = False) As AcadDocument
        Dim oDoc As New AcadDocument With {.m_bReadOnly = [ReadOnly]}
        Try
            oDoc.Load(XElement.Load(Name))
        Catch ex As Exception
            Fail("Cannot open drawing " & Name & ": " & ex.Message)
        End Try
        oDoc.SetPath(Name)
        m_lst.Add(oDoc)
        oDoc.Activate()
        Return oDoc
    End Function
End Class

#End Region

#Region " Document "

Public Class AcadDocument
    Inherits AcadObject
    Friend m_dicObj As New Dictionary(Of Long, Object)
    Friend m_lNext As Long
    Friend m_bReadOnly As Boolean
    Private ReadOnly m_dicVars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private m_oActive, m_oLastPaper As AcadLayout
    Public ReadOnly Property Name As String
    ' "" while the drawing was never saved.
    Public ReadOnly Property FullName As String = ""
    Public ReadOnly Property Layouts As New AcadLayouts
    Public ReadOnly Property Blocks As New AcadBlocks
    Public ReadOnly Property PlotConfigurations As New AcadPlotConfigurations
    Public ReadOnly Property SelectionSets As New AcadSelectionSets
    Public ReadOnly Property Plot As New AcadPlot
    Public ReadOnly Property Application As New AcadApplication

    Public Sub New()
        For Each o As AcadObject In New AcadObject() {Layouts, Blocks, PlotConfigurations, SelectionSets, Plot}
            o.m_oDoc = Me : o.m_oOwner = Me
        Next
    End Sub

    Friend Sub SetPath(sFull As String, Optional bSaved As Boolean = True)
        _FullName = If(bSaved, sFull, "")
        _Name = sFull.Substring(sFull.LastIndexOfAny({"/"c, "\"c}) + 1)
    End Sub

    Friend Sub NewDrawing()
        ActiveLayout = Layouts.NewLayout("Model", Blocks.Add(New Double() {0, 0, 0}, "*Model_Space"), True, Nothing)
        Layouts.Add("Layout1")
        Layouts.Add("Layout2")
        For Each s As String In "INSUNITS=1,PSTYLEMODE=1,MEASUREMENT=0,LUNITS=2,LUPREC=4,AUNITS=0,PSLTSCALE=1,PSTYLEPOLICY=1,PLOTROTMODE=2,LWDISPLAY=0".Split(","c)
            m_dicVars(s.Split("="c)(0)) = CShort(s.Split("="c)(1))
        Next
        m_dicVars("LTSCALE") = 1.0 : m_dicVars("DIMSCALE") = 1.0 : m_dicVars("TEXTSIZE") = 0.2 : m_dicVars("CLAYER") = "0" : m_dicVars("TEXTSTYLE") = "Standard"
        m_dicVars("LIMMIN") = New Double() {0, 0} : m_dicVars("LIMMAX") = New Double() {12, 9} : m_dicVars("INSBASE") = New Double() {0, 0, 0}
    End Sub

    Public Sub Activate()
        AcadApplication.m_oDocs.m_oActive = Me
    End Sub

    Public Sub Close(SaveChanges As Boolean, Optional FileName As String = "")
        If SaveChanges Then
            If FileName <> "" Then SaveAs(FileName) Else Save()
        End If
        With AcadApplication.m_oDocs
            .m_lst.Remove(Me)
            If .m_oActive Is Me Then .m_oActive = .m_lst.LastOrDefault
        End With
    End Sub

    Public Sub Save()
        If FullName = "" OrElse m_bReadOnly Then Fail("Drawing cannot be saved under its own name.")
        Write()
    End Sub

    Public Sub SaveAs(FullFileName As String)
        If Not FullFileName.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then FullFileName &= ".dwg"
        SetPath(FullFileName)
        m_bReadOnly = False
        Write()
    End Sub

    Private Sub Write()
        Dim xe = <AcadDrawing Active=<%= m_oActive.Name %>/>
        For Each kv In m_dicVars
            xe.Add(<v n=<%= kv.Key %> t=<%= kv.Value.GetType.Name %>><%= Fmt(kv.Value) %></v>)
        Next
        For Each o In Blocks.m_lst
            xe.Add(o.Save)
        Next
        For Each o In Layouts.m_lst.Cast(Of AcadPlotConfiguration).Concat(PlotConfigurations.m_lst)
            xe.Add(o.Save)
        Next
        xe.Save(FullName)
    End Sub

    Friend Sub Load(xe As XElement)
        If xe.Name <> "AcadDrawing" Then Fail("Not a drawing file.")
        For Each x In xe.<v>
            m_dicVars(x.@n) = If(x.@t = "Double[]", StrPt(x.Value), Convert.ChangeType(x.Value, Type.GetType("System." & x.@t), ci))
        Next
        For Each x In xe.<Block>
            Blocks.NewBlock(x)
        Next
        For Each x In xe.<Layout>
            Layouts.NewLayout(x.@Name, Blocks(x.@Block), CBool(x.@ModelType), x)
        Next
        For Each x In xe.<PlotConfiguration>
            PlotConfigurations.NewConfig(x.@Name, CBool(x.@ModelType), x)
        Next
        ActiveLayout = Layouts(xe.@Active)
    End Sub

    Friend Function NewEntity(sObjectName As String, oOwner As AcadObject, Optional xe As XElement = Nothing) As Object
        Dim o As AcadEntity
        Select Case sObjectName
            Case "AcDbLine" : o = New AcadLine
            Case "AcDbText" : o = New AcadText
            Case "AcDbAttribute" : o = New AcadAttributeReference
            Case "AcDbAttributeDefinition" : o = New AcadAttribute
            Case "AcDbBlockReference" : o = New AcadBlockReference
            Case Else : Fail("Unknown entity " & sObjectName) : Return Nothing
        End Select
        o.m_sObjectName = sObjectName
        o.Register(Me, oOwner, Id(xe))
        oOwner.Items.Add(o)
        If xe IsNot Nothing Then o.Load(xe)
        Return o
    End Function

    Public Property ActiveLayout As AcadLayout
        Get
            Return m_oActive
        End Get
        Set(value As AcadLayout)
            m_oActive = value
            If Not value.ModelType Then m_oLastPaper = value
        End Set
    End Property

    ' 1 (acModelSpace) while the Model tab is active, 0 (acPaperSpace) on a paper layout.
    Public Property ActiveSpace As Integer
        Get
            Return If(m_oActive.ModelType, 1, 0)
        End Get
        Set(value As Integer)
            If value = 1 Then
                ActiveLayout = ModelSpace.Layout
            ElseIf m_oActive.ModelType Then
                ActiveLayout = PaperSpace.Layout
            End If
        End Set
    End Property

    Public ReadOnly Property ModelSpace As AcadBlock
        Get
            Return Layouts.m_lst.First(Function(l) l.ModelType).Block
        End Get
    End Property

    ' The block of the active paper layout, or of the last one active.
    Public ReadOnly Property PaperSpace As AcadBlock
        Get
            If m_oLastPaper Is Nothing Then m_oLastPaper = Layouts.m_lst.Where(Function(l) Not l.ModelType).OrderBy(Function(l) l.TabOrder).First
            Return m_oLastPaper.Block
        End Get
    End Property

    Public Function GetVariable(Name As String) As Object
        Select Case Name.ToUpper
            Case "DWGNAME" : Return _Name
            Case "DWGPREFIX"
                ' A drawing never saved answers with the current folder.
                If FullName = "" Then Return Environment.CurrentDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                Return FullName.Substring(0, FullName.Length - _Name.Length)
            Case "CTAB" : Return m_oActive.Name
            Case "TILEMODE" : Return CShort(ActiveSpace)
            ' ACADVER is a fixed string in this stub, whereas AutoCAD reports the version that is
            ' actually running.
            Case "ACADVER" : Return "24.1s"
            Case "EXTMIN", "EXTMAX"
                Dim d = Box(ModelSpace.m_lst.SelectMany(Function(e) e.Pts).ToList)
                If d Is Nothing Then d = {New Double() {1.0E+20, 1.0E+20, 1.0E+20}, New Double() {-1.0E+20, -1.0E+20, -1.0E+20}}
                Return d(If(Name.ToUpper = "EXTMIN", 0, 1))
        End Select
        If Not m_dicVars.ContainsKey(Name) Then Fail("Error getting system variable " & Name)
        Dim o = m_dicVars(Name)
        Return If(TypeOf o Is Double(), CType(o, Double()).Clone, o)
    End Function

    Public Sub SetVariable(Name As String, Value As Object)
        If Not m_dicVars.ContainsKey(Name) Then Fail("Error setting system variable " & Name)
        Dim o = m_dicVars(Name)
        m_dicVars(Name) = If(TypeOf o Is Double(), ToPt(Value, CType(o, Double()).Length), Convert.ChangeType(Value, o.GetType, ci))
    End Sub

    ' Copies block definitions of another drawing into Owner, its Blocks (AcadBlocks.CopyIn).
    Public Function CopyObjects(Objects As Object, Owner As AcadBlocks) As Object
        ' Here every item must be a block definition and the owner must be a Blocks collection,
        ' otherwise the cast fails. AutoCAD's CopyObjects copies any objects into any owner.
        Return CType(Objects, IEnumerable).Cast(Of AcadBlock).Select(Function(b) Owner.CopyIn(b)).Cast(Of Object).ToArray
    End Function

    Friend Function AllEntities() As List(Of AcadEntity)
        Return Layouts.m_lst.SelectMany(Function(l) l.Block.m_lst).ToList
    End Function

    ''' <summary>
    ''' Writes FileName.Extension listing the exported entities, one a line. EPS and DXF export the
    ''' whole drawing and ignore the selection set; WMF, SAT and BMP need a selection.
    ''' </summary>
    Public Sub Export(FileName As String, Extension As String, SelectionSet As AcadSelectionSet)
        Dim sExt = Extension.TrimStart("."c).ToLower
        If Not {"wmf", "sat", "eps", "dxf", "bmp"}.Contains(sExt) Then Fail("Invalid input: " & Extension)
        Dim lst = If(sExt = "eps" OrElse sExt = "dxf", AllEntities(), SelectionSet.m_lst)
        If lst.Count = 0 Then Fail("The selection set is empty.")
        IO.File.WriteAllLines(FileName & "." & sExt, lst.Select(Function(e) e.ObjectName & " " & e.Handle & " " & e.Layer))
    End Sub

    ' Deletes, pass after pass, the unreferenced block definitions that are not layouts.
    Public Sub PurgeAll()
        ' This stub purges only block definitions. AutoCAD's PurgeAll also removes unused layers,
        ' linetypes, text styles and other named objects.
        Do
            Dim lst = Blocks.m_lst.Where(Function(b) Not b.IsLayout AndAlso Not b.Referenced).ToList
            If lst.Count = 0 Then Exit Do
            lst.ForEach(Sub(b) b.Delete())
        Loop
    End Sub

    ' Finds block references to missing definitions and, with FixErr, deletes them.
    Public Sub AuditInfo(FixErr As Boolean)
        ' The only audit here is for block references whose definition is missing. AutoCAD's
        ' AuditInfo checks the whole drawing database.
        Dim lst = m_dicObj.Values.OfType(Of AcadBlockReference).Where(Function(r) Blocks.Find(r.Name) Is Nothing).ToList
        If FixErr Then lst.ForEach(Sub(r) r.Delete())
    End Sub
End Class

#End Region

#Region " Plotting "

Public Class AcadPlot
    Inherits AcadObject
    Public Property NumberOfCopies As Integer = 1

    ' Appends the record to AcadPlot.log in the folder ACAD_STANDIN_PLOTLOG_DIR names (else temp).
    Public Function PlotToDevice() As Boolean
        ' This stub takes no plot configuration argument, unlike AutoCAD's optional one, and it
        ' always returns True without sending anything to a device.
        Dim sDir = Environ("ACAD_STANDIN_PLOTLOG_DIR")
        IO.File.AppendAllText(IO.Path.Combine(If(sDir = "", IO.Path.GetTempPath, sDir), "AcadPlot.log"), Record() & vbLf)
        Return True
    End Function

    Public Function PlotToFile(PlotFile As String) As Boolean
        IO.File.WriteAllText(PlotFile, Record())
        Return True
    End Function

    Private Function Record() As String
        Dim oLayout = m_oDoc.ActiveLayout
        Return "Drawing=" & m_oDoc.FullName & ";Layout=" & oLayout.Name & ";Copies=" & NumberOfCopies & ";" & String.Join(";", AcadPlotConfiguration.sPROPS.Split(","c).Select(Function(s) s & "=" & Fmt(CallByName(oLayout, s, CallType.Get))))
    End Function
End Class

Public Class AcadPlotConfigurations
    Inherits AcadCollection(Of AcadPlotConfiguration)

    Public Function Add(Name As String, Optional ModelType As Boolean = False) As AcadPlotConfiguration
        Return NewConfig(Name, ModelType, Nothing)
    End Function

    Friend Function NewConfig(sName As String, bModel As Boolean, xe As XElement) As AcadPlotConfiguration
        Dim o = Find(sName)
        If o IsNot Nothing Then Return o
        o = New AcadPlotConfiguration
        o.Init(sName, bModel)
        o.Register(m_oDoc, Me, Id(xe))
        m_lst.Add(o)
        If xe IsNot Nothing Then LoadProps(o, AcadPlotConfiguration.sPROPS, xe)
        Return o
    End Function
End Class

Public Class AcadPlotConfiguration
    Inherits AcadObject
    ' The plot settings that CopyFrom copies, the file keeps and a plot record lists.
    Friend Const sPROPS As String = "ConfigName,CanonicalMediaName,PaperUnits,PlotRotation,PlotType,UseStandardScale,StandardScale,CenterPlot,PlotOrigin,StyleSheet,PlotWithPlotStyles"
    ' Each plot device ("names>media") with its media, canonical name to paper size in millimetres.
    Private Const sDEVICES As String = "DWG To PDF.pc3>ANSI_full_bleed_A_(8.50_x_11.00_Inches)=215.9,279.4;ANSI_full_bleed_B_(11.00_x_17.00_Inches)=279.4,431.8;ISO_full_bleed_A4_(210.00_x_297.00_MM)=210,297;ISO_full_bleed_A3_(297.00_x_420.00_MM)=297,420|" &
        "Office Laser Printer,DWG To BMP,DWG To DXF,DWG To EPS,DWG To SAT,DWG To WMF>Letter=215.9,279.4;Legal=215.9,355.6;A4=210,297;A3=297,420"
    ''' <summary>
    ''' In this stub the plot devices and their media come from the fixed sDEVICES list. AutoCAD
    ''' builds these lists from the installed plotter configurations and system printers.
    ''' </summary>
    Private Shared ReadOnly m_dicDevices As New Dictionary(Of String, Dictionary(Of String, Double()))
    ''' <summary>
    ''' The plot style tables are a fixed list here, while AutoCAD reads them from its plot styles
    ''' folder.
    ''' </summary>
    Private Shared ReadOnly m_sStyles As Object() = {"acad.ctb", "monochrome.ctb", "Grayscale.ctb", "acad.stb", "monochrome.stb"}
    Private m_sConfig, m_sMedia As String
    Private m_sStyle As String = ""
    Private m_iUnits, m_iType, m_iScale As Integer
    Private m_iRotation As Integer = 1
    Private m_dOrigin As Double() = {0, 0}
    Public Property Name As String
    Public ReadOnly Property ModelType As Boolean
    Public Property UseStandardScale As Boolean = True
    Public Property CenterPlot As Boolean
    Public Property PlotWithPlotStyles As Boolean = True

    Shared Sub New()
        For Each s As String In sDEVICES.Split("|"c)
            Dim dic As New Dictionary(Of String, Double())
            For Each m As String In s.Split(">"c)(1).Split(";"c)
                dic(m.Split("="c)(0)) = StrPt(m.Split("="c)(1))
            Next
            For Each d As String In s.Split(">"c)(0).Split(","c)
                m_dicDevices(d) = dic
            Next
        Next
    End Sub

    Friend Sub Init(sName As String, bModel As Boolean)
        Name = sName : _ModelType = bModel
        ConfigName = "DWG To PDF.pc3"
        m_iType = If(bModel, 0, 5) : m_iScale = If(bModel, 0, 16)
    End Sub

    Friend Overridable Function Save() As XElement
        Dim xe = <PlotConfiguration Handle=<%= Handle %> Name=<%= Name %> ModelType=<%= ModelType %>/>
        SaveProps(Me, sPROPS, xe)
        Return xe
    End Function

    ' An unknown device raises -2145386493; media the new device lacks falls back to its first.
    Public Property ConfigName As String
        Get
            Return m_sConfig
        End Get
        Set(value As String)
            If Not m_dicDevices.ContainsKey(value) Then Fail("Invalid input: " & value)
            m_sConfig = value
            If Not Media.ContainsKey(If(m_sMedia, "")) Then m_sMedia = Media.Keys.First
        End Set
    End Property

    Private ReadOnly Property Media As Dictionary(Of String, Double())
        Get
            Return m_dicDevices(m_sConfig)
        End Get
    End Property

    Public Property CanonicalMediaName As String
        Get
            Return m_sMedia
        End Get
        Set(value As String)
            If Not Media.ContainsKey(value) Then Fail("Invalid input: " & value)
            m_sMedia = value
        End Set
    End Property

    Public Function GetCanonicalMediaNames() As Object
        Return Media.Keys.Cast(Of Object).ToArray
    End Function

    Public Function GetLocaleMediaName(Name As String) As String
        If Not Media.ContainsKey(Name) Then Fail("Invalid input: " & Name)
        Return Name.Replace("_", " ")
    End Function

    Public Function GetPlotDeviceNames() As Object
        Return m_dicDevices.Keys.Cast(Of Object).ToArray
    End Function

    Public Function GetPlotStyleTableNames() As Object
        Return m_sStyles.Clone
    End Function

    ''' <summary>
    ''' This has an empty body in the stub. AutoCAD rereads the current device's media and settings
    ''' here, but the fixed lists in this stub never need refreshing.
    ''' </summary>
    Public Sub RefreshPlotDeviceInfo()
    End Sub

    ' The media's width and height in the paper units (0 inches, 1 millimetres).
    Public Sub GetPaperSize(ByRef Width As Double, ByRef Height As Double)
        Dim d = If(m_iUnits = 0, 25.4, 1)
        Width = Media(m_sMedia)(0) / d : Height = Media(m_sMedia)(1) / d
    End Sub

    Public Property PaperUnits As Integer
        Get
            Return m_iUnits
        End Get
        Set(value As Integer)
            m_iUnits = Chk(value, 1)
        End Set
    End Property

    Public Property PlotRotation As Integer
        Get
            Return m_iRotation
        End Get
        Set(value As Integer)
            m_iRotation = Chk(value, 3)
        End Set
    End Property

    ' AcPlotType 0 to 5; 2 (limits) is for model space only, 5 (layout) for paper space only.
    Public Property PlotType As Integer
        Get
            Return m_iType
        End Get
        Set(value As Integer)
            m_iType = Chk(If(value = If(ModelType, 5, 2), -1, value), 5)
        End Set
    End Property

    Public Property StandardScale As Integer
        Get
            Return m_iScale
        End Get
        Set(value As Integer)
            m_iScale = Chk(value, 31)
        End Set
    End Property

    Public Property PlotOrigin As Object
        Get
            Return m_dOrigin.Clone
        End Get
        Set(value As Object)
            m_dOrigin = ToPt(value, 2)
        End Set
    End Property

    ' No window is ever set here, so both corners are the origin.
    Public Sub GetWindowToPlot(ByRef LowerLeft As Object, ByRef UpperRight As Object)
        LowerLeft = New Double() {0, 0} : UpperRight = New Double() {0, 0}
    End Sub

    Public Property StyleSheet As String
        Get
            Return m_sStyle
        End Get
        Set(value As String)
            If value <> "" AndAlso Not m_sStyles.Contains(value) Then Fail("Invalid input: " & value)
            m_sStyle = value
        End Set
    End Property

    Private Function Chk(i As Integer, iMax As Integer) As Integer
        If i < 0 OrElse i > iMax Then Fail("Invalid input.")
        Return i
    End Function

    Public Sub CopyFrom(SourceObject As AcadPlotConfiguration)
        For Each s As String In sPROPS.Split(","c)
            CallByName(Me, s, CallType.Let, CallByName(SourceObject, s, CallType.Get))
        Next
    End Sub
End Class

Public Class AcadLayouts
    Inherits AcadCollection(Of AcadLayout)

    Public Function Add(Name As String) As AcadLayout
        If Find(Name) IsNot Nothing Then Fail("Duplicate key: " & Name)
        Dim sBlock = "*Paper_Space", i = 0
        Do While m_oDoc.Blocks.Find(sBlock) IsNot Nothing
            sBlock = "*Paper_Space" & i : i += 1
        Loop
        Return NewLayout(Name, m_oDoc.Blocks.Add(New Double() {0, 0, 0}, sBlock), False, Nothing)
    End Function

    Friend Function NewLayout(sName As String, oBlock As AcadBlock, bModel As Boolean, xe As XElement) As AcadLayout
        Dim o As New AcadLayout(oBlock) With {.TabOrder = m_lst.Count}
        o.Init(sName, bModel)
        o.Register(m_oDoc, Me, Id(xe))
        m_lst.Add(o)
        If xe IsNot Nothing Then LoadProps(o, "TabOrder," & AcadPlotConfiguration.sPROPS, xe)
        Return o
    End Function
End Class

Public Class AcadLayout
    Inherits AcadPlotConfiguration
    Public Property TabOrder As Integer
    Public ReadOnly Property Block As AcadBlock

    Friend Sub New(oBlock As AcadBlock)
        _Block = oBlock
    End Sub

    Friend Overrides Function Save() As XElement
        Dim xe = MyBase.Save
        xe.Name = "Layout"
        xe.@TabOrder = TabOrder
        xe.@Block = Block.Name
        Return xe
    End Function
End Class

Public Class AcadSelectionSets
    Inherits AcadCollection(Of AcadSelectionSet)

    Public Function Add(Name As String) As AcadSelectionSet
        If Find(Name) IsNot Nothing Then Fail("Duplicate key: " & Name)
        Dim o As New AcadSelectionSet(Name) With {.m_oDoc = m_oDoc, .m_oOwner = Me}
        m_lst.Add(o)
        Return o
    End Function
End Class

Public Class AcadSelectionSet
    Inherits AcadCollection(Of AcadEntity)
    Public ReadOnly Property Name As String

    Friend Sub New(sName As String)
        _Name = sName
    End Sub

    ' Adds to the set; only acSelectionSetAll (5), every entity of the drawing, is known here.
    Public Sub [Select](Mode As Integer)
        If Mode <> 5 Then Fail("Invalid input: selection mode " & Mode)
        m_lst.AddRange(m_oDoc.AllEntities.Except(m_lst))
    End Sub

    Public Overrides Sub Delete()
        m_oOwner.Items.Remove(Me)
    End Sub
End Class

#End Region
