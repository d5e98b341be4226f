<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCallCategory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonFlagChequered = New System.Windows.Forms.Button
        Me.ButtonFlagGreen = New System.Windows.Forms.Button
        Me.ButtonFlagBlue = New System.Windows.Forms.Button
        Me.ButtonFlagYellow = New System.Windows.Forms.Button
        Me.ButtonFlagRed = New System.Windows.Forms.Button
        Me.ButtonFor = New System.Windows.Forms.Button
        Me.ButtonAgainst = New System.Windows.Forms.Button
        Me.ButtonRequest = New System.Windows.Forms.Button
        Me.ButtonLooser = New System.Windows.Forms.Button
        Me.ButtonWinner = New System.Windows.Forms.Button
        Me.ButtonStarGrey = New System.Windows.Forms.Button
        Me.ButtonStarBlue = New System.Windows.Forms.Button
        Me.ButtonStarGreen = New System.Windows.Forms.Button
        Me.ButtonStarRed = New System.Windows.Forms.Button
        Me.ButtonStarYellow = New System.Windows.Forms.Button
        Me.ButtonBusinessMan = New System.Windows.Forms.Button
        Me.ButtonBoxingBlue = New System.Windows.Forms.Button
        Me.ButtonBoxingRed = New System.Windows.Forms.Button
        Me.ButtonWoman = New System.Windows.Forms.Button
        Me.ButtonIdea = New System.Windows.Forms.Button
        Me.ButtonOldWoman = New System.Windows.Forms.Button
        Me.ButtonOldMan = New System.Windows.Forms.Button
        Me.ButtonChild = New System.Windows.Forms.Button
        Me.ButtonLove = New System.Windows.Forms.Button
        Me.ButtonClear = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFlagChequered, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFlagGreen, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFlagBlue, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFlagYellow, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFlagRed, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFor, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonAgainst, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonRequest, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonLooser, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonWinner, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonStarGrey, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonStarBlue, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonStarGreen, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonStarRed, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonStarYellow, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonBusinessMan, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonBoxingBlue, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonBoxingRed, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonWoman, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonIdea, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonOldWoman, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonOldMan, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonChild, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonLove, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonClear, 4, 4)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(297, 298)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ButtonFlagChequered
        '
        Me.ButtonFlagChequered.AccessibleName = "Flag Checked"
        Me.ButtonFlagChequered.AutoSize = True
        Me.ButtonFlagChequered.FlatAppearance.BorderSize = 0
        Me.ButtonFlagChequered.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFlagChequered.Image = My.Resources.Resources.category_flag_chequered
        Me.ButtonFlagChequered.Location = New System.Drawing.Point(3, 63)
        Me.ButtonFlagChequered.Name = "ButtonFlagChequered"
        Me.ButtonFlagChequered.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFlagChequered.TabIndex = 5
        Me.ButtonFlagChequered.Tag = "category_flag_chequered"
        Me.ButtonFlagChequered.UseVisualStyleBackColor = True
        '
        'ButtonFlagGreen
        '
        Me.ButtonFlagGreen.AccessibleName = "Flag Green"
        Me.ButtonFlagGreen.AutoSize = True
        Me.ButtonFlagGreen.FlatAppearance.BorderSize = 0
        Me.ButtonFlagGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFlagGreen.Image = My.Resources.Resources.category_flag_green
        Me.ButtonFlagGreen.Location = New System.Drawing.Point(123, 63)
        Me.ButtonFlagGreen.Name = "ButtonFlagGreen"
        Me.ButtonFlagGreen.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFlagGreen.TabIndex = 7
        Me.ButtonFlagGreen.Tag = "category_flag_green"
        Me.ButtonFlagGreen.UseVisualStyleBackColor = True
        '
        'ButtonFlagBlue
        '
        Me.ButtonFlagBlue.AccessibleName = "Flag Blue"
        Me.ButtonFlagBlue.AutoSize = True
        Me.ButtonFlagBlue.FlatAppearance.BorderSize = 0
        Me.ButtonFlagBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFlagBlue.Image = My.Resources.Resources.category_flag_blue
        Me.ButtonFlagBlue.Location = New System.Drawing.Point(63, 63)
        Me.ButtonFlagBlue.Name = "ButtonFlagBlue"
        Me.ButtonFlagBlue.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFlagBlue.TabIndex = 6
        Me.ButtonFlagBlue.Tag = "category_flag_blue"
        Me.ButtonFlagBlue.UseVisualStyleBackColor = True
        '
        'ButtonFlagYellow
        '
        Me.ButtonFlagYellow.AccessibleName = "Flag Yello"
        Me.ButtonFlagYellow.AutoSize = True
        Me.ButtonFlagYellow.FlatAppearance.BorderSize = 0
        Me.ButtonFlagYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFlagYellow.Image = My.Resources.Resources.category_flag_yellow
        Me.ButtonFlagYellow.Location = New System.Drawing.Point(183, 63)
        Me.ButtonFlagYellow.Name = "ButtonFlagYellow"
        Me.ButtonFlagYellow.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFlagYellow.TabIndex = 8
        Me.ButtonFlagYellow.Tag = "category_flag_yellow"
        Me.ButtonFlagYellow.UseVisualStyleBackColor = True
        '
        'ButtonFlagRed
        '
        Me.ButtonFlagRed.AccessibleName = "Flag Red"
        Me.ButtonFlagRed.AutoSize = True
        Me.ButtonFlagRed.FlatAppearance.BorderSize = 0
        Me.ButtonFlagRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFlagRed.Image = My.Resources.Resources.category_flag_red
        Me.ButtonFlagRed.Location = New System.Drawing.Point(243, 63)
        Me.ButtonFlagRed.Name = "ButtonFlagRed"
        Me.ButtonFlagRed.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFlagRed.TabIndex = 9
        Me.ButtonFlagRed.Tag = "category_flag_red"
        Me.ButtonFlagRed.UseVisualStyleBackColor = True
        '
        'ButtonFor
        '
        Me.ButtonFor.AccessibleName = "For"
        Me.ButtonFor.AutoSize = True
        Me.ButtonFor.FlatAppearance.BorderSize = 0
        Me.ButtonFor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFor.Image = My.Resources.Resources.category_for
        Me.ButtonFor.Location = New System.Drawing.Point(3, 3)
        Me.ButtonFor.Name = "ButtonFor"
        Me.ButtonFor.Size = New System.Drawing.Size(54, 54)
        Me.ButtonFor.TabIndex = 0
        Me.ButtonFor.Tag = "category_for"
        Me.ButtonFor.UseVisualStyleBackColor = True
        '
        'ButtonAgainst
        '
        Me.ButtonAgainst.AccessibleName = "Against"
        Me.ButtonAgainst.AutoSize = True
        Me.ButtonAgainst.FlatAppearance.BorderSize = 0
        Me.ButtonAgainst.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonAgainst.Image = My.Resources.Resources.category_against
        Me.ButtonAgainst.Location = New System.Drawing.Point(63, 3)
        Me.ButtonAgainst.Name = "ButtonAgainst"
        Me.ButtonAgainst.Size = New System.Drawing.Size(54, 54)
        Me.ButtonAgainst.TabIndex = 1
        Me.ButtonAgainst.Tag = "category_against"
        Me.ButtonAgainst.UseVisualStyleBackColor = True
        '
        'ButtonRequest
        '
        Me.ButtonRequest.AccessibleName = "Request"
        Me.ButtonRequest.AutoSize = True
        Me.ButtonRequest.FlatAppearance.BorderSize = 0
        Me.ButtonRequest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonRequest.Image = My.Resources.Resources.category_request
        Me.ButtonRequest.Location = New System.Drawing.Point(243, 3)
        Me.ButtonRequest.Name = "ButtonRequest"
        Me.ButtonRequest.Size = New System.Drawing.Size(54, 54)
        Me.ButtonRequest.TabIndex = 4
        Me.ButtonRequest.Tag = "category_request"
        Me.ButtonRequest.UseVisualStyleBackColor = True
        '
        'ButtonLooser
        '
        Me.ButtonLooser.AccessibleName = "Looser"
        Me.ButtonLooser.AutoSize = True
        Me.ButtonLooser.FlatAppearance.BorderSize = 0
        Me.ButtonLooser.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonLooser.Image = My.Resources.Resources.category_looser
        Me.ButtonLooser.Location = New System.Drawing.Point(183, 3)
        Me.ButtonLooser.Name = "ButtonLooser"
        Me.ButtonLooser.Size = New System.Drawing.Size(54, 54)
        Me.ButtonLooser.TabIndex = 3
        Me.ButtonLooser.Tag = "category_looser"
        Me.ButtonLooser.UseVisualStyleBackColor = True
        '
        'ButtonWinner
        '
        Me.ButtonWinner.AccessibleName = "Winner"
        Me.ButtonWinner.AutoSize = True
        Me.ButtonWinner.FlatAppearance.BorderSize = 0
        Me.ButtonWinner.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonWinner.Image = My.Resources.Resources.category_winner
        Me.ButtonWinner.Location = New System.Drawing.Point(123, 3)
        Me.ButtonWinner.Name = "ButtonWinner"
        Me.ButtonWinner.Size = New System.Drawing.Size(54, 54)
        Me.ButtonWinner.TabIndex = 2
        Me.ButtonWinner.Tag = "category_winner"
        Me.ButtonWinner.UseVisualStyleBackColor = True
        '
        'ButtonStarGrey
        '
        Me.ButtonStarGrey.AccessibleName = "Star Grey"
        Me.ButtonStarGrey.AutoSize = True
        Me.ButtonStarGrey.FlatAppearance.BorderSize = 0
        Me.ButtonStarGrey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStarGrey.Image = My.Resources.Resources.category_star_grey
        Me.ButtonStarGrey.Location = New System.Drawing.Point(3, 123)
        Me.ButtonStarGrey.Name = "ButtonStarGrey"
        Me.ButtonStarGrey.Size = New System.Drawing.Size(54, 54)
        Me.ButtonStarGrey.TabIndex = 10
        Me.ButtonStarGrey.Tag = "category_star_grey"
        Me.ButtonStarGrey.UseVisualStyleBackColor = True
        '
        'ButtonStarBlue
        '
        Me.ButtonStarBlue.AccessibleName = "Star Blue"
        Me.ButtonStarBlue.AutoSize = True
        Me.ButtonStarBlue.FlatAppearance.BorderSize = 0
        Me.ButtonStarBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStarBlue.Image = My.Resources.Resources.category_star_blue
        Me.ButtonStarBlue.Location = New System.Drawing.Point(63, 123)
        Me.ButtonStarBlue.Name = "ButtonStarBlue"
        Me.ButtonStarBlue.Size = New System.Drawing.Size(54, 54)
        Me.ButtonStarBlue.TabIndex = 11
        Me.ButtonStarBlue.Tag = "category_star_blue"
        Me.ButtonStarBlue.UseVisualStyleBackColor = True
        '
        'ButtonStarGreen
        '
        Me.ButtonStarGreen.AccessibleName = "Star Green"
        Me.ButtonStarGreen.AutoSize = True
        Me.ButtonStarGreen.FlatAppearance.BorderSize = 0
        Me.ButtonStarGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStarGreen.Image = My.Resources.Resources.category_star_green
        Me.ButtonStarGreen.Location = New System.Drawing.Point(123, 123)
        Me.ButtonStarGreen.Name = "ButtonStarGreen"
        Me.ButtonStarGreen.Size = New System.Drawing.Size(54, 54)
        Me.ButtonStarGreen.TabIndex = 12
        Me.ButtonStarGreen.Tag = "category_star_green"
        Me.ButtonStarGreen.UseVisualStyleBackColor = True
        '
        'ButtonStarRed
        '
        Me.ButtonStarRed.AccessibleName = "Star Red"
        Me.ButtonStarRed.AutoSize = True
        Me.ButtonStarRed.FlatAppearance.BorderSize = 0
        Me.ButtonStarRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStarRed.Image = My.Resources.Resources.category_star_red
        Me.ButtonStarRed.Location = New System.Drawing.Point(243, 123)
        Me.ButtonStarRed.Name = "ButtonStarRed"
        Me.ButtonStarRed.Size = New System.Drawing.Size(54, 54)
        Me.ButtonStarRed.TabIndex = 14
        Me.ButtonStarRed.Tag = "category_star_red"
        Me.ButtonStarRed.UseVisualStyleBackColor = True
        '
        'ButtonStarYellow
        '
        Me.ButtonStarYellow.AccessibleName = "Star Yellow"
        Me.ButtonStarYellow.AutoSize = True
        Me.ButtonStarYellow.FlatAppearance.BorderSize = 0
        Me.ButtonStarYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonStarYellow.Image = My.Resources.Resources.category_star_yellow
        Me.ButtonStarYellow.Location = New System.Drawing.Point(183, 123)
        Me.ButtonStarYellow.Name = "ButtonStarYellow"
        Me.ButtonStarYellow.Size = New System.Drawing.Size(54, 54)
        Me.ButtonStarYellow.TabIndex = 13
        Me.ButtonStarYellow.Tag = "category_star_yellow"
        Me.ButtonStarYellow.UseVisualStyleBackColor = True
        '
        'ButtonBusinessMan
        '
        Me.ButtonBusinessMan.AccessibleName = "Man"
        Me.ButtonBusinessMan.AutoSize = True
        Me.ButtonBusinessMan.FlatAppearance.BorderSize = 0
        Me.ButtonBusinessMan.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBusinessMan.Image = My.Resources.Resources.category_businessman
        Me.ButtonBusinessMan.Location = New System.Drawing.Point(3, 183)
        Me.ButtonBusinessMan.Name = "ButtonBusinessMan"
        Me.ButtonBusinessMan.Size = New System.Drawing.Size(54, 54)
        Me.ButtonBusinessMan.TabIndex = 15
        Me.ButtonBusinessMan.Tag = "category_businessman"
        Me.ButtonBusinessMan.UseVisualStyleBackColor = True
        '
        'ButtonBoxingBlue
        '
        Me.ButtonBoxingBlue.AccessibleName = "Boxing Bluw"
        Me.ButtonBoxingBlue.AutoSize = True
        Me.ButtonBoxingBlue.FlatAppearance.BorderSize = 0
        Me.ButtonBoxingBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBoxingBlue.Image = My.Resources.Resources.category_boxing_gloves_blue
        Me.ButtonBoxingBlue.Location = New System.Drawing.Point(3, 243)
        Me.ButtonBoxingBlue.Name = "ButtonBoxingBlue"
        Me.ButtonBoxingBlue.Size = New System.Drawing.Size(54, 54)
        Me.ButtonBoxingBlue.TabIndex = 20
        Me.ButtonBoxingBlue.Tag = "category_boxing_gloves_blue"
        Me.ButtonBoxingBlue.UseVisualStyleBackColor = True
        '
        'ButtonBoxingRed
        '
        Me.ButtonBoxingRed.AccessibleName = "Boxing Red"
        Me.ButtonBoxingRed.AutoSize = True
        Me.ButtonBoxingRed.FlatAppearance.BorderSize = 0
        Me.ButtonBoxingRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBoxingRed.Image = My.Resources.Resources.category_boxing_gloves_red
        Me.ButtonBoxingRed.Location = New System.Drawing.Point(63, 243)
        Me.ButtonBoxingRed.Name = "ButtonBoxingRed"
        Me.ButtonBoxingRed.Size = New System.Drawing.Size(54, 54)
        Me.ButtonBoxingRed.TabIndex = 21
        Me.ButtonBoxingRed.Tag = "category_boxing_gloves_red"
        Me.ButtonBoxingRed.UseVisualStyleBackColor = True
        '
        'ButtonWoman
        '
        Me.ButtonWoman.AccessibleName = "Woman"
        Me.ButtonWoman.AutoSize = True
        Me.ButtonWoman.FlatAppearance.BorderSize = 0
        Me.ButtonWoman.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonWoman.Image = My.Resources.Resources.category_woman
        Me.ButtonWoman.Location = New System.Drawing.Point(63, 183)
        Me.ButtonWoman.Name = "ButtonWoman"
        Me.ButtonWoman.Size = New System.Drawing.Size(54, 54)
        Me.ButtonWoman.TabIndex = 16
        Me.ButtonWoman.Tag = "category_woman"
        Me.ButtonWoman.UseVisualStyleBackColor = True
        '
        'ButtonIdea
        '
        Me.ButtonIdea.AccessibleName = "Idea"
        Me.ButtonIdea.AutoSize = True
        Me.ButtonIdea.FlatAppearance.BorderSize = 0
        Me.ButtonIdea.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonIdea.Image = My.Resources.Resources.category_idea
        Me.ButtonIdea.Location = New System.Drawing.Point(123, 243)
        Me.ButtonIdea.Name = "ButtonIdea"
        Me.ButtonIdea.Size = New System.Drawing.Size(54, 54)
        Me.ButtonIdea.TabIndex = 23
        Me.ButtonIdea.Tag = "category_idea"
        Me.ButtonIdea.UseVisualStyleBackColor = True
        '
        'ButtonOldWoman
        '
        Me.ButtonOldWoman.AccessibleName = "Old Lady"
        Me.ButtonOldWoman.AutoSize = True
        Me.ButtonOldWoman.FlatAppearance.BorderSize = 0
        Me.ButtonOldWoman.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonOldWoman.Image = My.Resources.Resources.category_old_woman
        Me.ButtonOldWoman.Location = New System.Drawing.Point(183, 183)
        Me.ButtonOldWoman.Name = "ButtonOldWoman"
        Me.ButtonOldWoman.Size = New System.Drawing.Size(54, 54)
        Me.ButtonOldWoman.TabIndex = 18
        Me.ButtonOldWoman.Tag = "category_old_woman"
        Me.ButtonOldWoman.UseVisualStyleBackColor = True
        '
        'ButtonOldMan
        '
        Me.ButtonOldMan.AccessibleName = "Old Man"
        Me.ButtonOldMan.AutoSize = True
        Me.ButtonOldMan.FlatAppearance.BorderSize = 0
        Me.ButtonOldMan.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonOldMan.Image = My.Resources.Resources.category_old_man
        Me.ButtonOldMan.Location = New System.Drawing.Point(123, 183)
        Me.ButtonOldMan.Name = "ButtonOldMan"
        Me.ButtonOldMan.Size = New System.Drawing.Size(54, 54)
        Me.ButtonOldMan.TabIndex = 17
        Me.ButtonOldMan.Tag = "category_old_man"
        Me.ButtonOldMan.UseVisualStyleBackColor = True
        '
        'ButtonChild
        '
        Me.ButtonChild.AccessibleName = "Child"
        Me.ButtonChild.AutoSize = True
        Me.ButtonChild.FlatAppearance.BorderSize = 0
        Me.ButtonChild.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonChild.Image = My.Resources.Resources.category_child
        Me.ButtonChild.Location = New System.Drawing.Point(243, 183)
        Me.ButtonChild.Name = "ButtonChild"
        Me.ButtonChild.Size = New System.Drawing.Size(54, 54)
        Me.ButtonChild.TabIndex = 19
        Me.ButtonChild.Tag = "category_child"
        Me.ButtonChild.UseVisualStyleBackColor = True
        '
        'ButtonLove
        '
        Me.ButtonLove.AccessibleName = "Love"
        Me.ButtonLove.AutoSize = True
        Me.ButtonLove.FlatAppearance.BorderSize = 0
        Me.ButtonLove.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonLove.Image = My.Resources.Resources.category_love
        Me.ButtonLove.Location = New System.Drawing.Point(183, 243)
        Me.ButtonLove.Name = "ButtonLove"
        Me.ButtonLove.Size = New System.Drawing.Size(54, 54)
        Me.ButtonLove.TabIndex = 24
        Me.ButtonLove.Tag = "category_love"
        Me.ButtonLove.UseVisualStyleBackColor = True
        '
        'ButtonClear
        '
        Me.ButtonClear.AccessibleName = "None"
        Me.ButtonClear.AutoSize = True
        Me.ButtonClear.FlatAppearance.BorderSize = 0
        Me.ButtonClear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonClear.Image = My.Resources.Resources.category_none
        Me.ButtonClear.Location = New System.Drawing.Point(243, 243)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(54, 54)
        Me.ButtonClear.TabIndex = 25
        Me.ButtonClear.Tag = ""
        Me.ButtonClear.UseVisualStyleBackColor = True
        '
        'FormCallCategory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(297, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCallCategory"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonOldWoman As System.Windows.Forms.Button
    Friend WithEvents ButtonBusinessMan As System.Windows.Forms.Button
    Friend WithEvents ButtonChild As System.Windows.Forms.Button
    Friend WithEvents ButtonOldMan As System.Windows.Forms.Button
    Friend WithEvents ButtonBoxingBlue As System.Windows.Forms.Button
    Friend WithEvents ButtonLove As System.Windows.Forms.Button
    Friend WithEvents ButtonWoman As System.Windows.Forms.Button
    Friend WithEvents ButtonIdea As System.Windows.Forms.Button
    Friend WithEvents ButtonStarGreen As System.Windows.Forms.Button
    Friend WithEvents ButtonStarBlue As System.Windows.Forms.Button
    Friend WithEvents ButtonStarGrey As System.Windows.Forms.Button
    Friend WithEvents ButtonBoxingRed As System.Windows.Forms.Button
    Friend WithEvents ButtonStarRed As System.Windows.Forms.Button
    Friend WithEvents ButtonStarYellow As System.Windows.Forms.Button
    Friend WithEvents ButtonFlagChequered As System.Windows.Forms.Button
    Friend WithEvents ButtonAgainst As System.Windows.Forms.Button
    Friend WithEvents ButtonFor As System.Windows.Forms.Button
    Friend WithEvents ButtonRequest As System.Windows.Forms.Button
    Friend WithEvents ButtonFlagGreen As System.Windows.Forms.Button
    Friend WithEvents ButtonLooser As System.Windows.Forms.Button
    Friend WithEvents ButtonWinner As System.Windows.Forms.Button
    Friend WithEvents ButtonFlagBlue As System.Windows.Forms.Button
    Friend WithEvents ButtonFlagYellow As System.Windows.Forms.Button
    Friend WithEvents ButtonFlagRed As System.Windows.Forms.Button
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
End Class
