''' <summary>
''' The calls of the CAD program's scripts, and the grid window's two dialog buttons.
''' </summary>
Public Class InterfaceImplementationTests

    <Fact>
    Public Sub SetLthPtBuildsAFreshEditorWithNumberedRows()
        Run(Sub()
                Dim Ed As New InterfaceImplementation
                ' The second SetLthPt disposes the first grid window and builds another with the
                ' new row count. Its row headers are numbered from 1.
                Ed.SetLthPt(3)
                Dim First = gTabpt
                Ed.SetLthPt(2)
                Assert.NotSame(First, gTabpt)
                Assert.True(First.IsDisposed)
                Assert.Equal(2, gTabpt.gss.Rows.Count)
                Assert.Equal({"1", "2"}, gTabpt.gss.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.HeaderCell.Value)))
            End Sub)
    End Sub

    <Fact>
    Public Sub CellsTakeNumbersAndTexts()
        Run(Sub()
                Dim Ed = LoadSample()
                ' Row and column arguments count from 1, so (2,3) lands in Rows(1).Cells(2) and
                ' (2,5) in Cells(4).
                Ed.NumCellEdPt(2, 3, 99.5)
                Ed.TxtCellEdPt(2, 5, "C")
                Assert.Equal(99.5, gTabpt.gss.Rows(1).Cells(2).Value)
                Assert.Equal("C", gTabpt.gss.Rows(1).Cells(4).Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub BackGroundMarksARowAndClearsIt()
        Run(Sub()
                Dim Ed = LoadSample()
                ' BackGCell and BackGC both mark a row. BackGC with False restores Color.Empty.
                Ed.BackGCell(2, True)
                Ed.BackGC(3, True)
                Assert.NotEqual(Color.Empty, gTabpt.gss.Rows(1).DefaultCellStyle.BackColor)
                Assert.NotEqual(Color.Empty, gTabpt.gss.Rows(2).DefaultCellStyle.BackColor)
                Ed.BackGC(2, False)
                Assert.Equal(Color.Empty, gTabpt.gss.Rows(1).DefaultCellStyle.BackColor)
            End Sub)
    End Sub

    <Fact>
    Public Sub ValDatPtEdMarksRowsWhoseCoordinatesAreNotNumbers()
        Run(Sub()
                Dim Ed = LoadSample()
                ' ValDatPtEd clears the old mark on row 1, whose data are numbers. It marks row 3,
                ' where column 4 was given "x".
                Ed.BackGCell(1, True)
                Ed.TxtCellEdPt(3, 4, "x")
                Ed.ValDatPtEd()
                Assert.Equal(Color.Empty, gTabpt.gss.Rows(0).DefaultCellStyle.BackColor)
                Assert.NotEqual(Color.Empty, gTabpt.gss.Rows(2).DefaultCellStyle.BackColor)
            End Sub)
    End Sub

    <Fact>
    Public Sub InitPtEdResetsTheProgressBarAndTheDeleteTools()
        Run(Sub()
                Dim Ed = LoadSample()
                gTabpt.DelBlks.Enabled = True
                gTabpt.DelLines.Enabled = True
                ' InitPtEd sets the bar back to 0 from 2 and turns off both delete tools even if
                ' they were on.
                Ed.SetValPBar(2)
                Ed.InitPtEd()
                Assert.Equal(0, gTabpt.ProgressBar1.Value)
                Assert.False(gTabpt.DelBlks.Enabled)
                Assert.False(gTabpt.DelLines.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheGridWindowShowsOwnedByTheCadWindowHidesAndCloses()
        Run(Sub()
                Dim Ed = LoadSample()
                Assert.True(gTabpt.Visible)
                ' The grid window's owner is the CAD main window, identified by its HWND.
                Assert.Equal(New IntPtr(cadApp.HWND), gTabpt.Owner.Handle)
                gTabpt.Visible = False
                Ed.UnHideEdPt()
                Assert.True(gTabpt.Visible)
                Ed.UnloadEdPt()
                Assert.False(gTabpt.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowEdPtScrollsTheFirstSelectedRowToTheTop()
        Run(Sub()
                Dim Ed As New InterfaceImplementation
                ' Column 7 holds the handles H1 to H100, so H60 is row index 59, which ShowEdPt
                ' scrolls to the top without any message.
                Ed.SetLthPt(100)
                For r = 1 To 100
                    Ed.TxtCellEdPt(r, 7, "H" & r)
                Next
                Ed.InitShowEdPt()
                Ed.SelRowPt("H60", 1)
                Ed.ShowEdPt()
                Assert.Equal(59, gTabpt.gss.FirstDisplayedScrollingRowIndex)
                Assert.Empty(Shown)
            End Sub)
    End Sub

    <Fact>
    Public Sub SelRowPtSelectsTheRowOfAHandleAloneOrAdded()
        Run(Sub()
                Dim Ed = LoadSample()
                Dim Selected = Function() gTabpt.gss.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index).OrderBy(Function(i) i).ToArray()
                ' GetRowFromHandle counts rows from 1 and gives -1 for an unknown handle.
                Assert.Equal(3, Ed.GetRowFromHandle("H3"))
                Assert.Equal(-1, Ed.GetRowFromHandle("H9"))
                Ed.SelRowPt("H3", 1)
                Assert.Equal({2}, Selected())
                Ed.SelRowPt("H4", 0)
                Assert.Equal({2, 3}, Selected())
                ' Mode 1 replaces the selection and mode 0 adds to it. An unknown handle leaves
                ' the selection unchanged.
                Ed.SelRowPt("H9", 1)
                Assert.Equal({2, 3}, Selected())
                Ed.SelRowPt("H2", 1)
                Assert.Equal({1}, Selected())
            End Sub)
    End Sub

    <Fact>
    Public Sub TheProgressBarTakesItsRangeAndValue()
        Run(Sub()
                Dim Ed = LoadSample()
                Ed.SetMinMaxValPBar(0, 40)
                Ed.SetValPBar(30)
                ' A maximum of 0 leaves the earlier 40 in place while the minimum moves to 5, and
                ' the value 30 stays in range.
                Ed.SetMinMaxValPBar(5, 0)
                Assert.Equal(5, gTabpt.ProgressBar1.Minimum)
                Assert.Equal(40, gTabpt.ProgressBar1.Maximum)
                Assert.Equal(30, gTabpt.ProgressBar1.Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub SetTopRowSelectsTheFirstRowWhenThereIsOne()
        Run(Sub()
                Dim Ed As New InterfaceImplementation
                ' With no rows SetTopRow does nothing and shows no message. With rows it selects
                ' the first.
                Ed.SetLthPt(0)
                Ed.SetTopRow()
                Ed.SetLthPt(2)
                gTabpt.gss.ClearSelection()
                Ed.SetTopRow()
                Assert.True(gTabpt.gss.Rows(0).Selected)
                Assert.Empty(Shown)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheDialogButtonsWorkOnTheKeysOrOnTheSelectedPoints()
        Run(Sub()
                Dim Ed = LoadSample()
                gTabpt.InsBlk.PerformClick()
                Assert.True(gFrmBlkPt.Visible)
                Assert.Same(gTabpt, gFrmBlkPt.Owner)
                Assert.Equal({"A", "B"}, gFrmBlkPt.LstCve1.Items.Cast(Of String))
                ' InsBlk with no rows selected works on keys, and both sample keys are offered.
                Assert.False(gbSelPt)
                Assert.True(gbFrmBlkPt)
                gFrmBlkPt.Visible = False

                ' With H4 then H2 selected, LinPt works on the selected points. One gBlkDat entry
                ' is built per point in row order, so entry 1 is point 4 with X 13, and no keys
                ' are offered.
                Ed.SelRowPt("H4", 1)
                Ed.SelRowPt("H2", 0)
                gTabpt.LinPt.PerformClick()
                Assert.True(gFrmLinPt.Visible)
                Assert.True(gbSelPt)
                Assert.False(gbFrmBlkPt)
                Assert.Equal({"2", "4"}, gBlkDat.Select(Function(d) d.Desc))
                Assert.Equal(13.0, gBlkDat(1).Datp(0).XYZ(0))
                Assert.Empty(gFrmLinPt.LstCve1.Items)
            End Sub)
    End Sub
End Class
