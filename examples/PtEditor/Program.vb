' Does the CAD program's part and no more: reads a points file (Punto,X,Y,Z,Clave,Descripción,
' Handle a line), fills the point editor through InterfaceImplementation as the CAD's scripts do,
' runs until the CAD window is closed, then lists the drawing.
Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim cad As Object = CreateObject("BricscadApp.AcadApplication")
        Dim ed As Object = CreateObject("EDPtNETBCAD20.InterfaceImplementation")
        Dim pts() As String = IO.File.ReadAllLines(args(0))
        Dim f() As String
        Dim row, col As Integer

        ed.SetLthPt(CLng(pts.Length))
        For row = 1 To pts.Length
            f = pts(row - 1).Split(","c)
            For col = 1 To 7
                If col >= 2 And col <= 4 Then
                    ed.NumCellEdPt(row, col, Val(f(col - 1)))
                Else
                    ed.TxtCellEdPt(row, col, f(col - 1))
                End If
            Next col
        Next row
        ed.InitPtEd()
        ed.SetTopRow()
        ed.InitShowEdPt()

        Application.Run(CType(Control.FromHandle(New IntPtr(CInt(cad.HWND))), Form))
        For Each ent As Object In cad.ActiveDocument.ModelSpace
            Console.WriteLine(ent)
        Next
    End Sub

End Module
