Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every test on one UI thread, as the CAD program runs the add-in, and answers each modal
''' dialog, so that no test hangs on one: Answer handles the next dialog, any other is closed.
''' </summary>
Friend Module Ui
    Private Host As Form
    Private WithEvents Watch As System.Windows.Forms.Timer
    Private ReadOnly Handled As New HashSet(Of Form)
    ''' <summary>The modal dialogs shown, as "title: message".</summary>
    Public ReadOnly Shown As New List(Of String)
    Public Answer As Action(Of Form)

    Public Sub Run(ByVal Act As Action)
        If Host Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            Dim T As New Thread(Sub()
                                    Host = New Form
                                    Dim H = Host.Handle
                                    Watch = New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                                    Ready.Set()
                                    Application.Run()
                                End Sub)
            T.SetApartmentState(ApartmentState.STA)
            T.IsBackground = True
            T.Start()
            Ready.WaitOne()
        End If
        Shown.Clear()
        Answer = Nothing
        Host.Invoke(Act)
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal AndAlso Handled.Add(f) Then
                Dim Msg = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Shown.Add(f.Text & ": " & If(Msg Is Nothing, "", Msg.GetValue(f)))
                Dim A = If(Answer, Sub(d) d.Close())
                Answer = Nothing
                Try
                    A(f)
                Catch ex As Exception
                    Shown.Add(ex.Message)
                    f.Close()
                End Try
            End If
        Next
    End Sub

    ''' <summary>Answers a file dialog with this file name.</summary>
    Public Function FileName(ByVal Path As String) As Action(Of Form)
        Return Sub(f)
                   Dim Lbl = f.Controls.Cast(Of Control).First(Function(c) c.Text = "File name:")
                   f.Controls.OfType(Of ComboBox).OrderBy(Function(c) Math.Abs(c.Top - Lbl.Top)).First().Text = Path
                   f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
               End Sub
    End Function

    ''' <summary>Types a value into a box and leaves it, as the user does.</summary>
    Public Sub Enter(ByVal Box As TextBox, ByVal Value As String)
        Box.Text = Value
        Raise(Box, "OnLeave")
    End Sub

    ''' <summary>Raises a control's event, such as OnClick of a picture box.</summary>
    Public Sub Raise(ByVal C As Control, ByVal OnEvent As String)
        GetType(Control).GetMethod(OnEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>Moves these keys of a dialog's LstCve1 to LstCve2 with the > button.</summary>
    Public Sub Choose(ByVal Dlg As Object, ByVal ParamArray Keys() As String)
        For Each K In Keys
            Dlg.LstCve1.SetSelected(Dlg.LstCve1.Items.IndexOf(K), True)
        Next
        Dlg.CmbL1L2.PerformClick()
    End Sub

    Public Function Items(ByVal Lst As ListBox) As String()
        Return Lst.Items.Cast(Of String).ToArray()
    End Function

    ''' <summary>What the CAD was sent while Act ran.</summary>
    Public Function Sent(ByVal Act As Action) As String
        Dim Out = Console.Out
        Dim W As New IO.StringWriter
        Console.SetOut(W)
        Try
            Act()
        Finally
            Console.SetOut(Out)
        End Try
        Return W.ToString()
    End Function

    ''' <summary>
    ''' A dialog's layer and line-type buttons ask the CAD and reload their lists from the drawing;
    ''' Ayuda shows the help.
    ''' </summary>
    Public Sub CheckCadListButtonsAndHelp(ByVal Dlg As Object)
        Dim Layer As New BricscadDb.AcadLayer("Arboles", 3)
        Dim LType As New BricscadDb.AcadLineType("Dashed")
        cadDoc.Layers.Add(Layer)
        cadDoc.Linetypes.Add(LType)
        Try
            Assert.Contains("(getlayer)", Sent(Sub() Raise(Dlg.ImgLayerDialog, "OnClick")))
            Assert.Contains("(getltype)", Sent(Sub() Raise(Dlg.ImgLtypeDialog, "OnClick")))
            Assert.True(Dlg.CboLayer.Items.Contains("Arboles"))
            Assert.True(Dlg.CboLineType.Items.Contains("Dashed"))
        Finally
            cadDoc.Layers.Remove(Layer)
            cadDoc.Linetypes.Remove(LType)
        End Try
        Dlg.CmbHelp.PerformClick()
        Assert.StartsWith("Ayuda editor de puntos: ", Shown.Single())
    End Sub

    ''' <summary>Answers a colour dialog with this colour.</summary>
    Public Function PickColor(ByVal C As Color) As Action(Of Form)
        Return Sub(f)
                   CType(f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ColorDialog).Color = C
                   f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Fills the editor as the CAD program does (Punto, X, Y, Z, Clave, Descripción, Handle) and
    ''' shows it; the drawing starts empty.
    ''' </summary>
    Public Function LoadPoints(ByVal ParamArray Rows()() As Object) As InterfaceImplementation
        Dim Ed As New InterfaceImplementation
        Ed.SetLthPt(Rows.Length)
        For r = 1 To Rows.Length
            For c = 1 To 7
                If TypeOf Rows(r - 1)(c - 1) Is String Then Ed.TxtCellEdPt(r, c, Rows(r - 1)(c - 1)) Else Ed.NumCellEdPt(r, c, Rows(r - 1)(c - 1))
            Next
        Next
        Ed.InitPtEd()
        Ed.SetTopRow()
        Ed.InitShowEdPt()
        cadDoc.ModelSpace.Clear()
        Return Ed
    End Function

    ''' <summary>Three points of key A, one of key B.</summary>
    Public Function LoadSample() As InterfaceImplementation
        Return LoadPoints({"1", 10.0, 20.0, 5.0, "A", "uno", "H1"}, {"2", 11.0, 21.0, 6.0, "B", "dos", "H2"},
                          {"3", 12.0, 22.0, 7.0, "A", "tres", "H3"}, {"4", 13.0, 23.0, 8.0, "A", "cuatro", "H4"})
    End Function

    Public Function Drawing() As String()
        Return cadDoc.ModelSpace.Select(Function(e) e.ToString()).ToArray()
    End Function
End Module
