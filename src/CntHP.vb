''' <summary>画面ヘッダー: mcntHP_NAME(0) title, (1) name, (2) version, (3)–(10) label and value pairs, (11) printer.</summary>
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Indexes 0–11 map one to one onto the labels. mcntHP_Disp copies each entry into its label,
    ''' and mcntHP_Init clears them all.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private mlbl(11) As Label

    Public Sub New()
        Me.Height = 60
        Me.BackColor = Color.Navy
        For intI As Integer = 0 To 11
            mlbl(intI) = New Label With {.AutoSize = True, .ForeColor = Color.White}
            Me.Controls.Add(mlbl(intI))
        Next
        mlbl(0).Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)
        mlbl(0).Location = New Point(10, 16)
        mlbl(1).Location = New Point(260, 8)
        mlbl(2).Location = New Point(260, 34)
        For intI As Integer = 3 To 10
            ' The eight labels form four pairs 120 px apart, with the two labels of a pair 60 px
            ' apart; label 8 sits at x = 500 + 2*120 + 1*60 = 800.
            mlbl(intI).Location = New Point(500 + ((intI - 3) \ 2) * 120 + ((intI - 3) Mod 2) * 60, 8)
        Next
        mlbl(11).Location = New Point(500, 34)
    End Sub

    Public Sub mcntHP_Init()
        ReDim mcntHP_NAME(11)
    End Sub

    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            mlbl(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class
