Imports SpreadsheetGear


''' <summary>
''' ComClass exposes the public methods to COM under these fixed GUIDs, so changing any of them
''' breaks clients that are already registered against them.
''' </summary>
<ComClass(InterfaceImplementation.ClassId, InterfaceImplementation.InterfaceId, InterfaceImplementation.EventsId)>
Public Class InterfaceImplementation

    Public Const ClassId As String = "881BD391-C5F3-4DC3-8936-32ACF1595C75"
    Public Const InterfaceId As String = "27622BEE-D3DD-4F3E-94E7-635E08D192C6"
    Public Const EventsId As String = "A0FC71D4-DE42-464F-9536-79A4F71D243F"

    Private gfbk As DataGridView

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub InitPtEd()
        gTabpt.IniEditPt()
    End Sub

    Public Sub ValDatPtEd()
        ValData()
    End Sub
    ''' <summary>
    ''' Disposes each global editor form that exists and sets it to Nothing, so SetLthPt always
    ''' builds a fresh set; the grid form is closed first when it is visible.
    ''' </summary>
    Private Sub CloseForms()

        If Not (gFrmBlkPt Is Nothing) Then
            gFrmBlkPt.Dispose()
            gFrmBlkPt = Nothing
        End If


        If Not (gFrmLinPt Is Nothing) Then
            gFrmLinPt.Dispose()
            gFrmLinPt = Nothing
        End If

        If Not (gTabpt Is Nothing) Then
            If gTabpt.Visible Then gTabpt.Close()
            gTabpt.Dispose()
            gTabpt = Nothing
        End If

        If Not (gfrmDelptOpt Is Nothing) Then
            gfrmDelptOpt.Dispose()
            gfrmDelptOpt = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds every form, then gives the new grid lthp empty rows and records the count in
    ''' gLthPt; a value too large for Integer fails in CInt, and the error is shown in a message
    ''' box.
    ''' </summary>
    Public Sub SetLthPt(ByRef lthp As Long)
        CloseForms()

        Try
            gfrmDelptOpt = New DelptOpt
            gFrmLinPt = New FrmLinPt
            gFrmBlkPt = New FrmBlkPt
            gTabpt = New Tabpt
            ' gss must point at the new grid, because the previous one was disposed by CloseForms.
            gss = gTabpt.gss
            gLthPt = CInt(lthp)
            Dim i As Integer
            ' When lthp is zero or negative, the loop never runs and the grid stays empty.
            For i = 1 To CInt(lthp)
                gss.Rows.Add()
            Next
            HeaderRowsNum()
        Catch ex As Exception

            MessageBox.Show(ex.ToString)

        End Try
    End Sub

    Public Sub NumCellEdPt(ByRef Row As Integer, ByRef Col As Integer, ByRef Number As Double)
        SetCellValue(Row, Col, Number)
    End Sub

    Public Sub TxtCellEdPt(ByRef Row As Integer, ByRef Col As Integer, ByRef Text As String)
        SetCellValue(Row, Col, Text)
    End Sub

    Public Sub BackGCell(ByRef Row As Integer, ByRef Terrp As Boolean)
        Module1.BackGCell(Row, Terrp)
    End Sub
    Public Sub BackGC(ByRef Row As Integer, ByRef Terrp As Boolean)
        BackGCell(Row, Terrp)
    End Sub

    ''' <summary>
    ''' Header numbers are refreshed before the grid is shown, with the CAD main window as its
    ''' owner.
    ''' </summary>
    Public Sub InitShowEdPt()
        HeaderRowsNum()
        Dim hwnd = New IntPtr(cadApp.HWND)
        gTabpt.Show(GetAcadWindow(hwnd))

    End Sub

    Public Sub ShowEdPt()
        On Error GoTo L0
        Dim hwnd = New IntPtr(cadApp.HWND)
        gTabpt.Show(GetAcadWindow(hwnd))
        Dim gRow As DataGridViewRow
        ' Scrolls so the first selected row is the top visible row.
        For Each gRow In gss.Rows
            If gRow.Selected Then
                gss.FirstDisplayedScrollingRowIndex = gRow.Index
                Exit For
            End If
        Next
        Exit Sub

L0:
        MsgBox("Error cargando caja de diálogo editor de puntos: ", , "Editor de puntos")
        Err.Clear()

    End Sub

    Public Sub UnloadEdPt()
        gTabpt.Close()
    End Sub

    ''' <summary>
    ''' Rows are counted from 1 here, and column 7 holds the entity handle; returns the first
    ''' matching row, or -1 when no row matches.
    ''' </summary>
    Public Function GetRowFromHandle(ByRef Handle As String) As Integer
        Dim Row = -1
        Dim i As Integer
        For i = 1 To gLthPt
            If (GetValueCell(i, 7) = Handle) Then
                Row = i

                Exit For
            End If
        Next i

        GetRowFromHandle = Row
        Exit Function

    End Function

    Public Sub SelRowPt(ByRef Handle As String, ByRef ClearSel As Short)
        ' The 1-based row from GetRowFromHandle becomes a grid index by subtracting one, so row 3
        ' selects gss.Rows(2).
        Dim Row = GetRowFromHandle(Handle)
        If Row <> -1 Then
            ' A ClearSel of 1 deselects every row before selecting; any other value adds the row
            ' to the current selection.
            If ClearSel = 1 Then
                Dim i As Integer
                For i = 0 To gLthPt - 1
                    gss.Rows(i).Selected = False
                Next i
                gss.Rows(Row - 1).Selected = True
            Else
                gss.Rows(Row - 1).Selected = True
            End If
        End If
    End Sub

    Public Sub SetValPBar(ByRef Val_Renamed As Integer)
        gTabpt.ProgressBar1.Value = Val_Renamed
    End Sub

    Public Sub SetMinMaxValPBar(ByRef MinVal As Integer, ByRef MaxVal As Integer)
        gTabpt.ProgressBar1.Minimum = MinVal
        ' A MaxVal of zero or less leaves the previous Maximum in place.
        If MaxVal > 0 Then
            gTabpt.ProgressBar1.Maximum = MaxVal
        End If
    End Sub

    Public Sub SetTopRow()
        ' A nonzero row count converts to True, so the first row is selected only when the grid
        ' has rows.
        If (gss.Rows.Count) Then gss.Rows(0).Selected = True
    End Sub

    Public Sub UnHideEdPt()
        gTabpt.Visible = True
    End Sub

End Class
