Imports System.Drawing

Namespace Global.Lantarel.Breeze.UI

    ''' <summary>
    ''' The title band above a program's workspace: Text1 (also set through Text) at the left and
    ''' Text2 at the right, in the panel's colours. One copy for the Breeze and Breeze GHG programs.
    ''' </summary>
    Public Class TitlePanel
        Inherits UserControl

        Private ReadOnly mLabel1 As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .AutoEllipsis = True}
        Private ReadOnly mLabel2 As New Label With {.Dock = DockStyle.Right, .TextAlign = ContentAlignment.MiddleRight, .AutoSize = True}

        Public Sub New()
            Me.Font = New Font(Me.Font, FontStyle.Bold)
            Me.Controls.Add(mLabel1)
            Me.Controls.Add(mLabel2)
        End Sub

        Public Property Text1() As String
            Get
                Return mLabel1.Text
            End Get
            Set(ByVal value As String)
                mLabel1.Text = value
            End Set
        End Property

        Public Property Text2() As String
            Get
                Return mLabel2.Text
            End Get
            Set(ByVal value As String)
                mLabel2.Text = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)> _
        Public Overrides Property Text() As String
            Get
                Return Text1
            End Get
            Set(ByVal value As String)
                Text1 = value
            End Set
        End Property

    End Class

End Namespace
