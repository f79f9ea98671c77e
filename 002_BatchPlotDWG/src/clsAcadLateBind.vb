#Region " Imports "

Imports Base.clsLogToFile

#End Region

''' <summary>
''' AutoCAD by late binding on "AutoCAD.Application": the connection, the active document and the
''' batch jobs that work on it. Each job returns "" on success, otherwise the error text, and adds
''' its rows to the table it is given, filling the columns that clsBatch made for it.
''' </summary>
Public Class clsAcadLateBind

#Region " Variable Declaration "

    Private m_oAcadApp As Object
    Protected m_oActiveDoc As Object
    ''' <summary>
    ''' The ObjectID of each layout's block, as text, to the layout's name (GetObjectLayoutName).
    ''' </summary>
    Private m_dicLayoutNames As New Dictionary(Of String, String)

#End Region

#Region " Connection and Documents "

    ''' <summary>
    ''' The document the jobs work on. When none is set yet, AutoCAD's active one is taken.
    ''' </summary>
    Public ReadOnly Property oActiveDoc() As Object
        Get
            If m_oActiveDoc Is Nothing Then SetOrAddActiveDoc()
            Return m_oActiveDoc
        End Get
    End Property

    ''' <summary>
    ''' Attaches to the running AutoCAD, else starts one. False when AutoCAD does not answer.
    ''' </summary>
    Private Function ConnectAcad() As Boolean
        Try
            If m_oAcadApp Is Nothing Then
                Try
                    m_oAcadApp = GetObject(, "AutoCAD.Application")
                Catch ex As Exception
                    m_oAcadApp = CreateObject("AutoCAD.Application")
                End Try
            End If
            Dim iCount As Integer = m_oAcadApp.Documents.Count
            Return True
        Catch ex As Exception
            m_oAcadApp = Nothing
            ErrorText("ConnectAcad", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes AutoCAD's active document, adding one when none is open. False when AutoCAD does not
    ''' answer.
    ''' </summary>
    Public Function SetOrAddActiveDoc() As Boolean
        If Not ConnectAcad() Then Return False
        Try
            If m_oAcadApp.Documents.Count = 0 Then
                m_oActiveDoc = m_oAcadApp.Documents.Add()
            Else
                m_oActiveDoc = m_oAcadApp.ActiveDocument
            End If
            Return True
        Catch ex As Exception
            ErrorText("SetOrAddActiveDoc", ex)
            Return False
        End Try
    End Function

    Public Function OpenDWG(ByVal sPathAndFileName As String, ByVal bReadOnly As Boolean) As Boolean
        If Not ConnectAcad() Then Return False
        Try
            m_oActiveDoc = m_oAcadApp.Documents.Open(sPathAndFileName, bReadOnly)
            Return True
        Catch ex As Exception
            ErrorText("OpenDWG " & sPathAndFileName, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closes the active document, saving it under sPathAndFileName when bSaveChanges.
    ''' </summary>
    Public Function CloseActiveDocument(ByVal bSaveChanges As Boolean, ByVal sPathAndFileName As String) As String
        Try
            If bSaveChanges Then
                oActiveDoc.Close(True, sPathAndFileName)
            Else
                oActiveDoc.Close(False)
            End If
            m_oActiveDoc = Nothing
            Return ""
        Catch ex As Exception
            Return ErrorText("CloseActiveDocument " & sPathAndFileName, ex)
        End Try
    End Function

    ''' <summary>
    ''' Makes the open drawing of that full path (or name, for one never saved) the active one.
    ''' </summary>
    Public WriteOnly Property SetMyDocumentAndActiveLayout() As String
        Set(ByVal sPathAndFileName As String)
            If Not ConnectAcad() Then Exit Property
            For Each oDoc As Object In m_oAcadApp.Documents
                If String.Compare(oDoc.FullName, sPathAndFileName, True) = 0 OrElse String.Compare(oDoc.Name, sPathAndFileName, True) = 0 Then
                    oDoc.Activate()
                    m_oActiveDoc = oDoc
                    Exit For
                End If
            Next
        End Set
    End Property

    Public Function Get_ActiveDrawing_FullPath() As String
        If SetOrAddActiveDoc() Then Return m_oActiveDoc.FullName
        Return ""
    End Function

    ''' <summary>
    ''' 0 paper space, 1 model space.
    ''' </summary>
    Public Function GetActiveSpace() As Integer
        Return oActiveDoc.ActiveSpace
    End Function

    Public Sub SetActiveSpace(ByVal iSpace As Integer)
        Try
            oActiveDoc.ActiveSpace = iSpace
        Catch ex As Exception
            ErrorText("SetActiveSpace", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The layout names of the active document in tab order, Model first.
    ''' </summary>
    Public Function GetLayoutNames() As List(Of String)
        Dim slNames As New SortedList(Of Integer, String)
        For Each oLayout As Object In oActiveDoc.Layouts
            slNames.Add(oLayout.TabOrder, oLayout.Name)
        Next
        Return New List(Of String)(slNames.Values)
    End Function

    Public WriteOnly Property SetActiveLayoutByName() As String
        Set(ByVal sLayoutName As String)
            Try
                oActiveDoc.ActiveLayout = oActiveDoc.Layouts.Item(sLayoutName)
            Catch ex As Exception
                ErrorText("SetActiveLayoutByName " & sLayoutName, ex)
            End Try
        End Set
    End Property

    Public Function IsLayoutPortrait() As Boolean
        Dim dWidth As Double
        Dim dHeight As Double
        oActiveDoc.ActiveLayout.GetPaperSize(dWidth, dHeight)
        Return dWidth < dHeight
    End Function

    ''' <summary>
    ''' A new selection set of that name (one left under the name is deleted first), filled on
    ''' screen by the user when bOnScreen, else with the selection mode (5 selects all).
    ''' </summary>
    Public Function CreateSSet(ByVal bOnScreen As Boolean, ByVal sName As String, ByVal iMode As Integer, ByRef lCount As Integer) As Object
        Dim oSSets As Object = oActiveDoc.SelectionSets
        For Each oSSet As Object In oSSets
            If oSSet.Name = sName Then
                oSSet.Delete()
                Exit For
            End If
        Next
        Dim oNewSSet As Object = oSSets.Add(sName)
        If bOnScreen Then
            oNewSSet.SelectOnScreen()
        Else
            oNewSSet.Select(iMode)
        End If
        lCount = oNewSSet.Count
        Return oNewSSet
    End Function

    ''' <summary>
    ''' With no entity, maps the block of each layout of the active document to the layout's name
    ''' and returns "". With an entity, returns the name of the layout that holds it.
    ''' </summary>
    Public Function GetObjectLayoutName(Optional ByVal oEntity As Object = Nothing) As String
        If oEntity Is Nothing Then
            m_dicLayoutNames.Clear()
            For Each oLayout As Object In oActiveDoc.Layouts
                m_dicLayoutNames(CStr(oLayout.Block.ObjectID)) = oLayout.Name
            Next
            Return ""
        End If
        Dim sName As String = ""
        m_dicLayoutNames.TryGetValue(CStr(oEntity.OwnerID), sName)
        Return sName
    End Function

#End Region

#Region " Batch Jobs "

    Public Function PurgeAll() As String
        Try
            oActiveDoc.PurgeAll()
            Return ""
        Catch ex As Exception
            Return ErrorText("PurgeAll", ex)
        End Try
    End Function

    Public Function AuditInfo(ByVal bFixErrors As Boolean) As String
        Try
            oActiveDoc.AuditInfo(bFixErrors)
            Return ""
        Catch ex As Exception
            Return ErrorText("AuditInfo", ex)
        End Try
    End Function

    ''' <summary>
    ''' A row for each variable named in the "Name" column of dtVariables, its value in "Value 1", or
    ''' a point's coordinates in "Value 1" to "Value 3". A variable that cannot be read gets the error
    ''' in its Status.
    ''' </summary>
    Public Function Get_All_Variables(ByVal sPathAndFileName As String, ByVal dtVariables As DataTable, ByRef dtTemp As DataTable) As Boolean
        Try
            For Each drVariable As DataRow In dtVariables.Rows
                Dim dr As DataRow = NewRow(dtTemp)
                dr("Path and File Name") = sPathAndFileName
                dr("Variable Name") = drVariable("Name").ToString
                Try
                    Dim oValue As Object = oActiveDoc.GetVariable(drVariable("Name").ToString)
                    If IsArray(oValue) Then
                        For j As Integer = 0 To Math.Min(UBound(oValue), 2)
                            dr("Value " & (j + 1)) = CStr(oValue(j))
                        Next
                    Else
                        dr("Value 1") = CStr(oValue)
                    End If
                Catch ex As Exception
                    dr("Status") = ex.Message
                End Try
            Next
            Return True
        Catch ex As Exception
            ErrorText("Get_All_Variables", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A row for each block definition (XRefs only when chkIncludeXref is checked; only those with
    ''' no entity when chkDetectEmpty is checked), followed, when chkListEntities is checked, by a row
    ''' for each entity inside it.
    ''' </summary>
    Public Function List_Block_Definitions(ByRef dtTemp As DataTable, ByRef chkIncludeXref As CheckBox, ByRef chkListEntities As CheckBox, ByRef chkDetectEmpty As CheckBox) As String
        Try
            For Each oBlock As Object In oActiveDoc.Blocks
                If (oBlock.IsXRef AndAlso Not chkIncludeXref.Checked) OrElse (chkDetectEmpty.Checked AndAlso oBlock.Count > 0) Then Continue For
                Dim dr As DataRow = NewRow(dtTemp)
                dr("Block definition name") = oBlock.Name
                dr("Number of entities in block") = oBlock.Count
                dr("Is XRef") = oBlock.IsXRef
                dr("Is Layout") = oBlock.IsLayout
                dr("Units") = oBlock.Units
                dr("Explodable") = oBlock.Explodable
                If chkListEntities.Checked Then
                    For Each oEnt As Object In oBlock
                        Dim drEnt As DataRow = NewRow(dtTemp, dr)
                        drEnt("Object name") = oEnt.ObjectName
                        drEnt("Color") = oEnt.color
                        drEnt("Layer") = oEnt.Layer
                        drEnt("Line type") = oEnt.Linetype
                        drEnt("Linetype scale") = oEnt.LinetypeScale
                        drEnt("Line weight") = oEnt.Lineweight
                        drEnt("Plot style name") = oEnt.PlotStyleName
                        drEnt("Hidden") = Not oEnt.Visible
                        If oEnt.ObjectName = "AcDbBlockReference" Then
                            drEnt("Nested block name") = oEnt.Name
                            drEnt("Insert units") = oEnt.InsUnits
                            drEnt("Insert units factor") = oEnt.InsUnitsFactor
                        End If
                    Next
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("List_Block_Definitions", ex)
        End Try
    End Function

    ''' <summary>
    ''' Renames each definition named in dtOldNames to the name in the same row of dtNewNames, with a
    ''' row for each one the drawing holds. The grid is kept on the last row.
    ''' </summary>
    Public Function Rename_Block_Definitions(ByRef dtTemp As DataTable, ByVal dtOldNames As DataTable, ByVal dtNewNames As DataTable, ByRef dgvResults As DataGridView) As String
        Try
            For i As Integer = 0 To Math.Min(dtOldNames.Rows.Count, dtNewNames.Rows.Count) - 1
                Dim sOldName As String = dtOldNames.Rows(i)(0).ToString
                Dim sNewName As String = dtNewNames.Rows(i)(0).ToString
                Dim oBlock As Object = FindBlock(oActiveDoc, sOldName)
                If sOldName = "" OrElse sNewName = "" OrElse sOldName = sNewName OrElse oBlock Is Nothing Then Continue For
                Dim dr As DataRow = NewRow(dtTemp)
                dr("Old block definition name") = sOldName
                dr("New block definition name") = sNewName
                Try
                    oBlock.Name = sNewName
                    dr("Status") = "Renamed."
                Catch ex As Exception
                    dr("Status") = ex.Message
                End Try
                If dgvResults.RowCount > 0 Then dgvResults.FirstDisplayedScrollingRowIndex = dgvResults.RowCount - 1
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("Rename_Block_Definitions", ex)
        End Try
    End Function

    ''' <summary>
    ''' A row for each block reference of every space (only those of empty definitions when
    ''' chkDetectEmpty is checked), followed by a row for each dynamic property and, when
    ''' chkListAttributes is checked, for each attribute and constant attribute.
    ''' </summary>
    Public Function List_Block_References(ByRef dtTemp As DataTable, ByRef chkListAttributes As CheckBox, ByRef chkDetectEmpty As CheckBox) As String
        Try
            Dim iCount As Integer
            GetObjectLayoutName()
            For Each oRef As Object In CreateSSet(False, "BlockReferences", 5, iCount)
                If oRef.ObjectName <> "AcDbBlockReference" Then Continue For
                If chkDetectEmpty.Checked AndAlso FindBlock(oActiveDoc, oRef.Name).Count > 0 Then Continue For
                Dim dr As DataRow = NewRow(dtTemp)
                dr("Block reference name") = oRef.Name
                dr("Effective name") = oRef.EffectiveName
                dr("Model or Paper Space") = GetObjectLayoutName(oRef)
                dr("Layer") = oRef.Layer
                dr("Line type") = oRef.Linetype
                dr("Line type scale") = oRef.LinetypeScale
                dr("Line weight") = oRef.Lineweight
                dr("Object name") = oRef.ObjectName
                dr("Plot style name") = oRef.PlotStyleName
                dr("Visible") = oRef.Visible
                dr("Insert units") = oRef.InsUnits
                dr("Ins units factor") = oRef.InsUnitsFactor
                dr("Rotation") = oRef.Rotation
                dr("X Effective scale factor") = oRef.XEffectiveScaleFactor
                dr("X Scale factor") = oRef.XScaleFactor
                dr("Y Effective scale factor") = oRef.YEffectiveScaleFactor
                dr("Y Scale factor") = oRef.YScaleFactor
                dr("Z Effective scale factor") = oRef.ZEffectiveScaleFactor
                dr("Z Scale factor") = oRef.ZScaleFactor
                Dim oMin As Object = Nothing
                Dim oMax As Object = Nothing
                GetBox(oRef, oMin, oMax)
                For j As Integer = 0 To 2
                    Dim sAxis As String = "XYZ".Substring(j, 1)
                    dr(sAxis & " min WCS coordinate") = oMin(j)
                    dr(sAxis & " max WCS coordinate") = oMax(j)
                    dr(sAxis & " center block WCS coordinate") = (oMin(j) + oMax(j)) / 2
                Next
                If oRef.IsDynamicBlock Then
                    For Each oProp As Object In oRef.GetDynamicBlockProperties
                        Dim drProp As DataRow = NewRow(dtTemp, dr)
                        drProp("Dynamic property name") = oProp.PropertyName
                        drProp("Dynamic property value") = ValueText(oProp.Value)
                    Next
                End If
                If chkListAttributes.Checked AndAlso oRef.HasAttributes Then
                    For Each oAtt As Object In oRef.GetAttributes
                        Dim drAtt As DataRow = NewRow(dtTemp, dr)
                        drAtt("Attribute tag") = oAtt.TagString
                        drAtt("Attribute text") = oAtt.TextString
                    Next
                    For Each oAtt As Object In oRef.GetConstantAttributes
                        Dim drAtt As DataRow = NewRow(dtTemp, dr)
                        drAtt("Constant attribute tag") = oAtt.TagString
                        drAtt("Constant attribute text") = oAtt.TextString
                    Next
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("List_Block_References", ex)
        End Try
    End Function

    ''' <summary>
    ''' Each block definition of the source drawing that the active document also holds is copied in
    ''' under its name with sSuffix, and each reference to the old one (in model space and/or the
    ''' paper spaces) gets a reference to the copy at its place, scale, rotation and layer, keeping
    ''' its attribute and dynamic property values when asked. The old references and then the old
    ''' definitions are deleted when asked. A row for each reference replaced and definition deleted.
    ''' </summary>
    Public Function Replace_Blocks(ByRef dtTemp As DataTable, ByVal sSourceDrawing As String, ByRef chkModelSpace As CheckBox, ByRef chkAllPaperSpaces As CheckBox,
                                   ByRef radPreserveAttValues As RadioButton, ByRef chkDeleteMatchedReferences As CheckBox, ByRef chkDeleteMatchedDefinitions As CheckBox,
                                   ByRef chkPreserveDynPropValues As CheckBox, ByVal sSuffix As String) As String
        Dim oTarget As Object = oActiveDoc
        Try
            If sSuffix = "" Then Return "The suffix cannot be empty."
            If String.Compare(oTarget.FullName, sSourceDrawing, True) = 0 Then Return ""

            ' The source definitions are renamed in the source, which is opened read-only and closed
            ' without saving, so that the copies do not meet the target's definitions of the old name.
            Dim lstNames As New List(Of String)
            Dim lstCopies As New List(Of Object)
            Dim oSource As Object = m_oAcadApp.Documents.Open(sSourceDrawing, True)
            Try
                For Each oBlock As Object In oSource.Blocks
                    If oBlock.IsLayout OrElse oBlock.IsXRef OrElse oBlock.Name.StartsWith("*") OrElse FindBlock(oTarget, oBlock.Name) Is Nothing Then Continue For
                    lstNames.Add(oBlock.Name)
                    If FindBlock(oTarget, oBlock.Name & sSuffix) Is Nothing Then lstCopies.Add(oBlock)
                Next
                For Each oBlock As Object In lstCopies
                    oBlock.Name = oBlock.Name & sSuffix
                Next
                If lstCopies.Count > 0 Then oSource.CopyObjects(lstCopies.ToArray, oTarget.Blocks)
            Finally
                oSource.Close(False)
                oTarget.Activate()
                m_oActiveDoc = oTarget
            End Try

            Dim iCount As Integer
            GetObjectLayoutName()
            For Each oRef As Object In CreateSSet(False, "ReplaceBlocks", 5, iCount)
                If oRef.ObjectName <> "AcDbBlockReference" Then Continue For
                Dim sName As String = lstNames.Find(Function(s) String.Compare(s, oRef.EffectiveName, True) = 0)
                Dim sSpace As String = GetObjectLayoutName(oRef)
                If sName Is Nothing OrElse sSpace = "" OrElse Not If(sSpace = "Model", chkModelSpace.Checked, chkAllPaperSpaces.Checked) Then Continue For

                Dim oNew As Object = oTarget.Layouts.Item(sSpace).Block.InsertBlock(oRef.InsertionPoint, sName & sSuffix, oRef.XScaleFactor, oRef.YScaleFactor, oRef.ZScaleFactor, oRef.Rotation)
                oNew.Layer = oRef.Layer
                If radPreserveAttValues.Checked AndAlso oRef.HasAttributes AndAlso oNew.HasAttributes Then
                    For Each oOld As Object In oRef.GetAttributes
                        For Each oAtt As Object In oNew.GetAttributes
                            If oAtt.TagString = oOld.TagString Then oAtt.TextString = oOld.TextString
                        Next
                    Next
                End If
                If chkPreserveDynPropValues.Checked AndAlso oRef.IsDynamicBlock AndAlso oNew.IsDynamicBlock Then
                    For Each oOld As Object In oRef.GetDynamicBlockProperties
                        For Each oProp As Object In oNew.GetDynamicBlockProperties
                            If oProp.PropertyName = oOld.PropertyName AndAlso Not oProp.ReadOnly Then oProp.Value = oOld.Value
                        Next
                    Next
                End If

                Dim dr As DataRow = NewRow(dtTemp)
                dr("Block reference name") = oRef.Name
                dr("Effective name") = sName
                dr("Model or Paper Space") = sSpace
                dr("Layer") = oRef.Layer
                dr("Status") = "Replaced by " & sName & sSuffix & "."
                If chkDeleteMatchedReferences.Checked Then oRef.Delete()
            Next

            If chkDeleteMatchedDefinitions.Checked Then
                For Each sName As String In lstNames
                    Dim dr As DataRow = NewRow(dtTemp)
                    dr("Effective name") = sName
                    Try
                        FindBlock(oTarget, sName).Delete()
                        dr("Status") = "Definition deleted."
                    Catch ex As Exception
                        dr("Status") = ex.Message
                    End Try
                Next
            End If
            Return ""
        Catch ex As Exception
            Return ErrorText("Replace_Blocks", ex)
        End Try
    End Function

    ''' <summary>
    ''' Lays the block references of model space out from the origin in alphabetical order of their
    ''' names, in a square grid of equal cells a quarter larger than the largest reference. iCount
    ''' gets the number of references. Nothing is done when sExitCaption reads "Exit".
    ''' </summary>
    Public Function Arrange_Blocks_Alphabetical_Order(ByRef iCount As Integer, ByVal sExitCaption As String) As String
        Try
            If sExitCaption = "Exit" Then Return ""
            Dim slRefs As New SortedList(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each oEnt As Object In oActiveDoc.ModelSpace
                If oEnt.ObjectName = "AcDbBlockReference" Then slRefs.Add(oEnt.EffectiveName & vbTab & oEnt.Handle, oEnt)
            Next
            iCount = slRefs.Count
            If iCount = 0 Then Return ""

            Dim lstMin As New List(Of Object)
            Dim dCellWidth As Double = 0
            Dim dCellHeight As Double = 0
            For Each oRef As Object In slRefs.Values
                Dim oMin As Object = Nothing
                Dim oMax As Object = Nothing
                GetBox(oRef, oMin, oMax)
                lstMin.Add(oMin)
                dCellWidth = Math.Max(dCellWidth, oMax(0) - oMin(0))
                dCellHeight = Math.Max(dCellHeight, oMax(1) - oMin(1))
            Next
            dCellWidth *= 1.25
            dCellHeight *= 1.25

            Dim iColumns As Integer = CInt(Math.Ceiling(Math.Sqrt(iCount)))
            For k As Integer = 0 To iCount - 1
                slRefs.Values(k).Move(lstMin(k), NewPoint((k Mod iColumns) * dCellWidth, -(k \ iColumns) * dCellHeight))
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("Arrange_Blocks_Alphabetical_Order", ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a reference of every block definition (no layouts, no XRefs, no "*" names when
    ''' chkSkipStarBlocks is checked) into model space, side by side from the origin, each with its
    ''' name below it when chkInsertTextWithNames is checked. A dynamic block gets, below it, one more
    ''' reference for each allowed value of each of its properties when chkInsertDynamicStates is
    ''' checked, each named with its value when chkInsertDynStatesNames is checked. The count goes
    ''' into the Status of the drawing's row of dtFiles.
    ''' </summary>
    Public Function Insert_All_Blocks(ByRef dtFiles As DataTable, ByVal sOffsetBetweenBlocks As String, ByVal sOffsetBetweenBlocksAndNames As String, ByVal sOffsetBetweenDynamicStates As String,
                                      ByRef chkSkipStarBlocks As CheckBox, ByRef chkInsertTextWithNames As CheckBox, ByRef chkInsertDynamicStates As CheckBox, ByRef chkInsertDynStatesNames As CheckBox,
                                      ByVal sHeightBlockName As String, ByVal sHeightBlockState As String) As String
        Try
            Dim oSpace As Object = oActiveDoc.ModelSpace
            Dim lstNames As New List(Of String)
            For Each oBlock As Object In oActiveDoc.Blocks
                If oBlock.IsLayout OrElse oBlock.IsXRef OrElse (chkSkipStarBlocks.Checked AndAlso oBlock.Name.StartsWith("*")) Then Continue For
                lstNames.Add(oBlock.Name)
            Next

            Dim dX As Double = 0
            Dim iCount As Integer = 0
            For Each sName As String In lstNames
                Dim oRef As Object = oSpace.InsertBlock(NewPoint(dX, 0), sName, 1, 1, 1, 0)
                Dim oMin As Object = Nothing
                Dim oMax As Object = Nothing
                GetBox(oRef, oMin, oMax)
                Dim dShift As Double = dX - oMin(0)
                oRef.Move(NewPoint(0, 0), NewPoint(dShift, 0))
                iCount += 1
                If chkInsertTextWithNames.Checked Then
                    oSpace.AddText(sName, NewPoint(dX, oMin(1) - CDbl(sOffsetBetweenBlocksAndNames)), CDbl(sHeightBlockName))
                End If
                If chkInsertDynamicStates.Checked AndAlso oRef.IsDynamicBlock Then
                    Dim dY As Double = 0
                    For Each oProp As Object In oRef.GetDynamicBlockProperties
                        If oProp.ReadOnly OrElse Not IsArray(oProp.AllowedValues) Then Continue For
                        For Each oValue As Object In oProp.AllowedValues
                            dY -= CDbl(sOffsetBetweenDynamicStates)
                            Dim oState As Object = oSpace.InsertBlock(NewPoint(dX + dShift, dY), sName, 1, 1, 1, 0)
                            For Each oStateProp As Object In oState.GetDynamicBlockProperties
                                If oStateProp.PropertyName = oProp.PropertyName Then oStateProp.Value = oValue
                            Next
                            If chkInsertDynStatesNames.Checked Then
                                oSpace.AddText(CStr(oValue), NewPoint(dX, dY - CDbl(sOffsetBetweenBlocksAndNames)), CDbl(sHeightBlockState))
                            End If
                            iCount += 1
                        Next
                    Next
                End If
                dX += oMax(0) - oMin(0) + CDbl(sOffsetBetweenBlocks)
            Next

            For Each drFile As DataRow In dtFiles.Rows
                If String.Compare(drFile("Path and File Name").ToString, oActiveDoc.FullName, True) = 0 Then drFile("Status") = iCount & " blocks inserted."
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("Insert_All_Blocks", ex)
        End Try
    End Function

    ''' <summary>
    ''' A row for each extended data item of each entity, of the application sApplicationName (of
    ''' every application when it is "").
    ''' </summary>
    Public Function List_XData(ByRef dtTemp As DataTable, ByVal sApplicationName As String) As String
        Try
            Dim iCount As Integer
            For Each oEnt As Object In CreateSSet(False, "XData", 5, iCount)
                Dim oTypes As Object = Nothing
                Dim oValues As Object = Nothing
                oEnt.GetXData(sApplicationName, oTypes, oValues)
                If Not IsArray(oTypes) Then Continue For
                For j As Integer = 0 To UBound(oTypes)
                    Dim dr As DataRow = NewRow(dtTemp)
                    dr("Object Name") = oEnt.ObjectName
                    dr("Object ID") = oEnt.ObjectID
                    dr("Data Type") = oTypes(j)
                    dr("Data Value") = ValueText(oValues(j))
                Next
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("List_XData", ex)
        End Try
    End Function

    ''' <summary>
    ''' Copies the page setups selected in the grid (column "Page Setup Name") from the open source
    ''' drawing into the active document, replacing those of the same name.
    ''' </summary>
    Public Function Import_Page_Setup(ByVal sSourceDrawing As String, ByRef dgvPageSetups As DataGridView) As String
        Try
            Dim oTarget As Object = oActiveDoc
            Dim oSource As Object = Nothing
            For Each oDoc As Object In m_oAcadApp.Documents
                If String.Compare(oDoc.FullName, sSourceDrawing, True) = 0 Then oSource = oDoc
            Next
            If oSource Is Nothing Then Return "The source drawing is not open."
            If dgvPageSetups.SelectedRows.Count = 0 Then Return "No page setup selected."

            For Each dgvRow As DataGridViewRow In dgvPageSetups.SelectedRows
                Dim sName As String = dgvRow.Cells("Page Setup Name").Value.ToString
                Dim oFrom As Object = oSource.PlotConfigurations.Item(sName)
                Dim oTo As Object = Nothing
                For Each oConfig As Object In oTarget.PlotConfigurations
                    If String.Compare(oConfig.Name, sName, True) = 0 Then oTo = oConfig
                Next
                If oTo Is Nothing Then oTo = oTarget.PlotConfigurations.Add(sName, oFrom.ModelType)
                oTo.CopyFrom(oFrom)
            Next
            Return ""
        Catch ex As Exception
            Return ErrorText("Import_Page_Setup", ex)
        End Try
    End Function

#End Region

#Region " Other Functions "

    ''' <summary>
    ''' Logs the error and returns its message.
    ''' </summary>
    Private Function ErrorText(ByVal sWhere As String, ByVal ex As Exception) As String
        WriteToErrorLog(Title.Common_Error, sWhere & ": " & ex.Message, "")
        Return ex.Message
    End Function

    ''' <summary>
    ''' Adds to dt a copy of drBase, or without it a row of the active document read OK now.
    ''' </summary>
    Private Function NewRow(ByVal dt As DataTable, Optional ByVal drBase As DataRow = Nothing) As DataRow
        Dim dr As DataRow = dt.NewRow
        If drBase IsNot Nothing Then
            dr.ItemArray = drBase.ItemArray
        Else
            dr("Path and File Name") = oActiveDoc.FullName
            dr("Status") = "Read OK."
            dr("Date") = Now
        End If
        dt.Rows.Add(dr)
        Return dr
    End Function

    ''' <summary>
    ''' The block definition of that name (names ignore case), or Nothing.
    ''' </summary>
    Private Function FindBlock(ByVal oDoc As Object, ByVal sName As String) As Object
        For Each oBlock As Object In oDoc.Blocks
            If String.Compare(oBlock.Name, sName, True) = 0 Then Return oBlock
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The entity's bounding box; a reference with nothing to bound gives its insertion point.
    ''' </summary>
    Private Sub GetBox(ByVal oEnt As Object, ByRef oMin As Object, ByRef oMax As Object)
        Try
            oEnt.GetBoundingBox(oMin, oMax)
        Catch ex As Exception
            oMin = oEnt.InsertionPoint
            oMax = oMin
        End Try
    End Sub

    Private Function NewPoint(ByVal dX As Double, ByVal dY As Double) As Double()
        Return New Double() {dX, dY, 0}
    End Function

    ''' <summary>
    ''' A value as text, an array's items joined by commas.
    ''' </summary>
    Private Function ValueText(ByVal oValue As Object) As String
        If Not IsArray(oValue) Then Return CStr(oValue)
        Dim lstItems As New List(Of String)
        For Each oItem As Object In oValue
            lstItems.Add(CStr(oItem))
        Next
        Return String.Join(",", lstItems)
    End Function

#End Region

End Class

''' <summary>
''' AutoCAD's AcPlotType values.
''' </summary>
Public Enum AcPlotType
    acDisplay = 0
    acExtents = 1
    acLimits = 2
    acView = 3
    acWindow = 4
    acLayout = 5
End Enum

''' <summary>
''' AutoCAD's AcPlotRotation values.
''' </summary>
Public Enum AcPlotRotation
    ac0degrees = 0
    ac90degrees = 1
    ac180degrees = 2
    ac270degrees = 3
End Enum
