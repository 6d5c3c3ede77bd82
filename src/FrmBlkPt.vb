Imports BricscadApp
Imports BricscadDb

Public Class FrmBlkPt
    ''' <summary>
    ''' Holds the settings of the key currently shown in LstCve2. LstCve2_SelectedIndexChanged fills
    ''' it through GetDatPt, and the form's controls are then loaded from it.
    ''' </summary>
    Dim BlkData_Renamed As BlkData
    Dim gBlkIns As Long

    ''' <summary>
    ''' Layer, line type, block name, colour, scale, offset and rotation edits all write straight
    ''' into gBlkDat(gIndx). CmbOK later reads them from gBlkDat(0) or through GetDatPt.
    ''' </summary>
    Private Sub CboLayer_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CboLayer.SelectedIndexChanged
        gBlkDat(gIndx).Layer = CboLayer.Text
    End Sub

    Private Sub CboLineType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CboLineType.SelectedIndexChanged
        gBlkDat(gIndx).LineType = CboLineType.Text
    End Sub

    ''' <summary>
    ''' Hiding instead of closing keeps the form instance and its control contents for the next time
    ''' it is shown.
    ''' </summary>
    Private Sub CmbCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbCancel.Click
        Me.Visible = False
    End Sub

    Private Sub CmbL1L2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL1L2.Click
        Dim i As Integer

        ' Walks backwards because RemoveAt shifts later items down; going forwards would skip the
        ' item after each removed one.
        For i = LstCve1.Items.Count - 1 To 0 Step -1
            If LstCve1.GetSelected(i) Then
                LstCve2.Items.Add(LstCve1.Items(i))
                LstCve1.Items.RemoveAt(i)
            End If
        Next
        ' Selecting the first destination key fires LstCve2_SelectedIndexChanged, so the settings
        ' controls show that key's data.
        If LstCve2.SelectedIndex = -1 And LstCve2.Items.Count > 0 Then
            LstCve2.SelectedIndex = 0
        End If
    End Sub

    Private Sub CmbL1L2All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL1L2All.Click
        Dim i As Integer

        If LstCve1.Items.Count > 0 Then
            ' Items are copied first and LstCve1 is cleared once afterwards, so indices stay
            ' stable during the loop.
            For i = 0 To LstCve1.Items.Count - 1
                LstCve1.SelectedIndex = i
                LstCve2.Items.Add(LstCve1.Items(i))
            Next
            LstCve1.Items.Clear()
            ' Count is known to be above zero here, so index 0 exists.
            If LstCve2.SelectedIndex = -1 Then
                LstCve2.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub CmbL2L1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL2L1.Click
        If LstCve2.SelectedIndex > -1 Then
            ' LstCve2 is single-select, so Text is the selected key being moved back.
            LstCve1.Items.Add(LstCve2.Text)
            LstCve2.Items.RemoveAt(LstCve2.SelectedIndex)
            If LstCve2.SelectedIndex = -1 And LstCve2.Items.Count > 0 Then
                LstCve2.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub CmbL2L1All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbL2L1All.Click
        Dim i As Integer

        If LstCve2.Items.Count > 0 Then
            ' Each SelectedIndex assignment makes Text the item at i. It also fires
            ' LstCve2_SelectedIndexChanged once per item before the list is cleared.
            For i = 0 To LstCve2.Items.Count - 1
                LstCve2.SelectedIndex = i
                LstCve1.Items.Add(LstCve2.Text)
            Next
            LstCve2.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the chosen symbol at survey points, puts the results into a fresh named selection
    ''' set, and hides the form. Any error jumps to errMsg, which reports the op stage reached.
    ''' </summary>
    Private Sub CmbOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbOK.Click
        Dim nEnt() As Object
        Dim ins_pt(0 To 2) As Double
        Dim datp As BlkData
        datp = New BlkData
        Dim clavep As DatPt()
        Dim blkName As String
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim op As String
        Dim pp As Object

        On Error GoTo errMsg
        ' In the gbSelPt mode, one block name and the settings held in gBlkDat(0) are applied to
        ' every gBlkDat entry. Each entry gets only one insertion, at the first point of its Datp.
        If gbSelPt Then
            blkName = gBlkDat(0).blkName
            If Len(blkName) = 0 Then
                MsgBox("Seleccione block a insertar.", MsgBoxStyle.OkOnly, "Editor de puntos")
                Exit Sub
            End If
            gTabpt.ProgressBar1.Minimum = 0
            ' Maximum is the entry count, while Value only goes up to count - 1, so the bar never
            ' reaches its end. It is reset to 0 after the loop.
            gTabpt.ProgressBar1.Maximum = UBound(gBlkDat) + 1
            For i = 0 To UBound(gBlkDat)
                gTabpt.ProgressBar1.Value = i
                datp = gBlkDat(i)
                clavep = datp.Datp
                datp.blkName = blkName
                datp.Layer = gBlkDat(0).Layer
                datp.LineType = gBlkDat(0).LineType
                datp.Color = gBlkDat(0).Color
                datp.bEsc = gBlkDat(0).bEsc
                datp.EscXYZ(0) = gBlkDat(0).EscXYZ(0)
                datp.EscXYZ(1) = gBlkDat(0).EscXYZ(1)
                datp.EscXYZ(2) = gBlkDat(0).EscXYZ(2)
                datp.Rot = gBlkDat(0).Rot
                datp.Width = gBlkDat(0).Width
                datp.Height = gBlkDat(0).Height
                datp.OffXYZ(0) = gBlkDat(0).OffXYZ(0)
                datp.OffXYZ(1) = gBlkDat(0).OffXYZ(1)
                datp.OffXYZ(2) = gBlkDat(0).OffXYZ(2)
                ' The insertion point is the survey point plus the offset. For example, point
                ' (100, 200, 5) with offset (0.5, -0.5, 0) gives (100.5, 199.5, 5).
                ins_pt(0) = clavep(0).XYZ(0) + datp.OffXYZ(0)
                ins_pt(1) = clavep(0).XYZ(1) + datp.OffXYZ(1)
                ins_pt(2) = clavep(0).XYZ(2) + datp.OffXYZ(2)
                ' The entry index i is used as the slot in nEnt for the inserted object.
                InsBlkPt(datp, ins_pt, nEnt, i)
            Next i
        Else
            ' Every selected key must have a block, or nothing is inserted.
            If Not VerifBlkDat() Then
                gTabpt.ProgressBar1.Value = 0
                Exit Sub
            End If
            ' op marks the stage (1 reading key data, 2 inserting, 3 key finished) so the error
            ' message shows where it stopped.
            op = 1
            n = 0
            gTabpt.ProgressBar1.Minimum = 0
            gTabpt.ProgressBar1.Maximum = LstCve2.Items.Count
            For i = 0 To LstCve2.Items.Count - 1
                gTabpt.ProgressBar1.Value = i
                With LstCve2.Items
                    ' GetDatPt fills datp with that key's stored settings and its list of points
                    ' in Datp.
                    GetDatPt(.Item(i), datp)
                End With
                op = 2
                clavep = datp.Datp
                ' In this mode every point of the key receives the symbol, unlike the gbSelPt
                ' branch.
                For j = 0 To UBound(clavep)
                    ins_pt(0) = clavep(j).XYZ(0) + datp.OffXYZ(0)
                    ins_pt(1) = clavep(j).XYZ(1) + datp.OffXYZ(1)
                    ins_pt(2) = clavep(j).XYZ(2) + datp.OffXYZ(2)
                    ' n counts insertions across all keys, so each inserted entity gets its own
                    ' nEnt slot.
                    InsBlkPt(datp, ins_pt, nEnt, n)
                    n = n + 1
                Next j
                op = 3
            Next i
        End If

        'Borrar selección anterior
        On Error Resume Next
        ' Item raises an error when the named set does not exist yet, which Resume Next ignores.
        ' The set is then created fresh each run.
        cadApp.ActiveDocument.SelectionSets.Item("CVL_SELBLKPT").Delete()
        gSelBlkPt = cadApp.ActiveDocument.SelectionSets.Add("CVL_SELBLKPT")

        On Error GoTo errMsg

        gTabpt.ProgressBar1.Value = 0
        For Each pp In nEnt
            gSelBlkPt.Add(pp)
        Next pp

        ' Inserted symbols now exist, so the main table form's DelBlks tool is enabled.
        gTabpt.ToolStrip1.Items.Item("DelBlks").Enabled = True
        ' Redraws the drawing so the new inserts show before the dialog hides.
        cadApp.Update()
        Me.Visible = False
        Exit Sub
errMsg:
        MsgBox("Error insertando símbolos en puntos(" & op & ") :" & Err.Description, MsgBoxStyle.OkOnly, "Editor de puntos")
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Runs the same checks as the start of CmbOK_Click. It returns True only when insertion data
    ''' is complete, and the Save button uses it before writing.
    ''' </summary>
    Private Function ChkBlkDat() As Boolean
        Dim blkName As String

        ChkBlkDat = False
        If gbSelPt Then
            blkName = gBlkDat(0).blkName
            If Len(blkName) = 0 Then
                MsgBox("Seleccione block a insertar.", MsgBoxStyle.OkOnly, "Editor de puntos")
                Exit Function
            End If
        Else
            If Not VerifBlkDat() Then Exit Function
        End If
        ChkBlkDat = True
    End Function

    ''' <summary>
    ''' Inserts one block reference at insPt and stores it at ssblk(i), growing the array to fit.
    ''' blkDat.bEsc chooses between explicit X/Y/Z scales and fitting to the Width and Height units.
    ''' </summary>
    Private Sub InsBlkPt(ByRef blkDat As BlkData, ByRef insPt() As Double, ByRef ssblk() As Object, ByRef i As Integer)
        Dim nEnt As Object
        Dim esc_x As Double, esc_y As Double
        Dim xyzMin = New Object
        Dim xyzMax = New Object

        If blkDat.bEsc Then
            nEnt = cadApp.ActiveDocument.ModelSpace.InsertBlock(insPt, blkDat.blkName, blkDat.EscXYZ(0), blkDat.EscXYZ(1), blkDat.EscXYZ(2), blkDat.Rot)
        Else
            'Obtener dimensiones bounding box del bloque para obtener las escalas
            'necesarias para ajustar el bloque a las unidades solicitadas
            nEnt = cadApp.ActiveDocument.ModelSpace.InsertBlock(insPt, blkDat.blkName, 1, 1, 1, 0)
            nEnt.GetBoundingBox(xyzMin, xyzMax)
            ' A zero-width extent (a block with no X span) keeps scale 1 and avoids dividing by
            ' zero.
            If xyzMax(0) = xyzMin(0) Then
                esc_x = 1
            Else
                ' The scale is the target size divided by the natural extent. For example, Width 2
                ' with a box from x 0.5 to 1.5 gives esc_x = 2 / 1 = 2.
                esc_x = blkDat.Width / (xyzMax(0) - xyzMin(0))
            End If
            If xyzMax(1) = xyzMin(1) Then
                esc_y = 1
            Else
                esc_y = blkDat.Height / (xyzMax(1) - xyzMin(1))
            End If
            nEnt.Delete()
            On Error GoTo errMsg
            ' The fitted insert always uses Z scale 1. Rotation is applied afterwards about the
            ' insertion point, so the fit is measured on the unrotated shape.
            nEnt = cadApp.ActiveDocument.ModelSpace.InsertBlock(insPt, blkDat.blkName, esc_x, esc_y, 1, 0)
            nEnt.Rotate(insPt, blkDat.Rot)
        End If
        ' 256 is treated as ByLayer throughout the form. In that case no colour is set on the
        ' insert.
        If blkDat.Color <> 256 Then
            nEnt.color = blkDat.Color
        End If
        nEnt.Linetype = blkDat.LineType
        nEnt.Layer = blkDat.Layer
        ' Preserve keeps earlier inserts. Because i only grows across calls, the array ends up
        ' holding every inserted entity.
        ReDim Preserve ssblk(0 To i)
        ssblk(i) = nEnt
        Exit Sub
errMsg:
        MsgBox("Error insertando símbolo en punto: " & Err.Description)
        Err.Clear()
    End Sub

    Private Sub CmbSelColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbSelColor.Click
        Dim ColorIndx As Integer

        ' AcadColorDialog returns -1 when nothing is chosen, 256 for ByLayer, 0 for ByBlock, or a
        ' colour index.
        ColorIndx = AcadColorDialog()
        If ColorIndx = -1 Then Exit Sub
        If ColorIndx = 256 Then
            LblColor.Text = "ByLayer"
            ' ByLayer has no colour of its own, so the swatch shows the active layer's colour.
            CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
        ElseIf ColorIndx = 0 Then
            LblColor.Text = "ByBlock"
            CmbSelColor.BackColor = Color.FromArgb(270)
        Else
            LblColor.Text = CStr(ColorIndx)
            CmbSelColor.BackColor = ACItoRGB(ColorIndx)
        End If
        ' The dialog result is stored as Short, including 0 and 256, so the later checks can
        ' recognise ByLayer and ByBlock.
        gBlkDat(gIndx).Color = CShort(ColorIndx)
    End Sub

    Private Sub CmbSelFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbSelFile.Click
        Dim fn As String
        Dim sTemp As Object
        Dim sLastName As String

        fn = SelectDwgFile()
        If fn = "" Then Exit Sub
        gBlkDat(gIndx).fname = fn
        sTemp = Split(fn, "\")
        sLastName = sTemp(UBound(sTemp))
        ' Drops the last four characters (the extension) from the file name. For example,
        ' "...\Arbol.dwg" becomes "Arbol".
        gBlkDat(gIndx).blkName = Mid(sLastName, 1, Len(sLastName) - 4)
        LstBlk.Text = gBlkDat(gIndx).blkName
    End Sub

    Private Sub FrmBlkPt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Line types and layers read gBlkDat(gIndx) to restore their text, and InitDatPtFrm reads
        ' gBlkDat(0). All of them need gBlkDat to be filled before the form loads.
        LoadLineTypes()
        LoadLayers()
        InitRGB()
        AddBlkName()
        InitDatPtFrm()
        gbFrmBlkPt = True
        ' Setting the index fires LstBlk_SelectedIndexChanged, which records the first symbol in
        ' gBlkDat(gIndx) and shows its preview.
        LstBlk.SelectedIndex = 0
    End Sub

    Private Sub ImgLayerDialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImgLayerDialog.Click
        ' After the CAD command runs, the list is rebuilt so layers created there become
        ' selectable.
        SendCADCommand("(getlayer)", False)
        LoadLayers()
    End Sub

    Private Sub ImgLtypeDialog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImgLtypeDialog.Click
        SendCADCommand("(getltype)", False)
        LoadLineTypes()
    End Sub

    Private Sub LstBlk_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstBlk.SelectedIndexChanged
        gBlkDat(gIndx).blkName = LstBlk.Text
        ' The preview path is built the same way AddBlkName lists symbols: the application folder,
        ' the symbol subfolder, then the name plus ".dwg".
        GetDWGPreview(GetAppPath() & "\Simbología puntos\" & LstBlk.Text & ".dwg", picBoxDWG)
    End Sub

    Private Sub LstCve2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstCve2.SelectedIndexChanged
        ' Mirrors the selected key's stored settings into every control. LstBlk.Text selects a
        ' matching symbol, which in turn writes its name into gBlkDat(gIndx).
        GetDatPt((LstCve2.Text), BlkData_Renamed)
        If BlkData_Renamed.Color = 256 Then
            LblColor.Text = "ByLayer"
        ElseIf BlkData_Renamed.Color = 0 Then
            LblColor.Text = "ByBlock"
        Else
            LblColor.Text = CStr(BlkData_Renamed.Color)
        End If
        If BlkData_Renamed.Color = 256 Then
            CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
        Else
            CmbSelColor.BackColor = ACItoRGB(BlkData_Renamed.Color)
        End If
        TxbRot.Text = CStr(BlkData_Renamed.Rot)
        CboLineType.Text = BlkData_Renamed.LineType
        CboLayer.Text = BlkData_Renamed.Layer
        ' Len gives a nonzero count, which is read as True when the key has a block name.
        If Len(BlkData_Renamed.blkName) Then
            LstBlk.Text = BlkData_Renamed.blkName
        Else
            LstBlk.SelectedIndex = -1
            picBoxDWG.Visible = False
        End If
        If BlkData_Renamed.bEsc Then
            ' Setting Checked in code does not raise the Click handlers, so gBlkDat(gIndx).bEsc is
            ' not changed here; the size fields of the shown mode are made editable as they do.
            OptEsc.Checked = True
            TxbHeight.Enabled = False
            TxbWide.Enabled = False
            TxbEscX.Enabled = True
            TxbEscY.Enabled = True
            TxbEscZ.Enabled = True
            TxbEscX.Text = CStr(BlkData_Renamed.EscXYZ(0))
            TxbEscY.Text = CStr(BlkData_Renamed.EscXYZ(1))
            TxbEscZ.Text = CStr(BlkData_Renamed.EscXYZ(2))
        Else
            OptUnits.Checked = True
            TxbHeight.Enabled = True
            TxbWide.Enabled = True
            TxbEscX.Enabled = False
            TxbEscY.Enabled = False
            TxbEscZ.Enabled = False
            TxbWide.Text = CStr(BlkData_Renamed.Width)
            TxbHeight.Text = CStr(BlkData_Renamed.Height)
        End If
        TxbOffX.Text = CStr(BlkData_Renamed.OffXYZ(0))
        TxbOffY.Text = CStr(BlkData_Renamed.OffXYZ(1))
        TxbOffZ.Text = CStr(BlkData_Renamed.OffXYZ(2))
    End Sub

    ''' <summary>
    ''' The two option handlers switch which size fields are editable and set bEsc, which InsBlkPt
    ''' reads to choose scale or fit. Each refills its fields from gBlkDat(gIndx).
    ''' </summary>
    Private Sub OptEsc_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptEsc.Click
        OptUnits.Checked = False
        TxbHeight.Enabled = False
        TxbWide.Enabled = False
        TxbEscX.Enabled = True
        TxbEscY.Enabled = True
        TxbEscZ.Enabled = True
        TxbEscX.Text = CStr(gBlkDat(gIndx).EscXYZ(0))
        TxbEscY.Text = CStr(gBlkDat(gIndx).EscXYZ(1))
        TxbEscZ.Text = CStr(gBlkDat(gIndx).EscXYZ(2))
        gBlkDat(gIndx).bEsc = True
    End Sub

    Private Sub OptUnits_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUnits.Click
        OptEsc.Checked = False
        TxbHeight.Enabled = True
        TxbWide.Enabled = True
        TxbEscX.Enabled = False
        TxbEscY.Enabled = False
        TxbEscZ.Enabled = False
        TxbWide.Text = CStr(gBlkDat(gIndx).Width)
        TxbHeight.Text = CStr(gBlkDat(gIndx).Height)
        gBlkDat(gIndx).bEsc = False
    End Sub

    ''' <summary>
    ''' One handler serves both toolbar buttons, dispatching on the Name set in the designer. Resume
    ''' Next means any file error is dropped without a message.
    ''' </summary>
    Private Sub Toolbar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Save.Click, Open.Click
        Dim Button As System.Windows.Forms.ToolStripItem = eventSender

        On Error Resume Next
        Select Case Button.Name
            Case "Open"
                ' After a successful load, selecting the first key shows its settings through
                ' LstCve2_SelectedIndexChanged.
                If OpenFileDatPt(LstCve1, LstCve2) Then
                    If LstCve2.Items.Count <> 0 Then
                        LstCve2.SelectedIndex = 0
                    End If
                End If
            Case "Save"
                ' Saving is refused unless the same checks as Aceptar pass.
                If ChkBlkDat() Then
                    SaveFileDatPt(LstCve2)
                End If
        End Select
    End Sub

    Private Sub LoadLineTypes()
        Dim ltyp As Object

        On Error GoTo errMsg
        ' Clearing the list also clears the text, so the current setting is put back after
        ' refilling.
        CboLineType.Items.Clear()
        For Each ltyp In cadApp.ActiveDocument.Linetypes
            CboLineType.Items.Add(ltyp.Name)
        Next
        CboLineType.Text = gBlkDat(gIndx).LineType
' The error label sits just before End Sub, so a failure stops filling the list and leaves
' quietly.
errMsg:
    End Sub

    Private Sub LoadLayers()
        Dim lay As Object
        CboLayer.Items.Clear()
        For Each lay In cadApp.ActiveDocument.Layers
            CboLayer.Items.Add(lay.Name)
        Next lay
        CboLayer.Text = gBlkDat(gIndx).Layer
    End Sub

    Private Sub TxbEscX_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbEscX.Leave
        ' Scale values are only checked and stored while scale mode is active. Negative values
        ' pass, and only zero and non-numbers are rejected.
        If OptUnits.Checked Then Exit Sub
        If Not IsNumeric(TxbEscX.Text) Then
            MsgBox("Dato de escala en X inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            ' Invalid input is undone by restoring the last stored value into the box.
            TxbEscX.Text = CStr(gBlkDat(gIndx).EscXYZ(0))
        Else
            If CDbl(TxbEscX.Text) = 0 Then
                MsgBox("Dato de escala en X inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbEscX.Text = CStr(gBlkDat(gIndx).EscXYZ(0))
            Else
                gBlkDat(gIndx).EscXYZ(0) = CDbl(TxbEscX.Text)
            End If
        End If
    End Sub

    Private Sub TxbEscY_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbEscY.Leave
        If OptUnits.Checked Then Exit Sub
        If Not IsNumeric(TxbEscY.Text) Then
            MsgBox("Dato de escala en Y inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            TxbEscY.Text = CStr(gBlkDat(gIndx).EscXYZ(1))
        Else
            If CDbl(TxbEscY.Text) = 0 Then
                MsgBox("Dato de escala en Y inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbEscY.Text = CStr(gBlkDat(gIndx).EscXYZ(1))
            Else
                gBlkDat(gIndx).EscXYZ(1) = CDbl(TxbEscY.Text)
            End If
        End If
    End Sub

    Private Sub TxbEscZ_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbEscZ.Leave
        If OptUnits.Checked Then Exit Sub
        If Not IsNumeric(TxbEscZ.Text) Then
            MsgBox("Dato de escala en Z inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            TxbEscZ.Text = CStr(gBlkDat(gIndx).EscXYZ(2))
        Else
            If CDbl(TxbEscZ.Text) = 0 Then
                MsgBox("Dato de escala en Z inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbEscZ.Text = CStr(gBlkDat(gIndx).EscXYZ(2))
            Else
                gBlkDat(gIndx).EscXYZ(2) = CDbl(TxbEscZ.Text)
            End If
        End If
    End Sub

    Private Sub TxbOffX_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbOffX.Leave
        ' Offsets accept any number, zero and negatives included. They are added to each point
        ' coordinate in CmbOK_Click.
        If Not IsNumeric(TxbOffX.Text) Then
            MsgBox("Data de offset en X incorrecto.")
            TxbOffX.Text = CStr(gBlkDat(gIndx).OffXYZ(0))
        Else
            gBlkDat(gIndx).OffXYZ(0) = CDbl(TxbOffX.Text)
        End If
    End Sub

    Private Sub TxbOffY_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbOffY.Leave
        If Not IsNumeric(TxbOffY.Text) Then
            MsgBox("Data de offset en Y incorrecto.")
            TxbOffY.Text = CStr(gBlkDat(gIndx).OffXYZ(1))
        Else
            gBlkDat(gIndx).OffXYZ(1) = CDbl(TxbOffY.Text)
        End If
    End Sub

    Private Sub TxbOffZ_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbOffZ.Leave
        If Not IsNumeric(TxbOffZ.Text) Then
            MsgBox("Data de offset en Z incorrecto.")
            TxbOffZ.Text = CStr(gBlkDat(gIndx).OffXYZ(2))
        Else
            gBlkDat(gIndx).OffXYZ(2) = CDbl(TxbOffZ.Text)
        End If
    End Sub

    Private Sub TxbRot_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbRot.Leave
        ' Rotation accepts any number and is passed unchanged to InsertBlock or Rotate.
        If Not IsNumeric(TxbRot.Text) Then
            MsgBox("Dato de rotación inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            TxbRot.Text = CStr(gBlkDat(gIndx).Rot)
        Else
            gBlkDat(gIndx).Rot = CDbl(TxbRot.Text)
        End If
    End Sub

    Private Sub TxbWide_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbWide.Leave
        ' Width and Height must be above zero, since they are the target sizes InsBlkPt divides by
        ' the block's extents.
        If OptEsc.Checked Then Exit Sub
        If Not IsNumeric(TxbWide.Text) Then
            MsgBox("Dato de unidades de ancho inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            TxbWide.Text = CStr(gBlkDat(gIndx).Width)
        Else
            If CDbl(TxbWide.Text) = 0 Then
                MsgBox("Dato de unidades de ancho debe ser mayor a cero.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbWide.Text = CStr(gBlkDat(gIndx).Width)
            ElseIf CDbl(TxbWide.Text) < 0 Then
                MsgBox("Dato de unidades de ancho debe ser mayor a cero.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbWide.Text = CStr(gBlkDat(gIndx).Width)
            Else
                gBlkDat(gIndx).Width = CDbl(TxbWide.Text)
            End If
        End If
    End Sub

    Private Sub TxbHeight_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TxbHeight.Leave
        If OptEsc.Checked Then Exit Sub
        If Not IsNumeric(TxbHeight.Text) Then
            MsgBox("Dato de unidades de alto inválido.", MsgBoxStyle.OkOnly, "Editor de puntos")
            TxbHeight.Text = CStr(gBlkDat(gIndx).Height)
        Else
            If CDbl(TxbHeight.Text) = 0 Then
                MsgBox("Dato de unidades de alto debe ser mayor a cero.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbHeight.Text = CStr(gBlkDat(gIndx).Height)
            ElseIf CDbl(TxbHeight.Text) < 0 Then
                MsgBox("Dato de unidades de alto debe ser mayor a cero.", MsgBoxStyle.OkOnly, "Editor de puntos")
                TxbHeight.Text = CStr(gBlkDat(gIndx).Height)
            Else
                gBlkDat(gIndx).Height = CDbl(TxbHeight.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one key is selected and every selected key has a block name.
    ''' It reports the first key without one and stops there.
    ''' </summary>
    Private Function VerifBlkDat() As Boolean
        Dim p As BlkData
        Dim JJ As Short

        p = New BlkData
        VerifBlkDat = False
        If LstCve2.Items.Count = 0 Then
            MsgBox("No existen claves seleccionadas.", MsgBoxStyle.OkOnly, "Editor de puntos")
            Exit Function
        End If
        For JJ = 0 To LstCve2.Items.Count - 1
            With LstCve2.Items
                GetDatPt(.Item(JJ), p)
            End With
            If p.blkName = "" Then
                MsgBox("Clave " & p.Desc & " no tiene block asociado.", MsgBoxStyle.OkOnly, "Editor de puntos")
                Exit Function
            End If
        Next JJ
        VerifBlkDat = True
    End Function

    Private Sub AddBlkName()
        Dim sBLoca As String

        LstBlk.Items.Clear()
        ' Dir with a pattern returns the first matching file, and each later call with no argument
        ' returns the next one, until it returns "".
        sBLoca = Dir(GetAppPath() & "\Simbología puntos\*.dwg") 'busca el primer archivo
        Do While sBLoca <> ""
            ' Strips ".dwg" so list entries are bare symbol names, as LstBlk_SelectedIndexChanged
            ' expects when it rebuilds the path.
            LstBlk.Items.Add(Mid$(sBLoca, 1, Len(sBLoca) - 4))
            sBLoca = Dir    'con el llamado sin parámetros, buscará el siguiente archivo
            'repite el bucle pues hay mas archivos
        Loop

        ' The document is activated first so the command goes to it. vbCr submits the expression
        ' as if Enter were pressed.
        cadDoc.Activate()
        cadDoc.SendCommand("(loadptblks)" & vbCr)
    End Sub

    ''' <summary>
    ''' Fills the controls from gBlkDat(0) and always starts in scale mode. Colour is shown as
    ''' ByLayer, ByBlock or the index, as in LstCve2_SelectedIndexChanged.
    ''' </summary>
    Private Sub InitDatPtFrm()
        With gBlkDat(0)
            If .Color = 256 Then
                LblColor.Text = "ByLayer"
            ElseIf .Color = 0 Then
                LblColor.Text = "ByBlock"
            Else
                LblColor.Text = CStr(.Color)
            End If
            TxbRot.Text = CStr(.Rot)
            If .Color = 256 Then
                CmbSelColor.BackColor = ACItoRGB(cadApp.ActiveDocument.ActiveLayer.color)
            Else
                CmbSelColor.BackColor = ACItoRGB(.Color)
            End If
            CboLayer.Text = .Layer
            CboLineType.Text = .LineType
            OptEsc.Checked = True
            TxbEscX.Text = CStr(.EscXYZ(0))
            TxbEscY.Text = CStr(.EscXYZ(1))
            TxbEscZ.Text = CStr(.EscXYZ(2))
            TxbOffX.Text = CStr(.OffXYZ(0))
            TxbOffY.Text = CStr(.OffXYZ(1))
            TxbOffZ.Text = CStr(.OffXYZ(2))
        End With
    End Sub

    Private Sub CmbHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmbHelp.Click
        ' The form is passed so the help display has an owner window.
        HlpEdPts(Me)
    End Sub
End Class
