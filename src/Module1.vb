Option Strict Off
Option Explicit On

Imports BricscadApp

''' <summary>
''' State and helpers shared by the grid window and its two dialogs. The grid counts rows and
''' columns from 1, as the CAD program passes them: 1 Punto, 2 X, 3 Y, 4 Z, 5 Clave,
''' 6 Descripción, 7 Handle.
''' </summary>
Module Module1

    ''' <summary>
    ''' Settings of one key (or, with gbSelPt, of one selected point) and its points in Datp.
    ''' </summary>
    Public Structure BlkData
        Dim Desc As String
        Dim blkName As String
        Dim fname As String
        Dim Layer As String
        Dim LineType As String
        Dim Color As Short
        Dim bEsc As Boolean
        <VBFixedArray(2)> Dim EscXYZ() As Double
        Dim Width As Double
        Dim Height As Double
        <VBFixedArray(2)> Dim OffXYZ() As Double
        Dim Rot As Double
        Dim objlin As Short
        Dim bElev As Boolean
        Dim bClosePol As Boolean
        Dim Datp() As DatPt

        Public Sub Initialize()
            ReDim EscXYZ(2)
            ReDim OffXYZ(2)
            ReDim Datp(-1)
            Desc = ""
            blkName = ""
            fname = ""
            Layer = "0"
            LineType = "ByLayer"
            Color = 256
            bEsc = True
            EscXYZ(0) = 1 : EscXYZ(1) = 1 : EscXYZ(2) = 1
            Width = 1
            Height = 1
            Rot = 0
            objlin = 0
        End Sub
    End Structure

    Public Structure DatPt
        <VBFixedArray(2)> Dim XYZ() As Double
    End Structure

    Public cadApp As AcadApplication = CreateObject("BricscadApp.AcadApplication")
    Public cadDoc As AcadDocument = cadApp.ActiveDocument

    Public gTabpt As Tabpt
    Public gFrmBlkPt As FrmBlkPt
    Public gFrmLinPt As FrmLinPt
    Public gfrmDelptOpt As DelptOpt
    Public gss As DataGridView
    Public gLthPt As Integer
    Public gBlkDat() As BlkData
    Public gIndx As Integer
    Public gbSelPt As Boolean
    Public gbFrmBlkPt As Boolean
    Public gSelBlkPt As Object
    Public gSelLinPt As Object

    Private RGBAci(255) As Color

    Public Sub SetCellValue(ByRef Row As Integer, ByRef Col As Integer, ByRef Value As Object)
        gss.Rows(Row - 1).Cells(Col - 1).Value = Value
    End Sub

    Public Function GetValueCell(ByRef Row As Integer, ByRef Col As Integer) As String
        GetValueCell = CStr(gss.Rows(Row - 1).Cells(Col - 1).Value)
    End Function

    Public Sub HeaderRowsNum()
        Dim i As Integer
        For i = 0 To gss.Rows.Count - 1
            gss.Rows(i).HeaderCell.Value = CStr(i + 1)
        Next i
    End Sub

    Public Sub BackGCell(ByRef Row As Integer, ByRef Terrp As Boolean)
        If Terrp Then
            gss.Rows(Row - 1).DefaultCellStyle.BackColor = Color.LightCoral
        Else
            gss.Rows(Row - 1).DefaultCellStyle.BackColor = Color.Empty
        End If
    End Sub

    ''' <summary>
    ''' Marks every row whose X, Y or Z is not a number and clears the mark of the others.
    ''' </summary>
    Public Sub ValData()
        Dim i As Integer
        For i = 1 To gss.Rows.Count
            BackGCell(i, Not (IsNumeric(GetValueCell(i, 2)) And IsNumeric(GetValueCell(i, 3)) And IsNumeric(GetValueCell(i, 4))))
        Next i
    End Sub

    Public Function GetAcadWindow(ByVal hwnd As IntPtr) As IWin32Window
        Dim w As New NativeWindow
        w.AssignHandle(hwnd)
        GetAcadWindow = w
    End Function

    ''' <summary>
    ''' Points gIndx at the gBlkDat entry of key Cve and hands it back with the grid's points of
    ''' that key, in row order. An unknown key gives a default entry and leaves gIndx alone.
    ''' </summary>
    Public Sub GetDatPt(ByVal Cve As String, ByRef BlkD As BlkData)
        Dim i, n As Integer
        For i = 0 To UBound(gBlkDat)
            If gBlkDat(i).Desc = Cve Then
                gIndx = i
                ReDim gBlkDat(i).Datp(-1)
                n = 0
                For Each gRow As DataGridViewRow In gss.Rows
                    If CStr(gRow.Cells(4).Value) = Cve Then
                        ReDim Preserve gBlkDat(i).Datp(n)
                        gBlkDat(i).Datp(n) = RowDatPt(gRow)
                        n = n + 1
                    End If
                Next
                BlkD = gBlkDat(i)
                Exit Sub
            End If
        Next i
        BlkD = New BlkData
        BlkD.Initialize()
    End Sub

    Public Function RowDatPt(ByVal gRow As DataGridViewRow) As DatPt
        ReDim RowDatPt.XYZ(2)
        RowDatPt.XYZ(0) = Val(gRow.Cells(1).Value)
        RowDatPt.XYZ(1) = Val(gRow.Cells(2).Value)
        RowDatPt.XYZ(2) = Val(gRow.Cells(3).Value)
    End Function

    ''' <summary>
    ''' The CAD's index colours: 1 to 9 the named ones, 10 to 249 the 24 hues 15 degrees apart in
    ''' five shades at full and at half saturation, 250 to 255 greys.
    ''' </summary>
    Public Sub InitRGB()
        Dim Basic() As Color = {Color.Black, Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Magenta, Color.White, Color.FromArgb(128, 128, 128), Color.FromArgb(192, 192, 192)}
        Dim Shade() As Double = {1, 0.8, 0.6, 0.5, 0.3}
        Dim i, h, s As Integer
        Dim r, g, b, v, sat As Double
        For i = 0 To 9
            RGBAci(i) = Basic(i)
        Next i
        For i = 10 To 249
            h = ((i - 10) \ 10) * 15
            s = (i - 10) Mod 10
            v = 255 * Shade(s \ 2)
            sat = If(s Mod 2 = 0, 1, 0.5)
            HueRGB(h, r, g, b)
            RGBAci(i) = Color.FromArgb(CInt(v * (1 - sat * (1 - r))), CInt(v * (1 - sat * (1 - g))), CInt(v * (1 - sat * (1 - b))))
        Next i
        For i = 250 To 255
            v = 51 + (i - 250) * 40.8
            RGBAci(i) = Color.FromArgb(CInt(v), CInt(v), CInt(v))
        Next i
    End Sub

    Private Sub HueRGB(ByVal h As Integer, ByRef r As Double, ByRef g As Double, ByRef b As Double)
        Dim f As Double = (h Mod 60) / 60
        Select Case h \ 60
            Case 0 : r = 1 : g = f : b = 0
            Case 1 : r = 1 - f : g = 1 : b = 0
            Case 2 : r = 0 : g = 1 : b = f
            Case 3 : r = 0 : g = 1 - f : b = 1
            Case 4 : r = f : g = 0 : b = 1
            Case Else : r = 1 : g = 0 : b = 1 - f
        End Select
    End Sub

    Public Function ACItoRGB(ByVal Indx As Integer) As Color
        ACItoRGB = RGBAci(Indx)
    End Function

    ''' <summary>
    ''' The index colour nearest to the one picked in a ColorDialog, or -1 on Cancel.
    ''' </summary>
    Public Function AcadColorDialog() As Integer
        Dim dlg As New ColorDialog
        Dim i As Integer
        Dim d, dMin As Double
        AcadColorDialog = -1
        If dlg.ShowDialog() <> DialogResult.OK Then Exit Function
        dMin = Double.MaxValue
        For i = 1 To 255
            d = (CInt(RGBAci(i).R) - dlg.Color.R) ^ 2 + (CInt(RGBAci(i).G) - dlg.Color.G) ^ 2 + (CInt(RGBAci(i).B) - dlg.Color.B) ^ 2
            If d < dMin Then
                dMin = d
                AcadColorDialog = i
            End If
        Next i
    End Function

    Public Function SelectDwgFile() As String
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Dibujos (*.dwg)|*.dwg"
        SelectDwgFile = ""
        If dlg.ShowDialog() = DialogResult.OK Then SelectDwgFile = dlg.FileName
    End Function

    Public Sub SendCADCommand(ByVal Cmd As String, ByVal bFlag As Boolean)
        cadDoc.Activate()
        cadDoc.SendCommand(Cmd & vbCr)
    End Sub

    Public Function GetAppPath() As String
        GetAppPath = IO.Path.GetDirectoryName(GetType(Module1).Assembly.Location)
    End Function

    ''' <summary>
    ''' Shows the preview image kept in a .dwg file (R13 on) in Box, or hides Box when there is none.
    ''' </summary>
    Public Sub GetDWGPreview(ByVal FileName As String, ByVal Box As PictureBox)
        Dim Dwg() As Byte
        Dim Adr, Cnt, i, Code, Start, Size As Integer
        Dim Img() As Byte
        On Error GoTo NoImg
        Dwg = IO.File.ReadAllBytes(FileName)
        Adr = BitConverter.ToInt32(Dwg, &HD) + 16
        Cnt = Dwg(Adr + 4)
        For i = 0 To Cnt - 1
            Code = Dwg(Adr + 5 + i * 9)
            Start = BitConverter.ToInt32(Dwg, Adr + 6 + i * 9)
            Size = BitConverter.ToInt32(Dwg, Adr + 10 + i * 9)
            If Code = 2 Or Code = 6 Then
                If Code = 2 Then
                    ReDim Img(Size + 13)
                    Img(0) = AscW("B") : Img(1) = AscW("M")
                    BitConverter.GetBytes(Size + 14).CopyTo(Img, 2)
                    BitConverter.GetBytes(14 + BitConverter.ToInt32(Dwg, Start) + PaletteSize(Dwg, Start)).CopyTo(Img, 10)
                    Array.Copy(Dwg, Start, Img, 14, Size)
                Else
                    ReDim Img(Size - 1)
                    Array.Copy(Dwg, Start, Img, 0, Size)
                End If
                Box.SizeMode = PictureBoxSizeMode.Zoom
                Box.Image = Image.FromStream(New IO.MemoryStream(Img))
                Box.Visible = True
                Exit Sub
            End If
        Next i
NoImg:
        Box.Visible = False
        Err.Clear()
    End Sub

    Private Function PaletteSize(ByVal Dib() As Byte, ByVal Start As Integer) As Integer
        Dim Bits As Integer = BitConverter.ToInt16(Dib, Start + 14)
        Dim Used As Integer = BitConverter.ToInt32(Dib, Start + 32)
        If Used = 0 And Bits <= 8 Then Used = 2 ^ Bits
        PaletteSize = Used * 4
    End Function

    Private Function DatPtFilter() As String
        If gbFrmBlkPt Then
            DatPtFilter = "Símbolos en puntos (*.spt)|*.spt"
        Else
            DatPtFilter = "Líneas entre puntos (*.lpt)|*.lpt"
        End If
    End Function

    ''' <summary>
    ''' Writes the settings of every key of LstCve2, one key a line, to the file named by the user.
    ''' </summary>
    Public Sub SaveFileDatPt(ByVal LstCve2 As ListBox)
        Dim dlg As New SaveFileDialog
        Dim d As BlkData
        Dim i, fn As Integer
        dlg.Filter = DatPtFilter()
        If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
        fn = FreeFile()
        FileOpen(fn, dlg.FileName, OpenMode.Output)
        For i = 0 To LstCve2.Items.Count - 1
            GetDatPt(LstCve2.Items(i), d)
            WriteLine(fn, d.Desc, d.blkName, d.fname, d.Layer, d.LineType, d.Color, d.bEsc, d.EscXYZ(0), d.EscXYZ(1), d.EscXYZ(2), d.Width, d.Height, d.OffXYZ(0), d.OffXYZ(1), d.OffXYZ(2), d.Rot, d.objlin, d.bElev, d.bClosePol)
        Next i
        FileClose(fn)
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveFileDatPt: its keys move from LstCve1 to LstCve2 and take the
    ''' stored settings; keys that the grid lacks are skipped. False when the user cancels.
    ''' </summary>
    Public Function OpenFileDatPt(ByVal LstCve1 As ListBox, ByVal LstCve2 As ListBox) As Boolean
        Dim dlg As New OpenFileDialog
        Dim d As New BlkData
        Dim i, fn As Integer
        OpenFileDatPt = False
        dlg.Filter = DatPtFilter()
        If dlg.ShowDialog() <> DialogResult.OK Then Exit Function
        fn = FreeFile()
        FileOpen(fn, dlg.FileName, OpenMode.Input)
        Do While Not EOF(fn)
            d.Initialize()
            Input(fn, d.Desc) : Input(fn, d.blkName) : Input(fn, d.fname) : Input(fn, d.Layer) : Input(fn, d.LineType)
            Input(fn, d.Color) : Input(fn, d.bEsc) : Input(fn, d.EscXYZ(0)) : Input(fn, d.EscXYZ(1)) : Input(fn, d.EscXYZ(2))
            Input(fn, d.Width) : Input(fn, d.Height) : Input(fn, d.OffXYZ(0)) : Input(fn, d.OffXYZ(1)) : Input(fn, d.OffXYZ(2))
            Input(fn, d.Rot) : Input(fn, d.objlin) : Input(fn, d.bElev) : Input(fn, d.bClosePol)
            For i = 0 To UBound(gBlkDat)
                If gBlkDat(i).Desc = d.Desc Then
                    gBlkDat(i) = d
                    If LstCve1.Items.Contains(d.Desc) Then
                        LstCve1.Items.Remove(d.Desc)
                        LstCve2.Items.Add(d.Desc)
                    End If
                End If
            Next i
        Loop
        FileClose(fn)
        OpenFileDatPt = True
    End Function

    Public Sub HlpEdPts(ByVal Owner As IWin32Window)
        MessageBox.Show(Owner, "Pase a 'Claves seleccionadas' las claves de los puntos a trabajar con los botones > y >> (< y << las regresan)." & vbCrLf &
            "Elija una clave seleccionada para ver y cambiar su capa, tipo de línea, color y demás datos." & vbCrLf &
            "Con dos o más puntos seleccionados en el editor, se trabaja sobre esos puntos con un solo juego de datos." & vbCrLf &
            "Guardar y Abrir conservan en un archivo los datos de las claves seleccionadas." & vbCrLf &
            "Aceptar dibuja en el dibujo activo; el editor de puntos puede borrar lo último dibujado.", "Ayuda editor de puntos")
    End Sub

End Module
