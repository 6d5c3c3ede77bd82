' Stand-in of the CAD program's drawing objects, not a CAD system: entities are kept in a list and
' each writes itself as one line of text; every block measures one unit square.
Namespace BricscadDb

    Public Class AcadLayer
        Public Name As String
        Public color As Integer

        Public Sub New(ByVal Name As String, ByVal color As Integer)
            Me.Name = Name
            Me.color = color
        End Sub
    End Class

    Public Class AcadLineType
        Public Name As String

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class AcadModelSpace
        Inherits List(Of AcadEntity)

        Public Function InsertBlock(ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double, ByVal ZScale As Double, ByVal Rotation As Double) As AcadBlockReference
            Return Keep(New AcadBlockReference(Me, InsertionPoint, Name, Xscale, Yscale, ZScale, Rotation))
        End Function

        Public Function AddLine(ByVal StartPoint As Object, ByVal EndPoint As Object) As AcadEntity
            Return Keep(New AcadEntity(Me, "LINE", 3, {StartPoint(0), StartPoint(1), StartPoint(2), EndPoint(0), EndPoint(1), EndPoint(2)}))
        End Function

        Public Function AddLightWeightPolyline(ByVal VerticesList As Object) As AcadEntity
            Return Keep(New AcadEntity(Me, "LWPOLYLINE", 2, VerticesList))
        End Function

        Public Function Add3DPoly(ByVal PointsArray As Object) As AcadEntity
            Return Keep(New AcadEntity(Me, "POLYLINE3D", 3, PointsArray))
        End Function

        Private Function Keep(Of T As AcadEntity)(ByVal Ent As T) As T
            Add(Ent)
            Return Ent
        End Function
    End Class

    Public Class AcadEntity
        Protected ReadOnly Owner As AcadModelSpace
        Public ReadOnly Kind As String
        Public ReadOnly Coordinates As Double()
        Private ReadOnly Dimension As Integer
        Public Layer As String = "0"
        Public color As Integer = 256
        Public Linetype As String = "ByLayer"
        Public Closed As Boolean

        Public Sub New(ByVal Owner As AcadModelSpace, ByVal Kind As String, ByVal Dimension As Integer, ByVal Coordinates As Object)
            Me.Owner = Owner
            Me.Kind = Kind
            Me.Dimension = Dimension
            Me.Coordinates = CType(Coordinates, IEnumerable).Cast(Of Object).Select(Function(c) CDbl(c)).ToArray()
        End Sub

        ' Takes the entity out of the drawing.
        Public Sub Delete()
            Owner.Remove(Me)
        End Sub

        Protected Overridable Function Details() As String
            Return If(Closed, " closed", "")
        End Function

        Public Overrides Function ToString() As String
            Dim Pts As New List(Of String)
            For i = 0 To Coordinates.Length - 1 Step Dimension
                Pts.Add("(" & String.Join(",", Coordinates.Skip(i).Take(Dimension).Select(Function(c) c.ToString("0.###", Globalization.CultureInfo.InvariantCulture))) & ")")
            Next
            Return Kind & " " & String.Join(" ", Pts) & Details() & " layer=" & Layer & " color=" & color & " linetype=" & Linetype
        End Function
    End Class

    Public Class AcadBlockReference
        Inherits AcadEntity

        Public ReadOnly Name As String
        Public ReadOnly Scales As Double()
        Public Rotation As Double

        Public Sub New(ByVal Owner As AcadModelSpace, ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double, ByVal ZScale As Double, ByVal Rotation As Double)
            MyBase.New(Owner, "INSERT", 3, InsertionPoint)
            Me.Name = Name
            Scales = {Xscale, Yscale, ZScale}
            Me.Rotation = Rotation
        End Sub

        ' The unrotated box of a one unit square block at the reference's scales.
        Public Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            MinPoint = {Coordinates(0), Coordinates(1), Coordinates(2)}
            MaxPoint = {Coordinates(0) + Scales(0), Coordinates(1) + Scales(1), Coordinates(2) + Scales(2)}
        End Sub

        ' The stand-in turns about the insertion point only, the point that Rotate is given here.
        Public Sub Rotate(ByVal BasePoint As Object, ByVal RotationAngle As Double)
            Rotation += RotationAngle
        End Sub

        Protected Overrides Function Details() As String
            Return " " & Name & " scale=" & String.Join(",", Scales) & " rotation=" & Rotation
        End Function
    End Class

    Public Class AcadSelectionSets
        Private ReadOnly Sets As New Dictionary(Of String, AcadSelectionSet)

        Public Function Item(ByVal Name As String) As AcadSelectionSet
            If Not Sets.ContainsKey(Name) Then Throw New ArgumentException("No existe el conjunto de selección " & Name)
            Return Sets(Name)
        End Function

        Public Function Add(ByVal Name As String) As AcadSelectionSet
            Dim SS As New AcadSelectionSet(Me, Name)
            Sets(Name) = SS
            Return SS
        End Function

        Friend Sub Remove(ByVal Name As String)
            Sets.Remove(Name)
        End Sub
    End Class

    Public Class AcadSelectionSet
        Inherits List(Of AcadEntity)

        Private ReadOnly Owner As AcadSelectionSets
        Public ReadOnly Name As String

        Public Sub New(ByVal Owner As AcadSelectionSets, ByVal Name As String)
            Me.Owner = Owner
            Me.Name = Name
        End Sub

        ' Deletes the set, not its entities.
        Public Sub Delete()
            Owner.Remove(Name)
        End Sub
    End Class

End Namespace
