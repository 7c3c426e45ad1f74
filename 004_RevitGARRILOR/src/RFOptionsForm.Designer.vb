<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RFOptionsForm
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
        Me.ButtonsGroupBox = New System.Windows.Forms.GroupBox()
        Me.ShowButton_ParameterTransformer = New System.Windows.Forms.CheckBox()
        Me.ShowButton_3DSections = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ParameterScheduler = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ProjectSetup = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ParameterLinker = New System.Windows.Forms.CheckBox()
        Me.ShowButton_DraftXL = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ProjectFolder = New System.Windows.Forms.CheckBox()
        Me.ShowButton_RayCastTools = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ZoomSelection = New System.Windows.Forms.CheckBox()
        Me.ShowButton_OpenCADLink = New System.Windows.Forms.CheckBox()
        Me.ShowButton_Circuiting = New System.Windows.Forms.CheckBox()
        Me.ShowButton_FreeMove = New System.Windows.Forms.CheckBox()
        Me.ShowButton_SpaceAndZoneTools = New System.Windows.Forms.CheckBox()
        Me.ShowButton_TagLightFixture = New System.Windows.Forms.CheckBox()
        Me.ShowButton_ElecFixtCktTagger = New System.Windows.Forms.CheckBox()
        Me.ShowButton_GetUpdates = New System.Windows.Forms.CheckBox()
        Me.ShowButton_Licensing = New System.Windows.Forms.CheckBox()
        Me.ToolBarNameLabel = New System.Windows.Forms.Label()
        Me.ToolBarNameBox = New System.Windows.Forms.TextBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ButtonsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonsGroupBox
        '
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ParameterTransformer)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_3DSections)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ParameterScheduler)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ProjectSetup)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ParameterLinker)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_DraftXL)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ProjectFolder)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_RayCastTools)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ZoomSelection)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_OpenCADLink)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_Circuiting)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_FreeMove)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_SpaceAndZoneTools)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_TagLightFixture)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_ElecFixtCktTagger)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_GetUpdates)
        Me.ButtonsGroupBox.Controls.Add(Me.ShowButton_Licensing)
        Me.ButtonsGroupBox.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonsGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.ButtonsGroupBox.Name = "ButtonsGroupBox"
        Me.ButtonsGroupBox.Size = New System.Drawing.Size(456, 290)
        Me.ButtonsGroupBox.TabIndex = 0
        Me.ButtonsGroupBox.TabStop = False
        Me.ButtonsGroupBox.Text = "Show these tools and buttons on the toolbar"
        '
        'ShowButton_ParameterTransformer
        '
        Me.ShowButton_ParameterTransformer.AutoSize = True
        Me.ShowButton_ParameterTransformer.Location = New System.Drawing.Point(16, 24)
        Me.ShowButton_ParameterTransformer.Name = "ShowButton_ParameterTransformer"
        Me.ShowButton_ParameterTransformer.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ParameterTransformer.TabIndex = 0
        Me.ShowButton_ParameterTransformer.Text = "Parameter Transformer"
        Me.ShowButton_ParameterTransformer.UseVisualStyleBackColor = True
        '
        'ShowButton_3DSections
        '
        Me.ShowButton_3DSections.AutoSize = True
        Me.ShowButton_3DSections.Location = New System.Drawing.Point(16, 53)
        Me.ShowButton_3DSections.Name = "ShowButton_3DSections"
        Me.ShowButton_3DSections.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_3DSections.TabIndex = 1
        Me.ShowButton_3DSections.Text = "3D Sections"
        Me.ShowButton_3DSections.UseVisualStyleBackColor = True
        '
        'ShowButton_ParameterScheduler
        '
        Me.ShowButton_ParameterScheduler.AutoSize = True
        Me.ShowButton_ParameterScheduler.Location = New System.Drawing.Point(16, 82)
        Me.ShowButton_ParameterScheduler.Name = "ShowButton_ParameterScheduler"
        Me.ShowButton_ParameterScheduler.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ParameterScheduler.TabIndex = 2
        Me.ShowButton_ParameterScheduler.Text = "Parameter Scheduler"
        Me.ShowButton_ParameterScheduler.UseVisualStyleBackColor = True
        '
        'ShowButton_ProjectSetup
        '
        Me.ShowButton_ProjectSetup.AutoSize = True
        Me.ShowButton_ProjectSetup.Location = New System.Drawing.Point(16, 111)
        Me.ShowButton_ProjectSetup.Name = "ShowButton_ProjectSetup"
        Me.ShowButton_ProjectSetup.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ProjectSetup.TabIndex = 3
        Me.ShowButton_ProjectSetup.Text = "Project Setup"
        Me.ShowButton_ProjectSetup.UseVisualStyleBackColor = True
        '
        'ShowButton_ParameterLinker
        '
        Me.ShowButton_ParameterLinker.AutoSize = True
        Me.ShowButton_ParameterLinker.Location = New System.Drawing.Point(16, 140)
        Me.ShowButton_ParameterLinker.Name = "ShowButton_ParameterLinker"
        Me.ShowButton_ParameterLinker.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ParameterLinker.TabIndex = 4
        Me.ShowButton_ParameterLinker.Text = "Parameter Linker"
        Me.ShowButton_ParameterLinker.UseVisualStyleBackColor = True
        '
        'ShowButton_DraftXL
        '
        Me.ShowButton_DraftXL.AutoSize = True
        Me.ShowButton_DraftXL.Location = New System.Drawing.Point(16, 169)
        Me.ShowButton_DraftXL.Name = "ShowButton_DraftXL"
        Me.ShowButton_DraftXL.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_DraftXL.TabIndex = 5
        Me.ShowButton_DraftXL.Text = "DraftXL"
        Me.ShowButton_DraftXL.UseVisualStyleBackColor = True
        '
        'ShowButton_ProjectFolder
        '
        Me.ShowButton_ProjectFolder.AutoSize = True
        Me.ShowButton_ProjectFolder.Location = New System.Drawing.Point(16, 198)
        Me.ShowButton_ProjectFolder.Name = "ShowButton_ProjectFolder"
        Me.ShowButton_ProjectFolder.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ProjectFolder.TabIndex = 6
        Me.ShowButton_ProjectFolder.Text = "Open Project Folder"
        Me.ShowButton_ProjectFolder.UseVisualStyleBackColor = True
        '
        'ShowButton_RayCastTools
        '
        Me.ShowButton_RayCastTools.AutoSize = True
        Me.ShowButton_RayCastTools.Location = New System.Drawing.Point(16, 227)
        Me.ShowButton_RayCastTools.Name = "ShowButton_RayCastTools"
        Me.ShowButton_RayCastTools.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_RayCastTools.TabIndex = 7
        Me.ShowButton_RayCastTools.Text = "Ray Cast Tools"
        Me.ShowButton_RayCastTools.UseVisualStyleBackColor = True
        '
        'ShowButton_ZoomSelection
        '
        Me.ShowButton_ZoomSelection.AutoSize = True
        Me.ShowButton_ZoomSelection.Location = New System.Drawing.Point(16, 256)
        Me.ShowButton_ZoomSelection.Name = "ShowButton_ZoomSelection"
        Me.ShowButton_ZoomSelection.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ZoomSelection.TabIndex = 8
        Me.ShowButton_ZoomSelection.Text = "Zoom Selection"
        Me.ShowButton_ZoomSelection.UseVisualStyleBackColor = True
        '
        'ShowButton_OpenCADLink
        '
        Me.ShowButton_OpenCADLink.AutoSize = True
        Me.ShowButton_OpenCADLink.Location = New System.Drawing.Point(236, 24)
        Me.ShowButton_OpenCADLink.Name = "ShowButton_OpenCADLink"
        Me.ShowButton_OpenCADLink.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_OpenCADLink.TabIndex = 9
        Me.ShowButton_OpenCADLink.Text = "Open CAD Link"
        Me.ShowButton_OpenCADLink.UseVisualStyleBackColor = True
        '
        'ShowButton_Circuiting
        '
        Me.ShowButton_Circuiting.AutoSize = True
        Me.ShowButton_Circuiting.Location = New System.Drawing.Point(236, 53)
        Me.ShowButton_Circuiting.Name = "ShowButton_Circuiting"
        Me.ShowButton_Circuiting.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_Circuiting.TabIndex = 10
        Me.ShowButton_Circuiting.Text = "Circuiting"
        Me.ShowButton_Circuiting.UseVisualStyleBackColor = True
        '
        'ShowButton_FreeMove
        '
        Me.ShowButton_FreeMove.AutoSize = True
        Me.ShowButton_FreeMove.Location = New System.Drawing.Point(236, 82)
        Me.ShowButton_FreeMove.Name = "ShowButton_FreeMove"
        Me.ShowButton_FreeMove.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_FreeMove.TabIndex = 11
        Me.ShowButton_FreeMove.Text = "Free Move"
        Me.ShowButton_FreeMove.UseVisualStyleBackColor = True
        '
        'ShowButton_SpaceAndZoneTools
        '
        Me.ShowButton_SpaceAndZoneTools.AutoSize = True
        Me.ShowButton_SpaceAndZoneTools.Location = New System.Drawing.Point(236, 111)
        Me.ShowButton_SpaceAndZoneTools.Name = "ShowButton_SpaceAndZoneTools"
        Me.ShowButton_SpaceAndZoneTools.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_SpaceAndZoneTools.TabIndex = 12
        Me.ShowButton_SpaceAndZoneTools.Text = "Space and Zone Tools"
        Me.ShowButton_SpaceAndZoneTools.UseVisualStyleBackColor = True
        '
        'ShowButton_TagLightFixture
        '
        Me.ShowButton_TagLightFixture.AutoSize = True
        Me.ShowButton_TagLightFixture.Location = New System.Drawing.Point(236, 140)
        Me.ShowButton_TagLightFixture.Name = "ShowButton_TagLightFixture"
        Me.ShowButton_TagLightFixture.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_TagLightFixture.TabIndex = 13
        Me.ShowButton_TagLightFixture.Text = "Tag Light Fixture"
        Me.ShowButton_TagLightFixture.UseVisualStyleBackColor = True
        '
        'ShowButton_ElecFixtCktTagger
        '
        Me.ShowButton_ElecFixtCktTagger.AutoSize = True
        Me.ShowButton_ElecFixtCktTagger.Location = New System.Drawing.Point(236, 169)
        Me.ShowButton_ElecFixtCktTagger.Name = "ShowButton_ElecFixtCktTagger"
        Me.ShowButton_ElecFixtCktTagger.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_ElecFixtCktTagger.TabIndex = 14
        Me.ShowButton_ElecFixtCktTagger.Text = "Electrical Fixture Circuit Tagger"
        Me.ShowButton_ElecFixtCktTagger.UseVisualStyleBackColor = True
        '
        'ShowButton_GetUpdates
        '
        Me.ShowButton_GetUpdates.AutoSize = True
        Me.ShowButton_GetUpdates.Location = New System.Drawing.Point(236, 198)
        Me.ShowButton_GetUpdates.Name = "ShowButton_GetUpdates"
        Me.ShowButton_GetUpdates.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_GetUpdates.TabIndex = 15
        Me.ShowButton_GetUpdates.Text = "Get Updates"
        Me.ShowButton_GetUpdates.UseVisualStyleBackColor = True
        '
        'ShowButton_Licensing
        '
        Me.ShowButton_Licensing.AutoSize = True
        Me.ShowButton_Licensing.Location = New System.Drawing.Point(236, 227)
        Me.ShowButton_Licensing.Name = "ShowButton_Licensing"
        Me.ShowButton_Licensing.Size = New System.Drawing.Size(200, 20)
        Me.ShowButton_Licensing.TabIndex = 16
        Me.ShowButton_Licensing.Text = "Licensing/Activation"
        Me.ShowButton_Licensing.UseVisualStyleBackColor = True
        '
        'ToolBarNameLabel
        '
        Me.ToolBarNameLabel.AutoSize = True
        Me.ToolBarNameLabel.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolBarNameLabel.Location = New System.Drawing.Point(12, 318)
        Me.ToolBarNameLabel.Name = "ToolBarNameLabel"
        Me.ToolBarNameLabel.Size = New System.Drawing.Size(110, 16)
        Me.ToolBarNameLabel.TabIndex = 1
        Me.ToolBarNameLabel.Text = "Toolbar tab name:"
        '
        'ToolBarNameBox
        '
        Me.ToolBarNameBox.Location = New System.Drawing.Point(130, 315)
        Me.ToolBarNameBox.Name = "ToolBarNameBox"
        Me.ToolBarNameBox.Size = New System.Drawing.Size(338, 20)
        Me.ToolBarNameBox.TabIndex = 2
        '
        'SaveButton
        '
        Me.SaveButton.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveButton.Location = New System.Drawing.Point(312, 352)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 26)
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseButton.Location = New System.Drawing.Point(393, 352)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 26)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'RFOptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(480, 392)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ToolBarNameBox)
        Me.Controls.Add(Me.ToolBarNameLabel)
        Me.Controls.Add(Me.ButtonsGroupBox)
        Me.Name = "RFOptionsForm"
        Me.Text = "Customize Toolbar"
        Me.ButtonsGroupBox.ResumeLayout(False)
        Me.ButtonsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonsGroupBox As GroupBox
    Friend WithEvents ShowButton_ParameterTransformer As CheckBox
    Friend WithEvents ShowButton_3DSections As CheckBox
    Friend WithEvents ShowButton_ParameterScheduler As CheckBox
    Friend WithEvents ShowButton_ProjectSetup As CheckBox
    Friend WithEvents ShowButton_ParameterLinker As CheckBox
    Friend WithEvents ShowButton_DraftXL As CheckBox
    Friend WithEvents ShowButton_ProjectFolder As CheckBox
    Friend WithEvents ShowButton_RayCastTools As CheckBox
    Friend WithEvents ShowButton_ZoomSelection As CheckBox
    Friend WithEvents ShowButton_OpenCADLink As CheckBox
    Friend WithEvents ShowButton_Circuiting As CheckBox
    Friend WithEvents ShowButton_FreeMove As CheckBox
    Friend WithEvents ShowButton_SpaceAndZoneTools As CheckBox
    Friend WithEvents ShowButton_TagLightFixture As CheckBox
    Friend WithEvents ShowButton_ElecFixtCktTagger As CheckBox
    Friend WithEvents ShowButton_GetUpdates As CheckBox
    Friend WithEvents ShowButton_Licensing As CheckBox
    Friend WithEvents ToolBarNameLabel As Label
    Friend WithEvents ToolBarNameBox As TextBox
    Friend WithEvents SaveButton As Button
    Friend WithEvents CloseButton As Button
End Class
