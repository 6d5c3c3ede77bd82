''' <summary>
''' "Unir puntos con líneas" as the grid window opens it, read through the
''' drawing of the CAD stand-in. The sample has key A at points 1, 3 and 4 and key B at point 2.
''' </summary>
Public Class FrmLinPtTests

    ''' <summary>
    ''' Opens the dialog through the grid window's LinPt button and returns the instance that button
    ''' leaves in gFrmLinPt.
    ''' </summary>
    Private Shared Function OpenOnKeys() As FrmLinPt
        LoadSample()
        gTabpt.LinPt.PerformClick()
        Return gFrmLinPt
    End Function

    <Fact>
    Public Sub KeysMoveBetweenTheListsEachKeyOnce()
        Run(Sub()
                Dim F = OpenOnKeys()
                F.CmbL1L2All.PerformClick()
                Assert.Empty(Items(F.LstCve1))
                Assert.Equal({"A", "B"}, Items(F.LstCve2))
                ' Index 1 of the chosen list is B.
                F.LstCve2.SelectedIndex = 1
                F.CmbL2L1.PerformClick()
                Assert.Equal({"B"}, Items(F.LstCve1))
                ' Choosing B again brings it back once, so the chosen list is A, B with no
                ' duplicate.
                Choose(F, "B")
                Assert.Equal({"A", "B"}, Items(F.LstCve2))
                F.CmbL2L1All.PerformClick()
                Assert.Equal({"A", "B"}, Items(F.LstCve1))
                Assert.Empty(Items(F.LstCve2))
            End Sub)
    End Sub

    <Fact>
    Public Sub AChosenKeyKeepsItsSettingsAndShowsThemAgain()
        Run(Sub()
                Dim F = OpenOnKeys()
                Choose(F, "A", "B")
                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("B")
                F.OptDib3DPol.PerformClick()
                ' The check boxes are toggled through their OnClick handler.
                Raise(F.ChkClosePol, "OnClick")
                Raise(F.ChkElev, "OnClick")
                F.CboLineType.SelectedItem = "Continuous"
                Answer = PickColor(Color.Lime)
                F.CmbSelColor.PerformClick()

                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("A")
                ' A still has its defaults: separate lines, not closed and ByLayer, so B's choices
                ' did not leak into it.
                Assert.True(F.OptDibLin.Checked)
                Assert.False(F.ChkClosePol.Checked)
                Assert.Equal("ByLayer", F.LblColor.Text)
                ' A plain polyline disables the elevation box and clears A's stored elevation
                ' flag.
                F.OptDibPol.PerformClick()
                Assert.False(F.ChkElev.Enabled)
                Assert.False(gBlkDat(gIndx).bElev)

                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("B")
                ' Back on B, its 3D polyline, closure, elevation, linetype and lime color (index
                ' 3) all return.
                Assert.True(F.OptDib3DPol.Checked)
                Assert.True(F.ChkClosePol.Checked)
                Assert.True(F.ChkElev.Checked)
                Assert.Equal({"Continuous", "3"}, {F.CboLineType.Text, F.LblColor.Text})
            End Sub)
    End Sub

    <Theory>
    <InlineData("OptDibLin", True, "LINE (10,20,5) (12,22,7)|LINE (12,22,7) (13,23,8)")>
    <InlineData("OptDibPol", False, "LWPOLYLINE (10,20) (12,22) (13,23) closed")>
    <InlineData("OptDib3DPol", True, "POLYLINE3D (10,20,5) (12,22,7) (13,23,8) closed")>
    <InlineData("OptDib3DPol", False, "POLYLINE3D (10,20,0) (12,22,0) (13,23,0) closed")>
    Public Sub AceptarJoinsThePointsOfEachKeyInRowOrder(ByVal Kind As String, ByVal Elev As Boolean, ByVal Expected As String)
        Run(Sub()
                Dim F = OpenOnKeys()
                Choose(F, "A", "B")
                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("A")
                ' Kind names the radio button inside Frame1 for each case.
                CType(F.Frame1.Controls(Kind), RadioButton).PerformClick()
                If Elev Then Raise(F.ChkElev, "OnClick")
                ' Closure is clicked in every case. Separate lines still give two segments for
                ' three points, with no closing one, while both polylines come out closed.
                Raise(F.ChkClosePol, "OnClick")
                F.CboLineType.SelectedItem = "Continuous"
                Answer = PickColor(Color.Red)
                F.CmbSelColor.PerformClick()
                F.CmbOK.PerformClick()
                ' Every expected entity gets the same suffix: layer 0, red as color 1 and
                ' Continuous.
                Assert.Equal(Expected.Split("|"c).Select(Function(e) e & " layer=0 color=1 linetype=Continuous"), Drawing())
                Assert.False(F.Visible)
                Assert.Empty(Shown.Where(Function(m) m.StartsWith("Editor")))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnSelectedPointsOnePolylineJoinsThemInRowOrder()
        Run(Sub()
                Dim Ed = LoadSample()
                ' The rows are picked as H3 alone, then H1 and H2 added, yet the polyline runs
                ' through points 1, 2 and 3 in row order.
                Ed.SelRowPt("H3", 1)
                Ed.SelRowPt("H1", 0)
                Ed.SelRowPt("H2", 0)
                gTabpt.LinPt.PerformClick()
                gFrmLinPt.OptDibPol.PerformClick()
                gFrmLinPt.CmbOK.PerformClick()
                Assert.Equal({"LWPOLYLINE (10,20) (11,21) (12,22) layer=0 color=256 linetype=ByLayer"}, Drawing())
            End Sub)
    End Sub

    <Fact>
    Public Sub DrawnLinesFormTheSelectionSetThatDelLinesDeletes()
        Run(Sub()
                Dim F = OpenOnKeys()
                ' A symbol placed beforehand must survive DelLines.
                Dim Before = cadDoc.ModelSpace.InsertBlock(New Double() {0, 0, 0}, "Punto", 1, 1, 1, 0)
                Choose(F, "A")
                F.CmbOK.PerformClick()
                ' Key A's three points give two lines, and only those go into the set. The earlier
                ' symbol makes the drawing total three.
                Assert.Equal(2, cadDoc.SelectionSets.Item("CVL_SELLINPT").Count)
                Assert.Equal(3, Drawing().Length)
                Assert.True(gTabpt.DelLines.Enabled)
                gTabpt.DelLines.PerformClick()
                Assert.Equal({Before.ToString()}, Drawing())
                Assert.False(gTabpt.DelLines.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedSettingsOpenAgainAndSaveWantsAKey()
        Run(Sub()
                Dim F = OpenOnKeys()
                Dim File = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".lpt")
                ' Saving with no chosen key only shows the message.
                F.Save.PerformClick()
                Assert.Equal({"Editor de puntos: No existen claves seleccionadas."}, Shown)
                Choose(F, "A")
                F.OptDib3DPol.PerformClick()
                Raise(F.ChkClosePol, "OnClick")
                Answer = FileName(File)
                F.Save.PerformClick()

                ' A new LinPt click gives a new gFrmLinPt, so F is taken again before loading the
                ' file.
                gTabpt.LinPt.PerformClick()
                F = gFrmLinPt
                Answer = FileName(File)
                F.Open.PerformClick()
                Assert.Equal({"B"}, Items(F.LstCve1))
                Assert.Equal({"A"}, Items(F.LstCve2))
                Assert.True(F.OptDib3DPol.Checked)
                Assert.True(F.ChkClosePol.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub LayerAndLineTypeButtonsAskTheCadAndReloadTheListsAyudaHelps()
        Run(Sub() CheckCadListButtonsAndHelp(OpenOnKeys()))
    End Sub
End Class
