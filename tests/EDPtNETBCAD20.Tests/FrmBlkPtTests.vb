''' <summary>
''' "Insertar símbolo en puntos" as the grid window opens it, read through the drawing
''' of the CAD stand-in. The sample has key A at points 1, 3 and 4 and key B at point 2; the symbol
''' library holds "Punto", which the dialog gives the first key when it loads.
''' </summary>
Public Class FrmBlkPtTests

    ''' <summary>
    ''' Loads the sample grid, then opens the dialog through the grid window's InsBlk button rather
    ''' than constructing it, so every test starts from the dialog the button leaves in gFrmBlkPt.
    ''' </summary>
    Private Shared Function OpenOnKeys() As FrmBlkPt
        LoadSample()
        gTabpt.InsBlk.PerformClick()
        Return gFrmBlkPt
    End Function

    <Fact>
    Public Sub KeysMoveBetweenTheListsSelectedOrAll()
        Run(Sub()
                Dim F = OpenOnKeys()
                ' Moving B from the key list to the chosen list leaves only A behind.
                Choose(F, "B")
                Assert.Equal({"A"}, Items(F.LstCve1))
                Assert.Equal({"B"}, Items(F.LstCve2))
                ' Moving every key appends A after B, which was already chosen, so the chosen list
                ' keeps arrival order B, A.
                F.CmbL1L2All.PerformClick()
                Assert.Empty(Items(F.LstCve1))
                Assert.Equal({"B", "A"}, Items(F.LstCve2))
                F.LstCve2.SelectedIndex = 0
                ' Index 0 in the chosen list is B, so B goes back and A stays.
                F.CmbL2L1.PerformClick()
                Assert.Equal({"B"}, Items(F.LstCve1))
                Assert.Equal({"A"}, Items(F.LstCve2))
                ' The key list ends as A, B even though B came back first, while the chosen list
                ' kept its arrival order.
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
                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("A")
                ' The preview shows for A because the dialog gave the first key the "Punto" symbol
                ' when it loaded.
                Assert.True(F.picBoxDWG.Visible)
                Assert.NotNull(F.picBoxDWG.Image)
                Enter(F.TxbEscX, "2")
                Enter(F.TxbRot, "45")
                Enter(F.TxbOffY, "-0.5")
                F.CboLayer.SelectedItem = "0"
                F.CboLineType.SelectedItem = "Continuous"
                Answer = PickColor(Color.Red)
                F.CmbSelColor.PerformClick()
                ' The red pick reaches the label as color index 1.
                Assert.Equal("1", F.LblColor.Text)

                ' Showing B brings B's own values: ByLayer color, X scale 1 and no preview,
                ' because B has no symbol yet.
                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("B")
                Assert.Equal("ByLayer", F.LblColor.Text)
                Assert.Equal("1", F.TxbEscX.Text)
                Assert.False(F.picBoxDWG.Visible)
                ' Copying Punto.dwg to Arbol.dwg gives B a valid drawing file under a different
                ' name.
                Dim Dwg = IO.Path.Combine(IO.Path.GetTempPath(), "Arbol.dwg")
                IO.File.Copy(IO.Path.Combine(GetAppPath(), "Simbología puntos", "Punto.dwg"), Dwg, True)
                Answer = FileName(Dwg)
                F.CmbSelFile.PerformClick()
                ' gIndx points at B's entry, the key now shown, so the file and the block name
                ' taken from it land on B and not on A.
                Assert.Equal(Dwg, gBlkDat(gIndx).fname)
                Assert.EndsWith("Arbol", gBlkDat(gIndx).blkName)

                ' Returning to A must restore everything entered before the switch, including its
                ' "Punto" symbol, with no message from the point editor.
                F.LstCve2.SelectedIndex = F.LstCve2.Items.IndexOf("A")
                Assert.Equal({"2", "45", "-0.5", "Continuous", "1", "Punto"}, {F.TxbEscX.Text, F.TxbRot.Text, F.TxbOffY.Text, F.CboLineType.Text, F.LblColor.Text, F.LstBlk.Text})
                Assert.Empty(Shown.Where(Function(m) m.StartsWith("Editor")))
            End Sub)
    End Sub

    <Fact>
    Public Sub ABadValueGetsItsMessageAndTheStoredValueBack()
        Run(Sub()
                Dim F = OpenOnKeys()
                Choose(F, "A")
                Enter(F.TxbEscX, "0")
                Enter(F.TxbEscZ, "abc")
                Enter(F.TxbOffX, "x")
                F.OptUnits.PerformClick()
                Enter(F.TxbWide, "-1")
                ' Each message is compared after its ": " prefix. A scale of 0 counts as invalid,
                ' the same as text. A width of -1 fails the greater-than-zero rule.
                Assert.Equal({"Dato de escala en X inválido.", "Dato de escala en Z inválido.", "Data de offset en X incorrecto.",
                              "Dato de unidades de ancho debe ser mayor a cero."}, Shown.Select(Function(m) m.Substring(m.IndexOf(": ") + 2)))
                ' Each rejected box reverts to the value stored for the key: 1 for scales and
                ' width, 0 for offset.
                Assert.Equal({"1", "1", "0", "1"}, {F.TxbEscX.Text, F.TxbEscZ.Text, F.TxbOffX.Text, F.TxbWide.Text})
                ' The stored X scale is still 1.0, so the rejected 0 never reached gBlkDat.
                Assert.Equal(1.0, gBlkDat(gIndx).EscXYZ(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub AceptarInsertsTheSymbolAtEachPointOfTheChosenKeysAndDelBlksDeletesThem()
        Run(Sub()
                Dim F = OpenOnKeys()
                ' A line drawn before Aceptar shows that DelBlks later removes only what the
                ' dialog inserted.
                Dim Before = cadDoc.ModelSpace.AddLine(New Double() {0, 0, 0}, New Double() {1, 1, 0})
                Choose(F, "A")
                Enter(F.TxbOffX, "0.5")
                Enter(F.TxbRot, "30")
                Answer = PickColor(Color.Red)
                F.CmbSelColor.PerformClick()
                F.CmbOK.PerformClick()
                Assert.False(F.Visible)
                ' Key A's points are (10,20,5), (12,22,7) and (13,23,8). With X offset 0.5, the
                ' first becomes (10.5,20,5). Each insert takes rotation 30 and red as color 1.
                ' Layer and linetype keep their defaults.
                Assert.Equal({"LINE (0,0,0) (1,1,0) layer=0 color=256 linetype=ByLayer",
                              "INSERT (10.5,20,5) Punto scale=1,1,1 rotation=30 layer=0 color=1 linetype=ByLayer",
                              "INSERT (12.5,22,7) Punto scale=1,1,1 rotation=30 layer=0 color=1 linetype=ByLayer",
                              "INSERT (13.5,23,8) Punto scale=1,1,1 rotation=30 layer=0 color=1 linetype=ByLayer"}, Drawing())
                ' The selection set holds the three inserts and not the earlier line.
                Assert.Equal(3, cadDoc.SelectionSets.Item("CVL_SELBLKPT").Count)

                Assert.True(gTabpt.DelBlks.Enabled)
                gTabpt.DelBlks.PerformClick()
                ' Only the earlier line remains, and the delete tool turns off once its set is
                ' gone.
                Assert.Equal({Before.ToString()}, Drawing())
                Assert.False(gTabpt.DelBlks.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub FitToWidthAndHeightScalesTheSymbol()
        Run(Sub()
                Dim F = OpenOnKeys()
                Choose(F, "A")
                F.OptUnits.PerformClick()
                ' With fit-to-units on, width 2 and height 3 become the X and Y scales, and Z
                ' stays 1, as the first insert at point 1 shows.
                Enter(F.TxbWide, "2")
                Enter(F.TxbHeight, "3")
                Enter(F.TxbRot, "90")
                F.CmbOK.PerformClick()
                Assert.Equal(3, Drawing().Length)
                Assert.Equal("INSERT (10,20,5) Punto scale=2,3,1 rotation=90 layer=0 color=256 linetype=ByLayer", Drawing()(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub OnSelectedPointsEachGetsTheSymbolWithTheSettingsShownAlsoWhenOpenedAgain()
        Run(Sub()
                Dim Ed = LoadSample()
                gTabpt.InsBlk.PerformClick()
                ' The first opening is cancelled with no symbol chosen. The second opening below
                ' then starts with rows selected and has no keys to choose.
                gFrmBlkPt.LstBlk.SelectedIndex = -1
                gFrmBlkPt.CmbCancel.PerformClick()
                ' Mode 1 selects H2 alone and mode 0 adds H4, so the symbol goes to points 2 at
                ' (11,21,6) and 4 at (13,23,8) only.
                Ed.SelRowPt("H2", 1)
                Ed.SelRowPt("H4", 0)
                gTabpt.InsBlk.PerformClick()
                Dim F = gFrmBlkPt
                ' "Arboles" is added to the combo so it can be chosen as a layer. The blue pick
                ' then lands as color 5.
                F.CboLayer.Items.Add("Arboles")
                F.CboLayer.SelectedItem = "Arboles"
                F.CboLineType.SelectedItem = "Continuous"
                Answer = PickColor(Color.Blue)
                F.CmbSelColor.PerformClick()
                F.CmbOK.PerformClick()
                Assert.Equal({"INSERT (11,21,6) Punto scale=1,1,1 rotation=0 layer=Arboles color=5 linetype=Continuous",
                              "INSERT (13,23,8) Punto scale=1,1,1 rotation=0 layer=Arboles color=5 linetype=Continuous"}, Drawing())
            End Sub)
    End Sub

    <Fact>
    Public Sub AceptarWithNoKeyOrAKeyWithoutSymbolInsertsNothing()
        Run(Sub()
                Dim F = OpenOnKeys()
                ' The first click has no chosen key. The second has B, which has no block, so
                ' neither click draws anything and the dialog stays open.
                F.CmbOK.PerformClick()
                Choose(F, "A", "B")
                F.CmbOK.PerformClick()
                Assert.Equal({"Editor de puntos: No existen claves seleccionadas.", "Editor de puntos: Clave B no tiene block asociado."}, Shown)
                Assert.Empty(Drawing())
                Assert.True(F.Visible)
                Assert.False(gTabpt.DelBlks.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SavedSettingsOpenAgainInAFreshDialog()
        Run(Sub()
                Dim F = OpenOnKeys()
                ' A unique temp name keeps runs from reading each other's settings.
                Dim File = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".spt")
                Choose(F, "A")
                Enter(F.TxbRot, "45")
                Answer = FileName(File)
                F.Save.PerformClick()
                ' Emptying the chosen list after saving means that whatever reappears below came
                ' from the file.
                F.CmbL2L1All.PerformClick()

                ' A new InsBlk click yields a new gFrmBlkPt, so F is taken again.
                gTabpt.InsBlk.PerformClick()
                F = gFrmBlkPt
                Answer = FileName(File)
                F.Open.PerformClick()
                Assert.Equal({"B"}, Items(F.LstCve1))
                Assert.Equal({"A"}, Items(F.LstCve2))
                Assert.Equal({"45", "Punto"}, {F.TxbRot.Text, F.LstBlk.Text})
                F.CmbOK.PerformClick()
                ' The loaded A settings are enough for Aceptar to insert at A's three points.
                Assert.Equal(3, Drawing().Length)
            End Sub)
    End Sub

    <Fact>
    Public Sub LayerAndLineTypeButtonsAskTheCadAndReloadTheListsAyudaHelps()
        Run(Sub() CheckCadListButtonsAndHelp(OpenOnKeys()))
    End Sub
End Class
