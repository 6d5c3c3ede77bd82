Option Strict Off
Option Explicit On

Imports System.Drawing
Imports BricscadDb
Imports SpreadsheetGear

''' <summary>
''' Builds lines or polylines through surveyed points, using settings the user edits in this dialog.
''' Each settings control writes straight into the shared record gBlkDat(gIndx), and LstCve1/LstCve2
''' split the point keys into available and chosen. On OK, drawing takes one of two paths. With
''' gbSelPt set, it runs through the points already held in gBlkDat, using the settings of
''' gBlkDat(0); otherwise it goes key by key through LstCve2, loading each key's points and settings
''' with GetDatPt. objlin picks the entity: 0 sends each consecutive pair to DibLPt, while 1 and 2
''' build a flat coordinate array for DibPol. Every new entity goes into sslin, which then refills
''' the named selection set CVL_SELLINPT.
''' </summary>
Public Class FrmLinPt
    ''' <summary>
    ''' Holds the settings of the key last picked in LstCve2; it is filled by GetDatPt and used only
    ''' to refresh the controls.
    ''' </summary>
    Dim BlkData_Renamed As BlkData

    Public Sub New()
        MyBase.New()
        'Llamada requerida por el Diseñador de Windows Forms.
        InitializeComponent()
    End Sub

    Private Sub CboLayer_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CboLayer.SelectedIndexChanged
        ' All settings handlers write into the gBlkDat slot at gIndx, so gIndx must name a valid
        ' entry before the form loads; Load reads the same slot.
        gBlkDat(gIndx).Layer = CboLayer.Text
    End Sub

    Private Sub CboLineType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CboLineType.SelectedIndexChanged
        gBlkDat(gIndx).LineType = CboLineType.Text
    End Sub

    Private Sub ChkClosePol_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkClosePol.CheckStateChanged
        ' Indeterminate is treated like unchecked here.
        If ChkClosePol.CheckState = CheckState.Checked Then
            gBlkDat(gIndx).bClosePol = True
        Else
            gBlkDat(gIndx).bClosePol = False
        End If
    End Sub

    Private Sub ChkElev_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkElev.CheckStateChanged
        If ChkElev.CheckState = CheckState.Checked Then
            gBlkDat(gIndx).bElev = True
        Else
            gBlkDat(gIndx).bElev = False
        End If
    End Sub

    Private Sub CmbCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbCancel.Click
        ' Only hides the form; nothing is drawn, but settings already written into gBlkDat by the
        ' handlers stay changed.
        Me.Visible = False
    End Sub

    Private Sub CmbL1L2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL1L2.Click
        ' Walks backwards so RemoveAt(I) never shifts the indices still to be checked; with items
        ' 0 to 3 and 1 and 3 selected, 3 goes first, then 1, and LstCve2 receives them in reverse
        ' list order.
        For I = (LstCve1.Items.Count - 1) To 0 Step -1
            If LstCve1.GetSelected(I) Then
                LstCve2.Items.Add(LstCve1.Items.Item(I))
                LstCve1.Items.RemoveAt(I)
            End If
        Next
        ' Picking the first chosen key fires LstCve2_SelectedIndexChanged, which shows that key's
        ' stored settings in the controls.
        If LstCve2.SelectedIndex = -1 Then
            If LstCve2.Items.Count > 0 Then LstCve2.SelectedIndex = 0
        End If
    End Sub

    Private Sub CmbL1L2All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL1L2All.Click
        If LstCve1.Items.Count > 0 Then
            For I = 0 To (LstCve1.Items.Count - 1)
                LstCve1.SelectedIndex = I
                LstCve2.Items.Add(LstCve1.Items(I))
            Next

            ' The source list is emptied in one step after all keys have been appended to LstCve2.
            LstCve1.Items.Clear()
            If LstCve2.SelectedIndex = -1 Then LstCve2.SelectedIndex = 0
        End If
    End Sub

    Private Sub CmbL2L1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL2L1.Click
        ' LstCve2 allows one selection, so only the current key moves back.
        If LstCve2.SelectedIndex > -1 Then
            LstCve1.Items.Add(LstCve2.Text)
            LstCve2.Items.RemoveAt(LstCve2.SelectedIndex)
            ' If the removal left nothing selected, the first remaining key is selected so the
            ' controls keep showing a chosen key's settings.
            If LstCve2.SelectedIndex = -1 Then
                If LstCve2.Items.Count > 0 Then LstCve2.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub CmbL2L1All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL2L1All.Click
        If LstCve2.Items.Count > 0 Then
            For I = 0 To (LstCve2.Items.Count - 1)
                LstCve2.SelectedIndex = I
                LstCve1.Items.Add(LstCve2.Text)
            Next

            ' LstCve2 is left with no selection, so the controls keep the last shown key's values.
            LstCve2.Items.Clear()
        End If
    End Sub

    Private Sub CmbOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbOK.Click
        Dim P1(2), P2(2) As Double
        Dim Pc() As Double
        Dim BlkD As New BlkData
        Dim Indx, Ipt, jtmp, NumPt, icurpt As Integer
        Dim sslin() As Object = {}
        Dim NomCve As String
        ' Any failure jumps to ErrHand, which reports it and leaves the form open; entities drawn
        ' before the failure stay in the drawing but are not put into the selection set.
        On Error GoTo ErrHand
        Indx = 0
        icurpt = 0

        ' Point mode uses the entries of gBlkDat as the vertices, taking Datp(0) of each and the
        ' settings of gBlkDat(0) for the whole run.
        If gbSelPt Then
            BlkD = gBlkDat(0)

            'Vértice inicial
            CopyDatPt(P1, 0, BlkD)
            ' For polylines the first vertex seeds Pc with three values; for a 2D polyline the
            ' third slot is overwritten by the next point's X, as traced below.
            If BlkD.objlin <> 0 Then
                ReDim Pc(2)
                CopyP1P2(P1, Pc)
            End If

            gTabpt.ProgressBar1.Value = 0
            gTabpt.ProgressBar1.Minimum = 0
            ' Maximum is one past the last index, so the bar never reaches its end inside the
            ' loop.
            gTabpt.ProgressBar1.Maximum = UBound(gBlkDat) + 1

            For Ipt = 1 To UBound(gBlkDat)
                gTabpt.ProgressBar1.Value = Ipt
                CopyDatPt(P2, 0, gBlkDat(Ipt))
                If BlkD.objlin = 0 Then
                    DibLPt(P1, P2, BlkD, sslin, Indx)
                Else
                    If BlkD.objlin = 1 Then
                        ' With objlin 1 the vertices are X,Y pairs: for the second point NumPt =
                        ' 1*2+1 = 3, so Pc(2)=x1 and Pc(3)=y1, giving x0,y0,x1,y1. With objlin 2
                        ' they are triples: NumPt = 1*3+2 = 5, so Pc(3..5)=x1,y1,z1, giving
                        ' x0,y0,z0,x1,y1,z1.
                        NumPt = (icurpt + 1) * 2 + 1
                    Else
                        NumPt = (icurpt + 1) * 3 + 2
                    End If
                    ReDim Preserve Pc(NumPt)
                    If BlkD.objlin = 1 Then
                        Pc(NumPt - 1) = P2(0)
                        Pc(NumPt) = P2(1)
                    Else
                        Pc(NumPt - 2) = P2(0)
                        Pc(NumPt - 1) = P2(1)
                        Pc(NumPt) = P2(2)
                    End If
                End If
                icurpt = icurpt + 1
                ' The current point becomes the start of the next segment.
                CopyP1P2(P2, P1)
            Next Ipt
            If BlkD.objlin <> 0 Then
                DibPol(Pc, BlkD, sslin, Indx)
            End If
        Else
            ' In key mode each chosen key is drawn as its own entity or set of lines, with the
            ' settings stored for that key.
            gTabpt.ProgressBar1.Minimum = 0
            gTabpt.ProgressBar1.Maximum = LstCve2.Items.Count
            For jtmp = 0 To LstCve2.Items.Count - 1
                gTabpt.ProgressBar1.Value = jtmp
                NomCve = CType(LstCve2.Items(jtmp), String)
                GetDatPt(NomCve, BlkD)
                LstCve2.Items(jtmp) = NomCve

                gTabpt.ProgressBar1.Value = jtmp
                ' A key with a single point (upper bound 0) draws nothing, since at least two
                ' vertices are needed.
                If UBound(BlkD.Datp) > 0 Then
                    'Vértice inicial
                    CopyDatPt(P1, 0, BlkD)
                    If BlkD.objlin <> 0 Then
                        ' Pc is redimensioned for every key, so one key's vertices never carry
                        ' into the next polyline.
                        ReDim Pc(2)
                        CopyP1P2(P1, Pc)
                    End If

                    For Ipt = 1 To UBound(BlkD.Datp)
                        CopyDatPt(P2, Ipt, BlkD)

                        If BlkD.objlin = 0 Then
                            DibLPt(P1, P2, BlkD, sslin, Indx)
                        Else
                            If BlkD.objlin = 1 Then
                                ' Ipt starts at 1, so the same layout as in point mode holds: Ipt
                                ' = 2 for a 3D polyline gives NumPt = 8, filling Pc(6..8).
                                NumPt = Ipt * 2 + 1
                            Else
                                NumPt = Ipt * 3 + 2
                            End If
                            ReDim Preserve Pc(NumPt)
                            If BlkD.objlin = 1 Then
                                Pc(NumPt - 1) = P2(0)
                                Pc(NumPt) = P2(1)
                            Else
                                Pc(NumPt - 2) = P2(0)
                                Pc(NumPt - 1) = P2(1)
                                Pc(NumPt) = P2(2)
                            End If
                        End If
                        icurpt = icurpt + 1
                        CopyP1P2(P2, P1)
                    Next Ipt
                    If BlkD.objlin <> 0 Then
                        DibPol(Pc, BlkD, sslin, Indx)
                    End If
                End If
            Next jtmp
        End If
        gTabpt.ProgressBar1.Value = 0

        'Cambiamos el conjunto de selección con las nuevas líneas
        On Error Resume Next
        ' Deleting a set that does not exist raises an error, which Resume Next skips; recreating
        ' the set means it holds only the entities from this run.
        cadApp.ActiveDocument.SelectionSets.Item("CVL_SELLINPT").Delete()
        gSelLinPt = cadApp.ActiveDocument.SelectionSets.Add("CVL_SELLINPT")

        On Error GoTo ErrHand
        Dim TipEnt As Object
        For Each TipEnt In sslin
            gSelLinPt.Add(TipEnt)
        Next

        ' The main dialog's DelLines button is enabled so the lines just drawn can be removed
        ' through CVL_SELLINPT.
        gTabpt.ToolStrip1.Items("DelLines").Enabled = True  'Habilita el icono en la caja de diálogo principal
        cadApp.Update()

        Me.Visible = False

        Exit Sub

ErrHand:
        MsgBox("Error dibujando líneas entre puntos: " & Err.Description, , "Editor de puntos")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Copies the first three elements from the first argument into the second; it both seeds Pc
    ''' and advances P1 to P2.
    ''' </summary>
    Private Sub CopyP1P2(ByRef P1() As Double, ByRef P2() As Double)
        P2(0) = P1(0)
        P2(1) = P1(1)
        P2(2) = P1(2)
    End Sub

    ''' <summary>
    ''' For objlin 1 Vtx must be X,Y pairs for AddLightWeightPolyline; for any other value it must
    ''' be X,Y,Z triples for Add3DPoly.
    ''' </summary>
    Private Sub DibPol(ByRef Vtx() As Double, ByRef BlkD As BlkData, ByRef sslin() As Object, ByRef Indx As Integer)
        Dim idpolylin, id3dpoly, objret As Object

        If BlkD.objlin = 1 Then
            idpolylin = cadApp.ActiveDocument.ModelSpace.AddLightWeightPolyline(Vtx)
            objret = idpolylin
        Else
            id3dpoly = cadApp.ActiveDocument.ModelSpace.Add3DPoly(Vtx)
            objret = id3dpoly
        End If
        With objret
            .Layer = BlkD.Layer
            .color = BlkD.Color
            .Linetype = BlkD.LineType
        End With

        ' Closed is set on whichever polyline was just created.
        If BlkD.bClosePol Then
            If BlkD.objlin = 1 Then
                idpolylin.Closed = True
            Else
                id3dpoly.Closed = True
            End If
        End If

        ' sslin grows by one slot per entity; Indx is the running count shared by every DibPol and
        ' DibLPt call in one OK click.
        ReDim Preserve sslin(Indx)
        sslin(Indx) = objret
        Indx = Indx + 1
    End Sub

    ''' <summary>
    ''' Draws one segment, so n points give n-1 lines; the closure setting is not applied to lines.
    ''' </summary>
    Private Sub DibLPt(ByRef P1() As Double, ByRef P2() As Double, ByRef BlkD As BlkData, ByRef sslin() As Object, ByRef Indx As Integer)
        Dim ts As Object

        ts = cadApp.ActiveDocument.ModelSpace.AddLine(P1, P2)
        With ts
            .Layer = BlkD.Layer
            .color = BlkD.Color
            .Linetype = BlkD.LineType
        End With

        ReDim Preserve sslin(Indx)
        sslin(Indx) = ts
        Indx = Indx + 1
    End Sub

    ''' <summary>
    ''' The elevation choice is read from the checkbox rather than from BlkD.bElev, so every key
    ''' drawn in one run uses the checkbox's current state; unchecked puts every vertex at Z = 0.
    ''' </summary>
    Private Sub CopyDatPt(ByRef Pt() As Double, ByRef Indx As Integer, ByRef BlkD As BlkData)
        Pt(0) = BlkD.Datp(Indx).XYZ(0)
        Pt(1) = BlkD.Datp(Indx).XYZ(1)
        If ChkElev.CheckState = System.Windows.Forms.CheckState.Checked Then
            Pt(2) = BlkD.Datp(Indx).XYZ(2)
        Else
            Pt(2) = 0
        End If
    End Sub

    Private Sub CmbSelColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbSelColor.Click
        Dim Indx As Integer

        ' A result of -1 means no colour was chosen and leaves everything unchanged; 256 is stored
        ' as ByLayer and 0 as ByBlock.
        Indx = AcadColorDialog()
        If Indx <> -1 Then
            If Indx = 256 Then
                LblColor.Text = "ByLayer"
                ' ByLayer is previewed with the colour of the active layer.
                CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
            ElseIf Indx = 0 Then
                LblColor.Text = "ByBlock"
                CmbSelColor.BackColor = Color.FromArgb(270)
            Else
                LblColor.Text = Indx
                CmbSelColor.BackColor = ACItoRGB(Indx)
            End If
            gBlkDat(gIndx).Color = Indx
        End If
        Me.Focus()
    End Sub

    Private Sub FrmLinPt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHand
        ' Indx records the stage reached (0 line types, 1 layers, 2 InitRGB, 3 InitDatPtFrm), so
        ' the error message shows which step failed.
        Dim Indx As Short = 0

        ' Both lists are filled before InitDatPtFrm sets their Text from gBlkDat(0).
        LoadLineTypes()
        Indx = 1
        LoadLayers()
        Indx = 2
        InitRGB()
        If gbSelPt Then
            Indx = 3
            InitDatPtFrm()
        End If
        gbFrmBlkPt = False

        Exit Sub

ErrHand:
        MsgBox("Error iniciando caja diálogo para unir puntos: " & Err.Description & "(" & CStr(Indx) & ")")
        Err.Clear()

    End Sub

    Private Sub ImgLayerDialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImgLayerDialog.Click
        ' The lists are reloaded after the command so the combo box shows layers added there.
        SendCADCommand("(getlayer)", False)
        LoadLayers()
    End Sub

    Private Sub ImgLtypeDialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImgLtypeDialog.Click
        SendCADCommand("(getltype)", False)
        LoadLineTypes()
    End Sub

    Private Sub LstCve2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstCve2.SelectedIndexChanged
        Dim NomCve As String

        NomCve = LstCve2.Text

        ' Loads the stored settings of the chosen key and mirrors them into the controls.
        GetDatPt(NomCve, BlkData_Renamed)
        If BlkData_Renamed.Color = 256 Then
            LblColor.Text = "ByLayer"
        ElseIf BlkData_Renamed.Color = 0 Then
            LblColor.Text = "ByBlock"
        Else
            LblColor.Text = BlkData_Renamed.Color
        End If

        If BlkData_Renamed.Color = 256 Then
            CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
        Else
            CmbSelColor.BackColor = ACItoRGB(BlkData_Renamed.Color)
        End If

        ' Setting Text and CheckState here fires the change handlers above, which copy these
        ' values into gBlkDat(gIndx); setting Checked on the radio buttons does not fire their
        ' Click handlers.
        CboLineType.Text = BlkData_Renamed.LineType
        CboLayer.Text = BlkData_Renamed.Layer
        If BlkData_Renamed.bElev Then
            ChkElev.CheckState = CheckState.Checked
        Else
            ChkElev.CheckState = CheckState.Unchecked
        End If
        If BlkData_Renamed.bClosePol Then
            ChkClosePol.CheckState = CheckState.Checked
        Else
            ChkClosePol.CheckState = CheckState.Unchecked
        End If
        ' Any objlin other than 0 or 1 is shown as a 3D polyline, matching how DibPol treats it.
        If BlkData_Renamed.objlin = 0 Then
            OptDibLin.Checked = True
        ElseIf BlkData_Renamed.objlin = 1 Then
            OptDibPol.Checked = True
        Else
            OptDib3DPol.Checked = True
        End If
    End Sub

    Private Sub OptDib3DPol_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDib3DPol.Click
        gBlkDat(gIndx).objlin = 2
        ChkElev.Enabled = True
    End Sub

    Private Sub OptDibLin_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDibLin.Click
        gBlkDat(gIndx).objlin = 0
        ChkElev.Enabled = True
    End Sub

    Private Sub OptDibPol_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDibPol.Click
        ' A lightweight polyline stores only X,Y pairs, so elevation is switched off for this key
        ' and the checkbox is disabled.
        gBlkDat(gIndx).objlin = 1
        gBlkDat(gIndx).bElev = False
        ChkElev.Enabled = False
    End Sub

    Private Sub Toolbar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Open.Click, Save.Click
        Dim Button As System.Windows.Forms.ToolStripItem = eventSender
        ' Both toolbar buttons come here and are told apart by Name; errors from either are
        ' ignored.
        On Error Resume Next

        Select Case Button.Name
            Case "Open"
                If OpenFileDatPt(LstCve1, LstCve2) Then
                    ' Selecting the first loaded key fills the controls with its settings.
                    If LstCve2.Items.Count <> 0 Then LstCve2.SelectedIndex = 0
                End If
            Case "Save"
                ' Saving goes ahead only when ChkLinDat passes.
                If ChkLinDat() Then
                    SaveFileDatPt(LstCve2)
                End If
        End Select
    End Sub

    Private Sub LoadLineTypes()

        CboLineType.Items.Clear()
        Dim TipLin As Object
        ' Lists every line type in the active document and then restores the current key's line
        ' type as the combo text.
        For Each TipLin In cadApp.ActiveDocument.Linetypes
            CboLineType.Items.Add(TipLin.Name)
        Next
        CboLineType.Text = gBlkDat(gIndx).LineType
    End Sub

    Private Sub LoadLayers()

        CboLayer.Items.Clear()
        Dim objLayer As Object
        For Each objLayer In cadApp.ActiveDocument.Layers
            CboLayer.Items.Add(objLayer.Name)
        Next
        CboLayer.Text = gBlkDat(gIndx).Layer
    End Sub

    Private Sub InitDatPtFrm()
        ' Used only in point mode, where gBlkDat(0) carries the settings applied to the whole run
        ' in CmbOK_Click.
        With gBlkDat(0)
            If .Color = 256 Then
                LblColor.Text = "ByLayer"
            ElseIf .Color = 0 Then
                LblColor.Text = "ByBlock"
            Else
                LblColor.Text = .Color
            End If
            If .Color = 256 Then
                CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
            Else
                CmbSelColor.BackColor = ACItoRGB(.Color)
            End If
            CboLayer.Text = .Layer
            CboLineType.Text = .LineType
            If .bElev Then
                ChkElev.CheckState = CheckState.Checked
            Else
                ChkElev.CheckState = CheckState.Unchecked
            End If
            If .bClosePol Then
                ChkClosePol.CheckState = CheckState.Checked
            Else
                ChkClosePol.CheckState = CheckState.Unchecked
            End If
            If .objlin = 0 Then
                OptDibLin.Checked = True
            ElseIf .objlin = 1 Then
                OptDibPol.Checked = True
            Else
                OptDib3DPol.Checked = True
            End If
        End With
    End Sub

    Private Function ChkLinDat() As Boolean
        Dim Cumple As Boolean

        Cumple = True
        ' In key mode at least one key must be chosen; in point mode the check always passes.
        If Not gbSelPt Then
            If LstCve2.Items.Count = 0 Then
                MsgBox("No existen claves seleccionadas.", , "Editor de puntos")
                Cumple = False
            End If
        End If

        Return Cumple
    End Function

    Private Sub CmbHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbHelp.Click
        HlpEdPts(Me)
    End Sub
End Class
