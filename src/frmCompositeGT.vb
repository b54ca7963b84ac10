' Lets the user build a composite geographic transformation by chaining two existing
' transformations, each applied forward or in reverse. The caller must set MapGTOS before the form
' loads, because Load fills both name lists from that operation set. Validating a combo box
' resolves its text to a transformation, stores it in pGTarr and flags the slot in isCorrect.
' CreateMessage and CreateGTComposite read those two arrays to check that the first step's output
' matches the second step's input. After the form closes, the caller reads OkCancel and
' pGTComposite.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geometry
Imports System.ComponentModel

Public Class frmCompositeGT

    ''' <summary>
    ''' Per-slot flags; slot 0 is the first step and slot 1 the second, and a flag is true only once
    ''' that slot's transformation and its spatial references have been read.
    ''' </summary>
    Private isCorrect(1) As Boolean
    Dim pGTarr(1) As ESRI.ArcGIS.Geometry.IGeoTransformation
    ''' <summary>
    ''' Starts as Cancel, so closing the window without a button still reports Cancel.
    ''' </summary>
    Public OkCancel As MsgBoxResult = MsgBoxResult.Cancel
    Public pGTComposite As IGeoTransformation

    Private pMapGTOS As IGeoTransformationOperationSet
    ''' <summary>
    ''' Write-only and never null-checked, so it must be assigned before the form is shown.
    ''' </summary>
    Public WriteOnly Property MapGTOS() As IGeoTransformationOperationSet
        Set(ByVal value As IGeoTransformationOperationSet)
            pMapGTOS = value
        End Set
    End Property


    Private Sub txtCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub CreateMessage()
        Dim middleCS1 As String = ""
        Dim middleCS2 As String = ""
        Dim startCS As String
        Dim endCS As String

        If isCorrect(0) Then
            Dim pgt1 As IGeoTransformation = pGTarr(0)
            Dim pSp1f As ISpatialReference
            Dim pSp1t As ISpatialReference
            pgt1.GetSpatialReferences(pSp1f, pSp1t)
            ' Index 0 means forward: the step starts at its "from" system and ends at its "to"
            ' system, and index 1 swaps them.
            If cmbDirection1.SelectedIndex = 0 Then
                ' Removes only the first "GCS_", searching from position 1, so "GCS_Foo" becomes
                ' "Foo".
                startCS = Replace(pSp1f.Name, "GCS_", "", 1, 1)
                middleCS1 = Replace(pSp1t.Name, "GCS_", "", 1, 1)
            Else
                startCS = Replace(pSp1t.Name, "GCS_", "", 1, 1)
                middleCS1 = Replace(pSp1f.Name, "GCS_", "", 1, 1)
            End If
        Else
            startCS = ""
        End If
        If isCorrect(1) Then
            Dim pgt2 As IGeoTransformation = pGTarr(1)
            Dim pSp2f As ISpatialReference
            Dim pSp2t As ISpatialReference
            pgt2.GetSpatialReferences(pSp2f, pSp2t)
            ' For the second step the end system is the far side and the middle system is the near
            ' side. For example, forward A->B followed by forward B->C gives B on both sides, so
            ' they match.
            If cmbDirection2.SelectedIndex = 0 Then
                endCS = Replace(pSp2t.Name, "GCS_", "", 1, 1)
                middleCS2 = Replace(pSp2f.Name, "GCS_", "", 1, 1)
            Else
                endCS = Replace(pSp2f.Name, "GCS_", "", 1, 1)
                middleCS2 = Replace(pSp2t.Name, "GCS_", "", 1, 1)
            End If
        Else
            endCS = ""
        End If
        lblMessage.Text = startCS & " _To_ " & endCS
        ' When only one slot is valid, one middle name stays empty and the mismatch is shown. When
        ' neither slot is valid, both are empty and no error is shown.
        If middleCS1 <> middleCS2 Then
            lblErr.ForeColor = Color.Red
            lblErr.Text = "Middle CSs are not equal" & vbCrLf & middleCS1 & "->" & middleCS2
        Else
            lblErr.ForeColor = Color.Black
            lblErr.Text = ""
        End If
    End Sub

    Private Function CreateGTComposite() As ESRI.ArcGIS.Geometry.IGeoTransformation
        ' Any runtime error jumps to the label at the end, so the function returns Nothing to the
        ' OK handler.
        On Error GoTo errHandler
        Dim middleCS1 As String = ""
        Dim middleCS2 As String = ""
        ' This local variable hides the public field of the same name, and the field is set only
        ' by the caller of this function.
        Dim pGTComposite As ICompositeGeoTransformation = New CompositeGeoTransformation
        Dim startCS, endCS As String
        If isCorrect(0) Then
            Dim pgt1 As IGeoTransformation = pGTarr(0)
            Dim pSp1f As ISpatialReference
            Dim pSp1t As ISpatialReference
            pgt1.GetSpatialReferences(pSp1f, pSp1t)
            If cmbDirection1.SelectedIndex = 0 Then
                startCS = Replace(pSp1f.Name, "GCS_", "", 1, 1)
                middleCS1 = Replace(pSp1t.Name, "GCS_", "", 1, 1)
            Else
                startCS = Replace(pSp1t.Name, "GCS_", "", 1, 1)
                middleCS1 = Replace(pSp1f.Name, "GCS_", "", 1, 1)
            End If
        Else
            startCS = ""
        End If
        If isCorrect(1) Then
            Dim pgt2 As IGeoTransformation = pGTarr(1)
            Dim pSp2f As ISpatialReference
            Dim pSp2t As ISpatialReference
            pgt2.GetSpatialReferences(pSp2f, pSp2t)
            If cmbDirection2.SelectedIndex = 0 Then
                endCS = Replace(pSp2t.Name, "GCS_", "", 1, 1)
                middleCS2 = Replace(pSp2f.Name, "GCS_", "", 1, 1)
            Else
                endCS = Replace(pSp2f.Name, "GCS_", "", 1, 1)
                middleCS2 = Replace(pSp2t.Name, "GCS_", "", 1, 1)
            End If
        Else
            endCS = ""
        End If
        lblMessage.Text = startCS & " _To_ " & endCS
        If middleCS1 <> middleCS2 Then
            lblErr.ForeColor = Color.Red
            lblErr.Text = "Middle CSs are not equal" & vbCrLf & middleCS1 & "->" & middleCS2
        Else
            lblErr.ForeColor = Color.Black
            lblErr.Text = ""
        End If

        ' A composite is built only when both slots are valid and their middle systems agree;
        ' otherwise the result is Nothing.
        If isCorrect(0) And isCorrect(1) And middleCS1 = middleCS2 Then
            ' The combo index is passed directly as the transform direction, so the direction list
            ' order must match the enum values, with 0 meaning forward as elsewhere in this form.
            pGTComposite.Add(cmbDirection1.SelectedIndex, pGTarr(0))
            pGTComposite.Add(cmbDirection2.SelectedIndex, pGTarr(1))
            Dim pgtret As IGeoTransformation = pGTComposite
            pgtret.Name = startCS & " _To_ " & endCS
            Return pgtret
        Else
            pGTComposite = Nothing
            Return Nothing
        End If
errHandler:
    End Function

    Private Sub frmCompositeGT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbDirection1.SelectedIndex = 0
        cmbDirection2.SelectedIndex = 0
        ' Reset rewinds the operation set's shared cursor, which cmbGT_Validating also moves.
        pMapGTOS.Reset()
        Dim pEsriTransformDirection As ESRI.ArcGIS.Geometry.esriTransformDirection
        Dim pGeoTransformation As ESRI.ArcGIS.Geometry.IGeoTransformation
        pMapGTOS.Next(pEsriTransformDirection, pGeoTransformation)
        While Not pGeoTransformation Is Nothing
            ' Names are checked against the first list only, but they are added to both, so the
            ' two lists stay identical and free of duplicates.
            If cmbGT1.FindStringExact(pGeoTransformation.Name) < 0 Then
                cmbGT1.Items.Add(pGeoTransformation.Name)
                cmbGT2.Items.Add(pGeoTransformation.Name)
            End If
            pMapGTOS.Next(pEsriTransformDirection, pGeoTransformation)
        End While
    End Sub

    Private Sub cmbDirection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDirection1.SelectedIndexChanged, cmbDirection2.SelectedIndexChanged
        CreateMessage()
    End Sub

    Private Sub OKCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, cmdOK.Click

        ' Both buttons share this handler and are told apart by control name.
        Select Case DirectCast(sender, Button).Name
            Case "cmdOK"
                OkCancel = MsgBoxResult.Ok
                pGTComposite = CreateGTComposite()
            Case "cmdCancel"
                OkCancel = MsgBoxResult.Cancel
                pGTComposite = Nothing
        End Select
        ' Closing a form shown with ShowDialog hides it without disposing it, so the caller can
        ' still read OkCancel and pGTComposite, and the owner is enabled again.
        Me.Close()
    End Sub

    Private Sub cmbGT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbGT1.Validating, cmbGT2.Validating
        Dim pMapGT As ESRI.ArcGIS.Geometry.IGeoTransformation = Nothing
        Dim pDirect As ESRI.ArcGIS.Geometry.esriTransformDirection
        ' The slot comes from the last character of the sender's name, so "cmbGT2" gives 2, which
        ' maps to array slot 1 and to lblDescription2.
        Dim iIndex As Integer = Microsoft.VisualBasic.Right(DirectCast(sender, ComboBox).Name, 1)
        ' The slot is cleared first, so any path that fails below leaves it marked invalid.
        isCorrect(iIndex - 1) = False
        pGTarr(iIndex - 1) = Nothing
        If DirectCast(sender, ComboBox).SelectedIndex < 0 Then
            ' Text that is not a list item but is numeric is treated as a transformation code.
            ' Creation errors are swallowed, which leaves pMapGT as Nothing.
            If IsNumeric(DirectCast(sender, ComboBox).Text) Then
                Dim iGTcode As Integer = CType(DirectCast(sender, ComboBox).Text, Integer)
                Dim pSpRefFact As ESRI.ArcGIS.Geometry.ISpatialReferenceFactory2 = New ESRI.ArcGIS.Geometry.SpatialReferenceEnvironment
                Try
                    pMapGT = pSpRefFact.CreateGeoTransformation(iGTcode)
                Catch eee As Exception
                End Try
            Else
                ' Non-numeric text selects the exactly matching list item, or sets the index to -1
                ' if there is none.
                DirectCast(sender, ComboBox).SelectedIndex = DirectCast(sender, ComboBox).FindStringExact(DirectCast(sender, ComboBox).Text)
            End If
        End If
        ' Typed numeric codes still have index -1 here, so they skip this search and keep the
        ' factory result.
        If DirectCast(sender, ComboBox).SelectedIndex >= 0 Then
            Dim sGtName As String = DirectCast(sender, ComboBox).Text
            pMapGTOS.Reset()
            pMapGTOS.Next(pDirect, pMapGT)
            ' The loop ends with pMapGT as Nothing when no name matches, which leads to the
            ' "error" label.
            While Not pMapGT Is Nothing
                If pMapGT.Name = sGtName Then
                    GoTo found
                Else
                    pMapGTOS.Next(pDirect, pMapGT)
                End If
            End While
        End If
found:
        If Not pMapGT Is Nothing Then
            Dim pSpF As ISpatialReference
            Dim pSpT As ISpatialReference
            Try
                pGTarr(iIndex - 1) = pMapGT
                pMapGT.GetSpatialReferences(pSpF, pSpT)
                CType(Me.Controls("lblDescription" & iIndex), Label).Text = Replace(pSpF.Name, "GCS_", "", 1, 1) & "_To_" & Replace(pSpT.Name, "GCS_", "", 1, 1)
                ' Set last, so the slot counts as valid only if reading the spatial references and
                ' writing the description both succeeded.
                isCorrect(iIndex - 1) = True
            Catch ex As Exception
            End Try
        End If
        If isCorrect(iIndex - 1) = False Then
            CType(Me.Controls("lblDescription" & iIndex), Label).Text = "error"
        End If
        ' Refreshes the summary and middle-system check after every validation, as the direction
        ' combo boxes also do.
        CreateMessage()
    End Sub


End Class
