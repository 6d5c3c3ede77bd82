Option Strict Off
Option Explicit On

''' <summary>
''' The grid window: the points that the CAD program fills in, its progress bar, and the tools that
''' open the two dialogs and delete what they drew last.
''' </summary>
Public Class Tabpt

    Public Sub IniEditPt()
        ProgressBar1.Value = 0
        DelBlks.Enabled = False
        DelLines.Enabled = False
    End Sub

    ''' <summary>
    ''' A dialog used before keeps the controls of its last use, so a new one is loaded from the new
    ''' gBlkDat.
    ''' </summary>
    Private Sub InsBlk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InsBlk.Click
        If gFrmBlkPt.Created Then
            gFrmBlkPt.Dispose()
            gFrmBlkPt = New FrmBlkPt
        End If
        ShowFrmDatPt(gFrmBlkPt)
    End Sub

    Private Sub LinPt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LinPt.Click
        If gFrmLinPt.Created Then
            gFrmLinPt.Dispose()
            gFrmLinPt = New FrmLinPt
        End If
        ShowFrmDatPt(gFrmLinPt)
    End Sub

    ''' <summary>
    ''' With two or more rows selected (gbSelPt), gBlkDat gets one entry a selected row, in row
    ''' order, with that row's point; else one entry a key of the grid, listed in LstCve1.
    ''' </summary>
    Private Sub ShowFrmDatPt(ByVal Frm As Object)
        Dim gRow As DataGridViewRow
        Dim sCve As String
        Dim n As Integer

        gbSelPt = gss.SelectedRows.Count > 1
        ReDim gBlkDat(0)
        gBlkDat(0).Initialize()
        Frm.LstCve1.Items.Clear()
        Frm.LstCve2.Items.Clear()
        n = 0
        For Each gRow In gss.Rows
            sCve = CStr(gRow.Cells(4).Value)
            If gbSelPt Then
                If gRow.Selected Then
                    ReDim Preserve gBlkDat(n)
                    gBlkDat(n).Initialize()
                    gBlkDat(n).Desc = CStr(gRow.Cells(0).Value)
                    gBlkDat(n).Datp = {RowDatPt(gRow)}
                    n = n + 1
                End If
            ElseIf sCve <> "" And Not Frm.LstCve1.Items.Contains(sCve) Then
                ReDim Preserve gBlkDat(n)
                gBlkDat(n).Initialize()
                gBlkDat(n).Desc = sCve
                Frm.LstCve1.Items.Add(sCve)
                n = n + 1
            End If
        Next
        gIndx = 0
        Frm.Show(Me)
    End Sub

    Private Sub DelBlks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DelBlks.Click
        DelSelSet(gSelBlkPt)
        DelBlks.Enabled = False
    End Sub

    Private Sub DelLines_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DelLines.Click
        DelSelSet(gSelLinPt)
        DelLines.Enabled = False
    End Sub

    ''' <summary>
    ''' Deletes from the drawing every entity of the selection set.
    ''' </summary>
    Private Sub DelSelSet(ByVal SelSet As Object)
        Dim ent As Object
        On Error Resume Next
        For Each ent In SelSet
            ent.Delete()
        Next
        cadApp.Update()
    End Sub
End Class
