' Stands in for the host application's library Mellaria.SAF.SAFCompNET: the dialog that shows a
' plug-in's messages.
Imports System.Windows.Forms

Namespace Mellaria.SAF.SAFCompNET

    Public Class frmImpMessagesBase
        Inherits Form

        Private ReadOnly mText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                                                    .WordWrap = False, .Dock = DockStyle.Fill}

        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Text = "Messages"
            Width = 640
            Height = 320
            Controls.Add(mText)
            Controls.Add(ok)
            AcceptButton = ok
        End Sub

        Public Property Messages As String
            Get
                Return mText.Text
            End Get
            Set(ByVal value As String)
                mText.Text = value
            End Set
        End Property
    End Class

End Namespace
