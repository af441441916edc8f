''' <summary>
''' ファンクションキー: F1–F12 and ⇧F1–⇧F12 (13–24) as buttons, a message line and a progress bar.
''' A click on a key raises CntFP_Click with its number.
''' </summary>
Public Class CntFP
    Inherits UserControl

    Public Event CntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Each array is indexed by key number 1–24, and index 0 is not used. mcntFP_Init resets them
    ''' all, and cntsubFP_Disp(1) reads them.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    ''' <summary>
    ''' Index 0 is the bar's maximum and index 1 its value; only cntsubFP_Disp(6) reads them.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer
    Public mcntFPstrMsg As String = ""

    Private mbtn(24) As Button
    Private mlblMsg As New Label With {.Location = New Point(4, 4), .Size = New Size(700, 20), .ForeColor = Color.Red}
    Private mpbr As New ProgressBar With {.Location = New Point(720, 4), .Size = New Size(280, 18)}

    Public Sub New()
        Me.Height = 120
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbr)
        For intI As Integer = 1 To 24
            ' This copies the number on each pass so each click lambda keeps its own key number
            ' instead of sharing the loop variable.
            Dim intKey As Integer = intI
            ' Keys 1–12 form the top row and 13–24 a second row 45 px lower. Columns are 83 px
            ' apart, with an extra 8 px after every four keys: key 5 sits at x = 4 + 4*83 + 1*8 =
            ' 344, and key 17 at the same x with y = 28 + 45 = 73.
            mbtn(intI) = New Button With {.Size = New Size(80, 42), .Visible = False, .TabStop = False,
                .Location = New Point(4 + ((intI - 1) Mod 12) * 83 + ((intI - 1) Mod 12) \ 4 * 8, 28 + ((intI - 1) \ 12) * 45)}
            AddHandler mbtn(intI).Click, Sub() RaiseEvent CntFP_Click(intKey)
            Me.Controls.Add(mbtn(intI))
        Next
    End Sub

    ''' <summary>
    ''' ReDim without Preserve replaces the arrays, so every key ends up disabled, unnamed and with
    ''' default colours; mcntFPintPbar and mcntFPstrMsg are left as they are.
    ''' </summary>
    Public Sub mcntFP_Init()
        ReDim mcntFPintF_FUNC(24)
        ReDim mcntFPstrL_NAME(24)
        ReDim mcntFPstrB_NAME(24)
        ReDim mcntFPcolBColor(24)
        ReDim mcntFPcolFColor(24)
    End Sub

    ''' <summary>1: the keys; 5: the message line; 6: the progress bar.</summary>
    Public Sub cntsubFP_Disp(ByVal intDisp As Integer)
        Select Case intDisp
            Case 1
                For intI As Integer = 1 To 24
                    With mbtn(intI)
                        ' Shifted keys 13–24 get a ⇧ in front. The trimmed L name goes on the
                        ' first line and the B name on the second.
                        .Text = If(intI > 12, "⇧", "") & Trim(mcntFPstrL_NAME(intI)) & vbCrLf & mcntFPstrB_NAME(intI)
                        ' A key whose B name is empty or unset stays hidden, even when it is
                        ' enabled.
                        .Visible = mcntFPstrB_NAME(intI) <> ""
                        .Enabled = mcntFPintF_FUNC(intI)
                        .BackColor = mcntFPcolBColor(intI)
                        .ForeColor = mcntFPcolFColor(intI)
                    End With
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
            Case 6
                ' The maximum is kept at 1 or more and the value is clamped to 0..maximum. For
                ' example, a maximum of 0 with a value of 5 shows a full bar at 1 of 1.
                mpbr.Maximum = Math.Max(1, mcntFPintPbar(0))
                mpbr.Value = Math.Min(mpbr.Maximum, Math.Max(0, mcntFPintPbar(1)))
        End Select
        ' This repaints at once, so a message or bar value set during long work appears before
        ' control returns to the message loop.
        Me.Update()
    End Sub
End Class
