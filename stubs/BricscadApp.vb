' Stand-in of the CAD program's application and document objects, not a CAD system: one plain
' window and one drawing a process, with only the members that the add-in calls.
Imports BricscadDb

Namespace BricscadApp

    Public Class AcadApplication
        ' Every CreateObject("BricscadApp.AcadApplication") of a process sees the same CAD.
        Private Shared ReadOnly Window As New Form With {.Text = "CAD (stand-in)"}
        Private Shared ReadOnly Doc As New AcadDocument

        Public ReadOnly Property HWND As Integer
            Get
                Return Window.Handle.ToInt32()
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return Doc
            End Get
        End Property

        ' The stand-in draws nothing: the window's title tells how many entities the drawing holds.
        Public Sub Update()
            Window.Text = "CAD (stand-in): " & Doc.ModelSpace.Count & " entidades"
        End Sub
    End Class

    Public Class AcadDocument
        Public ReadOnly ModelSpace As New AcadModelSpace
        Public ReadOnly SelectionSets As New AcadSelectionSets
        Public ReadOnly ActiveLayer As New AcadLayer("0", 7)
        Public ReadOnly Layers As New List(Of AcadLayer) From {ActiveLayer}
        Public ReadOnly Linetypes As New List(Of AcadLineType) From {New AcadLineType("ByLayer"), New AcadLineType("ByBlock"), New AcadLineType("Continuous")}

        Public Sub Activate()
        End Sub

        ' The stand-in runs no Lisp: the command is written to standard output.
        Public Sub SendCommand(ByVal Command As String)
            Console.WriteLine("SendCommand " & Command.TrimEnd(vbCr))
        End Sub
    End Class

End Namespace
