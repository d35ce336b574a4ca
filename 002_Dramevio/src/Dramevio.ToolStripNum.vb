' Hosts a Krypton numeric up-down in a ToolStripControlHost so it can sit on a ToolStrip or
' StatusStrip. The shared factory builds the inner control with fixed defaults, and the base
' constructor then hosts it. The Integer properties read and write through the
' KryptonNumericUpDown accessor. The inner ValueChanged and TextChanged events are wired in the
' host's subscribe and unsubscribe hooks and raised again as this item's own events.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports ComponentFactory.Krypton.Toolkit

<DesignerCategory("MyKryptonNumericUpDown"), _
 ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.ToolStrip Or ToolStripItemDesignerAvailability.StatusStrip)> _
Public Class ToolStripNum
    Inherits ToolStripControlHost
    Sub New()
        ' Call the base constructor passing the type of control to host 
        MyBase.New(CreateControlInstance())
        Application.EnableVisualStyles()
    End Sub

    Public Property MinValue() As Integer
        Get
            ' Minimum is a Decimal, and Convert.ToInt32 rounds it to the nearest whole number,
            ' sending halves to the even neighbour.
            Return Convert.ToInt32(KryptonNumericUpDown.Minimum)
        End Get
        Set(ByVal value As Integer)
            KryptonNumericUpDown.Minimum = value
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return Convert.ToInt32(KryptonNumericUpDown.Maximum)
        End Get
        Set(ByVal value As Integer)
            KryptonNumericUpDown.Maximum = value
        End Set
    End Property

    ' Expose the inner KryptonNumericUpDown control
    Public ReadOnly Property KryptonNumericUpDown() As KryptonNumericUpDown
        Get
            ' The constructor hosts only the control built by CreateControlInstance, so this
            ' returns that instance, and every property here dereferences it.
            Return TryCast(Control, KryptonNumericUpDown)
        End Get
    End Property

    Private Shared Function CreateControlInstance() As Control
        Dim ctrl As New KryptonNumericUpDown()
        ' AutoSize is off so the fixed 16-pixel height holds inside the strip row.
        ctrl.AutoSize = False
        ctrl.Height = 16
        ctrl.Maximum = 120
        ctrl.Minimum = 3
        ' The range starts at 3 to 120 with a value of 5. ReadOnly blocks typing, so the value
        ' changes only through the spin buttons or code.
        ctrl.Value = 5
        ctrl.ReadOnly = True
        Return ctrl
    End Function

    ''' <summary>
    ''' This matches the 5 set in CreateControlInstance, so the designer treats 5 as unchanged.
    ''' </summary>
    <DefaultValue(5)> _
 Public Property Value() As Integer
        Get
            Return Convert.ToInt32(KryptonNumericUpDown.Value)
        End Get
        Set(ByVal value As Integer)
            KryptonNumericUpDown.Value = value
        End Set
    End Property

    ' Subscribe and unsubscribe from events we are interested in
    Protected Overrides Sub OnSubscribeControlEvents(ByVal control As Control)
        MyBase.OnSubscribeControlEvents(control)

        ' Add any events we want to handle here
        AddHandler KryptonNumericUpDown.ValueChanged, AddressOf KryptonNumericUpDown_ValueChanged
        AddHandler KryptonNumericUpDown.TextChanged, AddressOf KryptonNumericUpDown_TextChanged
    End Sub

    Protected Overrides Sub OnUnsubscribeControlEvents(ByVal control As Control)
        MyBase.OnUnsubscribeControlEvents(control)

        ' Remove any events we are handling here
        RemoveHandler KryptonNumericUpDown.ValueChanged, AddressOf KryptonNumericUpDown_ValueChanged
        ' Removing the same delegates that OnSubscribeControlEvents added stops them firing once
        ' the control is no longer hosted.
        RemoveHandler KryptonNumericUpDown.TextChanged, AddressOf KryptonNumericUpDown_TextChanged
    End Sub

    ' Expose the inner events so that they can be used at designer time
    Private Sub KryptonNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The inner control is passed on as sender, not this ToolStripNum.
        RaiseEvent ValueChanged(sender, e)
    End Sub

    Private Sub KryptonNumericUpDown_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent TextChanged(sender, e)
    End Sub

    Public Event ValueChanged As EventHandler
    Public Event TextChanged As EventHandler

End Class
