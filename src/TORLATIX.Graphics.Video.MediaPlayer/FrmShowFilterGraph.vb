Namespace Global.TORLATIX.Tech.Windows

    ''' <summary>
    ''' Shows the filters of a graph and their pins as text.
    ''' </summary>
    Public Class FrmShowFilterGraph
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The form's only control, created and docked in New; the shown text lives only here.
        ''' </summary>
        Friend WithEvents rtbFilterGraph As System.Windows.Forms.RichTextBox

        Public Sub New()
            MyBase.New()
            rtbFilterGraph = New System.Windows.Forms.RichTextBox
            rtbFilterGraph.Dock = System.Windows.Forms.DockStyle.Fill
            ' Only the property below changes the text; the user cannot edit it.
            rtbFilterGraph.ReadOnly = True
            Me.Controls.Add(rtbFilterGraph)
            Me.ClientSize = New System.Drawing.Size(400, 300)
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Name = "FrmShowFilterGraph"
            Me.Text = "Filter Graph"
        End Sub

        ''' <summary>
        ''' Passes straight through to the box: setting replaces the whole text at once, and getting
        ''' returns it as currently shown.
        ''' </summary>
        Public Property TextofRichTextBox() As String
            Get
                Return rtbFilterGraph.Text
            End Get
            Set(ByVal Value As String)
                rtbFilterGraph.Text = Value
            End Set
        End Property

    End Class

End Namespace
