Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

''' <summary>
''' Dialog that edits the map's geographic transformations in a working copy (pNewMapGTOS). OK
''' copies that copy back into the map's set, while New Composite and New GoogleToPulkovo write to
''' both sets at once.
''' </summary>
Public Class frmGeoTransform

#Region "class member variables"
    Private pMxDoc As IMxDocument
    Private pMap As IMap
    ''' <summary>
    ''' This runs when the form is constructed, before Load, so the predefined set already exists
    ''' when Load's first lstGCS selection reads it.
    ''' </summary>
    Private pPredefinedGT As ISet = GetPredefinedGT()
    Private pMapGTOS As IGeoTransformationOperationSet
    ''' <summary>
    ''' Working copy built from pMapGTOS in Load. The combo box and the two New buttons edit it, and
    ''' OK copies it into pMapGTOS.
    ''' </summary>
    Private pNewMapGTOS As IGeoTransformationOperationSet
    Private pOldGT As IGeoTransformation
#End Region

    Public Property Map() As IMap
        Get
            Return pMap
        End Get
        Set(ByVal value As IMap)
            pMap = value
        End Set
    End Property

    Public Property MxDoc() As IMxDocument
        Get
            Return pMxDoc
        End Get
        Set(ByVal value As IMxDocument)
            ' Setting MxDoc also points Map at its FocusMap. Setting it to Nothing leaves Map
            ' unchanged.
            pMxDoc = value
            If Not value Is Nothing Then
                Map = pMxDoc.FocusMap
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is only filled once Load has run.
    ''' </summary>
    Public ReadOnly Property MapGTOS() As IGeoTransformationOperationSet
        Get
            Return pMapGTOS
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' apply transformation changes to map
        Dim sGTNames As String() = System.Enum.GetNames(GetType(esriSRGeoTransformationType))
        ' pMapGTOS is cleared before the refill, so anything removed from the working copy is also
        ' gone from the map's set. Next returns Nothing for the transformation once the set is
        ' exhausted.
        pMapGTOS.RemoveAll()
        pNewMapGTOS.Reset()
        Dim dir As esriTransformDirection
        Dim GT As IGeoTransformation
        pNewMapGTOS.Next(dir, GT)
        While Not GT Is Nothing
            pMapGTOS.Set(dir, GT)
            pNewMapGTOS.Next(dir, GT)
        End While
        ' redraw map
        Dim pActiveView As IActiveView
        pActiveView = pMxDoc.ActiveView
        pActiveView.Refresh()
        Me.Close()
        Me.Finalize()
    End Sub

    Private Sub PopulateGCS()

        ' get spatial references of layers in the map
        Dim pUID As IUID
        pUID = New UID
        pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"
        ' True also walks layers nested inside group layers.
        Dim pEnumLayer As IEnumLayer = pMap.Layers(pUID, True)
        pEnumLayer.Reset()
        Dim pLayer As ILayer = pEnumLayer.Next
        While Not pLayer Is Nothing
            ' A layer whose cast or spatial reference lookup throws is skipped, and the loop moves
            ' on to the next layer.
            Try
                Dim pGDS As IGeoDataset
                pGDS = DirectCast(pLayer, IGeoDataset)
                Dim pGCS = GetGCS(pGDS.SpatialReference)
                If Not pGCS Is Nothing Then
                    Dim pGCSList As GCSList
                    pGCSList = New GCSList
                    pGCSList.GCS = pGCS
                    ' test whether pGCS exists in lstGCS
                    Dim bExists As Boolean = False
                    ' Duplicates are found by display text, so systems that render the same string
                    ' are listed once.
                    For Each obj In lstGCS.Items
                        If obj.ToString = pGCSList.ToString Then
                            bExists = True
                            Exit For
                        End If
                    Next
                    If Not bExists Then lstGCS.Items.Add(pGCSList)
                End If
            Catch ex As Exception
            End Try
            pLayer = pEnumLayer.Next
        End While
    End Sub

    ''' <summary>
    ''' A projected system yields its underlying geographic system. Any other kind of spatial
    ''' reference yields Nothing.
    ''' </summary>
    Private Function GetGCS(ByVal pSR As ISpatialReference) As IGeographicCoordinateSystem
        If TypeOf pSR Is IGeographicCoordinateSystem Then
            Return DirectCast(pSR, IGeographicCoordinateSystem)
        ElseIf TypeOf pSR Is IProjectedCoordinateSystem Then
            Dim pPCS As IProjectedCoordinateSystem
            pPCS = DirectCast(pSR, IProjectedCoordinateSystem)
            Return pPCS.GeographicCoordinateSystem
        Else
            Return Nothing
        End If
    End Function

    Private Sub frmGeoTransform_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' get geographic transformations
        pMapGTOS = GetMapGTOS()
        ' Both sets must exist before PopulateGCS, because setting lstGCS.SelectedIndex fires
        ' lstGCS_SelectedIndexChanged, which reads them.
        pNewMapGTOS = CopyGTOS(pMapGTOS)

        ' populate listbox in the dialog box with 
        ' geographic coordinate reference systems
        PopulateGCS()
        ' This raises lstGCS_SelectedIndexChanged, so Map must already be set. With no usable
        ' layer nothing is selected and the combo box stays empty.
        If lstGCS.Items.Count > 0 Then lstGCS.SelectedIndex = 0
        ' populate output GCS text box; a map whose system is unknown leaves it empty
        Dim pGCSMap As IGeographicCoordinateSystem = GetGCS(pMap.SpatialReference)
        If Not pGCSMap Is Nothing Then txtMapGCS.Text = pGCSMap.Name

    End Sub

    Private Function GetPredefinedGT() As ISet
        ' get predefined geographic transformations
        Dim pSpaRefFact As ISpatialReferenceFactory2
        pSpaRefFact = New SpatialReferenceEnvironmentClass
        pSpaRefFact.GeoTransformationDefaults.RemoveAll()
        Return pSpaRefFact.CreatePredefinedGeographicTransformations()
    End Function

    Private Function GetMapGTOS() As IGeoTransformationOperationSet
        ' get map geographical transformation in map ...
        Dim pMapGT As IMapGeographicTransformations
        pMapGT = DirectCast(pMap, IMapGeographicTransformations)
        Return pMapGT.GeographicTransformations
    End Function

    ' set new gto assigning new gt to existing gtos in map
    Private Function CopyGTOS(ByVal pGTOS As IGeoTransformationOperationSet) As IGeoTransformationOperationSet
        ' The working set is a new set, not the factory's GeoTransformationDefaults, so editing and
        ' cancelling leave the session's defaults alone. It is filled with every direction and
        ' transformation pair from pGTOS.
        Dim pNewGTOS As IGeoTransformationOperationSet
        pNewGTOS = New GeoTransformationOperationSet
        pGTOS.Reset()
        Dim dir As esriTransformDirection
        Dim pGT As IGeoTransformation
        pGTOS.Next(dir, pGT)
        While Not pGT Is Nothing
            pNewGTOS.Set(dir, pGT)
            pGTOS.Next(dir, pGT)
        End While
        Return pNewGTOS
    End Function

    ''' <summary>
    ''' The combo box is rebuilt from three sources. First come the predefined transformations for
    ''' the pair, then the map's own transformations between the same two systems, then one entry
    ''' with no transformation.
    ''' </summary>
    Private Sub lstGCS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGCS.SelectedIndexChanged
        ' With no layer's system to convert from, as the New buttons find in a map without one, the
        ' combo box stays as it is.
        If lstGCS.SelectedItem Is Nothing Then Return
        ' load geographic transformations to cmbGeoTransform
        LoadGeoTrans(DirectCast(lstGCS.SelectedItem, GCSList).GCS, pMap.SpatialReference, pPredefinedGT)

        ' add GeoTransform from old GeoTransform in the map
        Dim pGTList As GTList
        pGTList = New GTList
        Dim iIdxGT As Integer
        Dim pGCSOutput As IGeographicCoordinateSystem
        pGCSOutput = DirectCast(lstGCS.SelectedItem, GCSList).GCS
        Dim pGCSMap As IGeographicCoordinateSystem
        Dim pGT As IGeoTransformation
        pGCSMap = GetGCS(pMap.SpatialReference)
        Dim direct As esriTransformDirection
        pMapGTOS.Reset()

        pMapGTOS.Next(direct, pGT)
        Dim pGCS1, pGCS2 As ISpatialReference
        ' A map whose system is unknown has no pair, so none of its own transformations is listed.
        While Not pGT Is Nothing And Not pGCSMap Is Nothing
            pGT.GetSpatialReferences(pGCS1, pGCS2)
            ' VB's And binds tighter than Or, so this matches either direction of the pair. The
            ' test compares factory codes only, not the full equality used in LoadGeoTrans. Both
            ' sides are always evaluated.
            If pGCSOutput.FactoryCode = pGCS1.FactoryCode And pGCSMap.FactoryCode = pGCS2.FactoryCode Or _
               pGCSOutput.FactoryCode = pGCS2.FactoryCode And pGCSMap.FactoryCode = pGCS1.FactoryCode Then
                ' Names already in the list, compared case-insensitively, are not added again.
                iIdxGT = IsInGTList(pGT.Name)
                If iIdxGT < 0 Then iIdxGT = cmbGeoTransform.Items.Add(New GTList(pGT))
            End If
            pMapGTOS.Next(direct, pGT)
        End While
        ' add empty GeoTransform
        Dim iIdxNone As Integer
        ' cmbGeoTransform is sorted, so Add returns the item's sorted position. iIdxNone stays
        ' valid only because nothing is added after it.
        iIdxNone = cmbGeoTransform.Items.Add(New GTList)

        ' find a geotransformation used by the map
        ' otherwise select empty GeoTransformation
        pNewMapGTOS.Reset()
        pNewMapGTOS.Next(direct, pGT)
        iIdxGT = -1
        While Not pGT Is Nothing
            iIdxGT = IsInGTList(pGT.Name)
            If iIdxGT > 0 Then Exit While
            pNewMapGTOS.Next(direct, pGT)
        End While

        ' select geotransformation in cmbGeoTransform
        If iIdxGT > 0 Then cmbGeoTransform.SelectedIndex = iIdxGT Else cmbGeoTransform.SelectedIndex = iIdxNone
        ' SelectionChangeCommitted removes this previous choice, whether it fires before or after
        ' SelectedIndexChanged.
        pOldGT = DirectCast(cmbGeoTransform.SelectedItem, GTList).GT

    End Sub

    ''' <summary>
    ''' The comparison is case-insensitive on display text. Returns the first matching index, or -1.
    ''' </summary>
    Public Function IsInGTList(ByVal sName As String) As Integer
        ' check whether transformation with given name exists in list
        IsInGTList = -1

        For i_GT As Integer = 0 To cmbGeoTransform.Items.Count - 1
            If cmbGeoTransform.Items(i_GT).ToString.ToUpper = sName.ToUpper Then
                IsInGTList = i_GT
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Only geographic systems are compared, since projected inputs are reduced to their base
    ''' geographic system. A transformation is added once for each direction that matches, so it
    ''' appears twice when from and to are equal.
    ''' </summary>
    Public Sub LoadGeoTrans(ByVal pSRFrom As ISpatialReference, ByVal pSRTo As ISpatialReference, ByVal pGTSet As ISet)
        '---
        ' Summary:
        '   Loads suitable transformations between two geographic coordinate system 
        ' from the set into the combo box in the GUI.
        ' Arguments: 
        '   pSRFrom - input geographic coordinate system,type=ISpatialReference
        '   pSRTo   - output geographic coordinate system, type=ISpatialReference
        '   pGTSet -  set of the geographic transformation, type= ISet 
        ' Returns: 
        '   None
        '---
        cmbGeoTransform.Items.Clear()
        Dim pGeoTransColl As Collection
        pGeoTransColl = New Collection
        pGTSet.Reset()
        Dim pGCSFrom As IGeographicCoordinateSystem
        Dim pGCSTo As IGeographicCoordinateSystem
        pGCSFrom = GetGCS(pSRFrom)
        pGCSTo = GetGCS(pSRTo)

        Dim pGeographicCoordinateSystemFromSMPL As IGeographicCoordinateSystem
        Dim pGeographicCoordinateSystemToSMPL As IGeographicCoordinateSystem
        Dim pSRFromSMPL, pSRToSMPL As ISpatialReference
        Dim pGeoTransformationSMPL As IGeoTransformation
        pGeoTransformationSMPL = pGTSet.Next

        Dim bTest1, bTest2 As Boolean

        While pGeoTransformationSMPL Is Nothing = False
            pGeoTransformationSMPL.GetSpatialReferences(pSRFromSMPL, pSRToSMPL)
            pGeographicCoordinateSystemToSMPL = pSRToSMPL
            pGeographicCoordinateSystemFromSMPL = pSRFromSMPL
            ' Here equality is IClone.IsEqual on the whole system, not factory codes.
            bTest1 = IsEqual(pGCSFrom, pGeographicCoordinateSystemFromSMPL) And _
                IsEqual(pGCSTo, pGeographicCoordinateSystemToSMPL)
            If bTest1 Then cmbGeoTransform.Items.Add(New GTList(pGeoTransformationSMPL))
            ' second combination
            bTest2 = IsEqual(pGCSFrom, pGeographicCoordinateSystemToSMPL) And _
                  IsEqual(pGCSTo, pGeographicCoordinateSystemFromSMPL)
            If bTest2 Then cmbGeoTransform.Items.Add(New GTList(pGeoTransformationSMPL))

            pGeoTransformationSMPL = pGTSet.Next
        End While

    End Sub

    ''' <summary>
    ''' The call goes to pClone1. Nothing as the first argument, such as the geographic system of a
    ''' map whose system is unknown, equals nothing.
    ''' </summary>
    Public Function IsEqual(ByVal pClone1 As IClone, ByVal pClone2 As IClone) As Boolean
        IsEqual = Not pClone1 Is Nothing AndAlso pClone1.IsEqual(pClone2)
    End Function

    ''' <summary>
    ''' This only writes each entry's name, direction and endpoint names to the debug output.
    ''' </summary>
    Public Sub ListGeoTrans(ByVal pGTOS As IGeoTransformationOperationSet)
        pGTOS.Reset()
        Dim pGT As IGeoTransformation
        Dim dir As esriTransformDirection
        pGTOS.Next(dir, pGT)
        While Not pGT Is Nothing
            Dim pGCS1, pGCS2 As ISpatialReference
            pGT.GetSpatialReferences(pGCS1, pGCS2)
            Debug.Print("{0}" & vbTab & "{1}" & vbTab & "{2}" & vbTab & "{3}", pGT.Name, dir, pGCS1.Name, pGCS2.Name)
            pGTOS.Next(dir, pGT)
        End While
    End Sub

    Private Sub cmbGeoTransform_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGeoTransform.SelectedIndexChanged
        ' select current geographic transformation 
        ' set composite transformation elements of the current transformation
        Dim pGT As IGeoTransformation = DirectCast(cmbGeoTransform.SelectedItem, GTList).GT
        lblMethod.Text = ""
        ' The empty entry has no transformation, so the method label stays blank.
        If pGT Is Nothing Then Return
        Dim txt As String = ""
        Dim sMethodName As String = GetGTType(pGT, txt)
        ' check whether pGT is ICompositeGeoTransform
        If sMethodName = "CompositeGeoTransformation" Then
            lblMethod.Text = "Composite: " & pGT.Name & vbCrLf & txt
            Dim pCGT As ICompositeGeoTransformation = DirectCast(pGT, ICompositeGeoTransformation)
            ' use count item of composite transformation
            For iGT As Integer = 0 To pCGT.Count - 1
                pGT = pCGT.GeoTransformation(iGT)
                sMethodName = GetGTType(pGT, txt)
                ' set composite transformation elements of the current transformation
                lblMethod.Text = lblMethod.Text & vbCrLf & pGT.Name & vbCrLf & sMethodName & vbCrLf & txt & vbCrLf
            Next
        Else
            lblMethod.Text = pGT.Name & vbCrLf & sMethodName & vbCrLf & txt & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' This fires only for user changes, not for SelectedIndex assignments in code.
    ''' </summary>
    Private Sub cmbGeoTransform_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGeoTransform.SelectionChangeCommitted
        ' Set new transformation for both directions in the NewMapGTOS 

        ' remove current geotransformations
        Dim pGTCur As IGeoTransformation
        Dim pNewGTCur As IGeoTransformation
        pGTCur = DirectCast(cmbGeoTransform.SelectedItem, GTList).GT

        Dim dir As esriTransformDirection
        pNewMapGTOS.Reset()
        pNewMapGTOS.Next(dir, pNewGTCur)
        ' Every entry named like the previous choice is removed, in both directions. The name test
        ' here is case-sensitive, unlike DeleteGT.
        If Not pOldGT Is Nothing Then
            While Not pNewGTCur Is Nothing
                If pNewGTCur.Name = pOldGT.Name Then
                    pNewMapGTOS.Remove(dir, pNewGTCur)
                    ' Enumeration restarts after each removal. The loop ends after a full pass
                    ' that finds no match.
                    pNewMapGTOS.Reset()
                End If
                pNewMapGTOS.Next(dir, pNewGTCur)
            End While
        End If
        ' add new geotransformation selected in combo box
        If Not pGTCur Is Nothing Then
            pNewMapGTOS.Set(esriTransformDirection.esriTransformForward, pGTCur)
            pNewMapGTOS.Set(esriTransformDirection.esriTransformReverse, pGTCur)
        End If
        pOldGT = pGTCur
    End Sub

    ''' <summary>
    ''' The first matching TypeOf branch wins, so an object implementing several interfaces reports
    ''' the earliest one. Any error returns "unknown" with txt set to "error".
    ''' </summary>
    Function GetGTType(ByVal pGT As IGeoTransformation, Optional ByRef txt As String = "") As String
        ' Get name of geotransform and set parameters in string txt

        On Error GoTo Err_lblName
        ' get extra parameters
        If TypeOf pGT Is IMolodenskyTransformation Then
            Dim pMT As IMolodenskyTransformation = DirectCast(pGT, IMolodenskyTransformation)
            Dim dX, dY, dZ As Double
            pMT.GetParameters(dX, dY, dZ)
            txt = "Dx = " & dX & ", Dy = " & dY & ", Dz=" & dZ
            Return "MolodenskyTransformation"
        ElseIf TypeOf pGT Is ICompositeGeoTransformation Then
            Dim pCGT As ICompositeGeoTransformation = DirectCast(pGT, ICompositeGeoTransformation)
            txt = "count = " & pCGT.Count
            Return "CompositeGeoTransformation"
        ElseIf TypeOf pGT Is ICoordinateFrameTransformation Then
            Dim pCF As ICoordinateFrameTransformation = DirectCast(pGT, ICoordinateFrameTransformation)
            Dim dX, dY, dZ, dTx, dTy, dTz, dScaleDifference As Double
            pCF.GetParameters(dX, dY, dZ, dTx, dTy, dTz, dScaleDifference)
            txt = "Dx = " & dX & ", Dy = " & dY & ", Dz=" & dZ & ",Rx = " & dTx & ", Ry = " & dTy & ", Rz=" & dTz & ", S=" & dScaleDifference
            Return "CoordinateFrameTransformation"
        ElseIf TypeOf pGT Is IGeocentricTranslation Then
            Dim pGTNS As IGeocentricTranslation = DirectCast(pGT, IGeocentricTranslation)
            Dim dX, dY, dZ As Double
            pGTNS.GetParameters(dX, dY, dZ)
            txt = "Dx = " & dX & ", Dy = " & dY & ", Dz=" & dZ
            Return "GeocentricTranslation"
        ElseIf TypeOf pGT Is IGridTransformation Then
            Dim pGrid As IGridTransformation = DirectCast(pGT, IGridTransformation)
            txt = "Grid Dataset Name = " & pGrid.GridDatasetName
            Return "GridTransformation"
        ElseIf TypeOf pGT Is ILongitudeRotationTransformation Then
            Dim pLR As ILongitudeRotationTransformation = DirectCast(pGT, ILongitudeRotationTransformation)
            txt = "Rotation = " & pLR.Rotation
            Return "LongitudeRotationTransformation"
        ElseIf TypeOf pGT Is IMolodenskyBadekasTransformation Then
            Dim pMB As IMolodenskyBadekasTransformation = DirectCast(pGT, IMolodenskyBadekasTransformation)
            Dim dX, dY, dZ, dTx, dTy, dTz, dScaleDifference, dxcr, dycr, dzcr As Double
            pMB.GetParameters(dX, dY, dZ, dTx, dTy, dTz, dScaleDifference, dxcr, dycr, dzcr)
            txt = "Dx = " & dX & ", Dy = " & dY & ", Dz=" & dZ & ", Rx = " & dTx & ", Ry = " & dTy & ", Rz=" & dTz & ", S=" & dScaleDifference & _
                ", xcr = " & dxcr & ", ycr = " & dycr & ", zcr=" & dzcr
            Return "MolodenskyBadekasTransformation"
        ElseIf TypeOf pGT Is IPositionVectorTransformation Then
            Dim pPV As IPositionVectorTransformation = DirectCast(pGT, IPositionVectorTransformation)
            Dim dX, dY, dZ, dTx, dTy, dTz, dScaleDifference As Double
            pPV.GetParameters(dX, dY, dZ, dTx, dTy, dTz, dScaleDifference)
            txt = "Dx = " & dX & ", Dy = " & dY & ", Dz=" & dZ & ", Rx = " & dTx & ", Ry = " & dTy & ", Rz=" & dTz & ", S=" & dScaleDifference
            Return "PositionVectorTransformation"
        Else
            txt = ""
            Return "unknown"
        End If
Err_lblName:
        txt = "error"
        Return "unknown"
    End Function

    ''' <summary>
    ''' The default name joins the start system of A and the end system of B, each taken in its own
    ''' direction, with the first "GCS_" removed. For example, A forward GCS_P to GCS_Q and B
    ''' reverse GCS_R to GCS_S give "P_To_R". Any error returns Nothing.
    ''' </summary>
    Private Function CreateCompositeGT(ByVal Code_A As Integer, ByVal Direct_A As esriTransformDirection, _
                                         ByVal Code_B As Integer, ByVal Direct_B As esriTransformDirection, _
                                         Optional ByVal GTName As String = "") As IGeoTransformation
        ' Create composite transformation of two geographic transformations
        ' Direct_A and Direct_B can be either esriTransformForward or esriTransformReverse;
        ' Code_A and Code_B are the factory codes of geographic transformations; 
        ' GTName of LEN(GTName)=0 means that GTName need to be determined later in the code

        On Error GoTo ByeBye
        Dim SPfact As ISpatialReferenceFactory2 = New SpatialReferenceEnvironment
        Dim GeoT_A, GeoT_B As IGeoTransformation
        Dim geoTcomposite As ICompositeGeoTransformation
        Dim pGeoTransf As IGeoTransformation
        GeoT_A = SPfact.CreateGeoTransformation(Code_A)
        GeoT_B = SPfact.CreateGeoTransformation(Code_B)
        geoTcomposite = New CompositeGeoTransformation
        geoTcomposite.Add(Direct_A, GeoT_A)
        geoTcomposite.Add(Direct_B, GeoT_B)
        pGeoTransf = DirectCast(geoTcomposite, IGeoTransformation)
        If (Len(GTName) = 0) Then
            Dim CGCS_A, CGCS_B As IGeographicCoordinateSystem
            ' GetSpatialReferences returns the systems in forward order, from then to.
            GeoT_A.GetSpatialReferences(CGCS_A, CGCS_B)
            If Direct_A = esriTransformDirection.esriTransformForward Then
                GTName = Replace(CGCS_A.Name, "GCS_", "", 1, 1)
            Else
                GTName = Replace(CGCS_B.Name, "GCS_", "", 1, 1)
            End If
            GeoT_B.GetSpatialReferences(CGCS_A, CGCS_B)
            If Direct_B = esriTransformDirection.esriTransformForward Then
                GTName = GTName & "_To_" & Replace(CGCS_B.Name, "GCS_", "", 1, 1)
            Else
                GTName = GTName & "_To_" & Replace(CGCS_A.Name, "GCS_", "", 1, 1)
            End If
        End If
        pGeoTransf.Name = GTName   'just name it properly
        Return pGeoTransf
ByeBye:
        Return Nothing
    End Function
 
    Private Sub cmdPulkovoToGoogle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPulkovoToGoogle.Click
        ' request of PulkovoA_1942_To_WGS_1984_4(InvOld) instead of inverse:
        ' WGS_1984_To_WGS_1984_WGS_1984_G1150 * WGS_1984_G1150_To_PulkovoA_1942_Inv (InvOld)

        Dim compGeoT As IGeoTransformation = CreateCompositeGT(108100, esriTransformDirection.esriTransformForward, 1254, _
                esriTransformDirection.esriTransformReverse)  ' Pulkovo 1942 (3) -> WGS 84(G1150); Google -> WGS 84
        ' Names are matched case-insensitively in the map's set, not in the working copy.
        Dim eGT As IGeoTransformation = Me.ExistsGT(pMapGTOS, compGeoT.Name)   ' does it exist already?

        If Not eGT Is Nothing Then
            If MsgBox("Name " & compGeoT.Name & " exists in map transformations" & vbCrLf & _
                   "Do you want to replace it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Or does not short-circuit, so both sets are cleaned even if the first deletion
                ' fails.
                If Not DeleteGT(pMapGTOS, eGT) Or Not DeleteGT(pNewMapGTOS, eGT) Then
                    MsgBox("Can not delete " & eGT.Name)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If

        pNewMapGTOS.Set(esriTransformDirection.esriTransformForward, compGeoT)  ' couldn't redraw with .Remove()
        pNewMapGTOS.Set(esriTransformDirection.esriTransformReverse, compGeoT)  ' so had to insert one by hand
        ' send transformation to map GeoTranformationSet
        pMapGTOS.Set(esriTransformDirection.esriTransformForward, compGeoT)
        pMapGTOS.Set(esriTransformDirection.esriTransformReverse, compGeoT)

        ' refresh form
        lstGCS_SelectedIndexChanged(lstGCS, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Every entry whose name matches case-insensitively is removed, in both directions, restarting
    ''' after each removal. Nothing returns True, and any error returns False.
    ''' </summary>
    Private Function DeleteGT(ByVal pGTOS As IGeoTransformationOperationSet, ByVal pGT As IGeoTransformation) As Boolean
        ' remove geographic transformation

        On Error GoTo Err
        ' test whether geographic transformation exists in pGTOS
        If pGT Is Nothing Then Return True
        pGTOS.Reset()
        Dim pDir As esriTransformDirection
        Dim pGTTmp As IGeoTransformation
        pGTOS.Next(pDir, pGTTmp)
        ' upper for ESRI strange name changing
        While Not pGTTmp Is Nothing
            If pGTTmp.Name.ToUpper = pGT.Name.ToUpper Then
                pGTOS.Remove(pDir, pGTTmp)
                pGTOS.Reset()
            End If
            pGTOS.Next(pDir, pGTTmp)
        End While
        Return True
Err:
        Return False
    End Function

    ''' <summary>
    ''' Returns the first entry whose name matches case-insensitively, or Nothing.
    ''' </summary>
    Private Function ExistsGT(ByVal pGTOS As IGeoTransformationOperationSet, ByVal GTName As String) As IGeoTransformation
        ' Look for transformation of a given name in pGTOS operational set
        pGTOS.Reset()
        Dim flagStop As Boolean
        Dim pDirection As esriTransformDirection
        Dim pTmpGT As IGeoTransformation
        pGTOS.Next(pDirection, pTmpGT)
        While Not pTmpGT Is Nothing
            ' must be 'dummy' to catch doubling
            If pTmpGT.Name.ToUpper = GTName.ToUpper Then flagStop = True : Exit While
            pGTOS.Next(pDirection, pTmpGT)
        End While
        If flagStop Then Return pTmpGT Else Return Nothing  ' to comply ESRI practice
    End Function

    Private Sub cmdNewComposite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewComposite.Click
        Dim frmNewCompositeGT As New frmCompositeGT
        ' The composite dialog receives the map's set, not the working copy.
        frmNewCompositeGT.MapGTOS = MapGTOS
        frmNewCompositeGT.ShowDialog(Me)
        ' OkCancel is compared with MsgBoxResult.Ok, so the composite dialog must report its
        ' result in that enum.
        If frmNewCompositeGT.OkCancel = MsgBoxResult.Ok Then
            Dim pGT As IGeoTransformation = frmNewCompositeGT.pGTComposite
            ' add pGT into combo box and select it
            If Not pGT Is Nothing Then
                ' check whether pGT exists in pMapGTOS
                Dim eGT As IGeoTransformation = Me.ExistsGT(pMapGTOS, pGT.Name)   ' does it exist already?
                If Not eGT Is Nothing Then
                    If MsgBox("Name " & eGT.Name & " exists in map transformations" & vbCrLf & _
                           "Do you want to replace it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If Not DeleteGT(pMapGTOS, eGT) Or Not DeleteGT(pNewMapGTOS, eGT) Then
                            MsgBox("Can not delete " & eGT.Name)
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If
                ' send transformation to map coordinate trasformation set
                pNewMapGTOS.Set(esriTransformDirection.esriTransformForward, pGT)
                pNewMapGTOS.Set(esriTransformDirection.esriTransformReverse, pGT)
                ' send transformation to map GeoTranformationSet
                pMapGTOS.Set(esriTransformDirection.esriTransformForward, pGT)
                pMapGTOS.Set(esriTransformDirection.esriTransformReverse, pGT)

                ' refresh form
                lstGCS_SelectedIndexChanged(lstGCS, New System.EventArgs)
            End If
        End If
        frmNewCompositeGT.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
        Me.Finalize()
    End Sub

End Class
