<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MKVInfo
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MKVInfo))
        Me.tvItems = New System.Windows.Forms.TreeView()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuValidate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveToText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGoToAddress = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFindElementByName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFindElementByID = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFindData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFindNext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHexEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDisplayHex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSkipClusters = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChooseFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPreferences = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.hexboxDisplay = New Be.Windows.Forms.HexBox()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        Me.pbSearch = New System.Windows.Forms.ProgressBar()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvItems
        '
        Me.tvItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvItems.Location = New System.Drawing.Point(12, 31)
        Me.tvItems.Name = "tvItems"
        Me.tvItems.Size = New System.Drawing.Size(472, 443)
        Me.tvItems.TabIndex = 2
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuSearch, Me.mnuView, Me.mnuPreferences, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(497, 28)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileOpen, Me.mnuValidate, Me.mnuSaveToText})
        Me.mnuFile.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(44, 24)
        Me.mnuFile.Text = "File"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuFileOpen.Size = New System.Drawing.Size(236, 24)
        Me.mnuFileOpen.Text = "Open"
        '
        'mnuValidate
        '
        Me.mnuValidate.Name = "mnuValidate"
        Me.mnuValidate.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuValidate.Size = New System.Drawing.Size(236, 24)
        Me.mnuValidate.Text = "Validate"
        '
        'mnuSaveToText
        '
        Me.mnuSaveToText.Enabled = False
        Me.mnuSaveToText.Name = "mnuSaveToText"
        Me.mnuSaveToText.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSaveToText.Size = New System.Drawing.Size(236, 24)
        Me.mnuSaveToText.Text = "Save to Text File"
        '
        'mnuSearch
        '
        Me.mnuSearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGoToAddress, Me.mnuFindElementByName, Me.mnuFindElementByID, Me.mnuFindData, Me.mnuFindNext})
        Me.mnuSearch.Enabled = False
        Me.mnuSearch.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuSearch.Name = "mnuSearch"
        Me.mnuSearch.Size = New System.Drawing.Size(65, 24)
        Me.mnuSearch.Text = "Search"
        '
        'mnuGoToAddress
        '
        Me.mnuGoToAddress.Name = "mnuGoToAddress"
        Me.mnuGoToAddress.Size = New System.Drawing.Size(228, 24)
        Me.mnuGoToAddress.Text = "Go To Address"
        '
        'mnuFindElementByName
        '
        Me.mnuFindElementByName.Name = "mnuFindElementByName"
        Me.mnuFindElementByName.Size = New System.Drawing.Size(228, 24)
        Me.mnuFindElementByName.Text = "Find Element By Name"
        '
        'mnuFindElementByID
        '
        Me.mnuFindElementByID.Name = "mnuFindElementByID"
        Me.mnuFindElementByID.Size = New System.Drawing.Size(228, 24)
        Me.mnuFindElementByID.Text = "Find Element By ID"
        '
        'mnuFindData
        '
        Me.mnuFindData.Name = "mnuFindData"
        Me.mnuFindData.Size = New System.Drawing.Size(228, 24)
        Me.mnuFindData.Text = "Find Data"
        '
        'mnuFindNext
        '
        Me.mnuFindNext.Enabled = False
        Me.mnuFindNext.Name = "mnuFindNext"
        Me.mnuFindNext.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.mnuFindNext.Size = New System.Drawing.Size(228, 24)
        Me.mnuFindNext.Text = "Find Next"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHexEdit, Me.mnuDisplayHex, Me.mnuSkipClusters, Me.mnuExpandAll, Me.mnuChooseFont})
        Me.mnuView.Enabled = False
        Me.mnuView.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(53, 24)
        Me.mnuView.Text = "View"
        '
        'mnuHexEdit
        '
        Me.mnuHexEdit.Name = "mnuHexEdit"
        Me.mnuHexEdit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.mnuHexEdit.Size = New System.Drawing.Size(226, 24)
        Me.mnuHexEdit.Text = "HexEdit"
        '
        'mnuDisplayHex
        '
        Me.mnuDisplayHex.Name = "mnuDisplayHex"
        Me.mnuDisplayHex.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.mnuDisplayHex.Size = New System.Drawing.Size(226, 24)
        Me.mnuDisplayHex.Text = "Display in Hex"
        '
        'mnuSkipClusters
        '
        Me.mnuSkipClusters.Name = "mnuSkipClusters"
        Me.mnuSkipClusters.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuSkipClusters.Size = New System.Drawing.Size(226, 24)
        Me.mnuSkipClusters.Text = "Skip Clusters"
        '
        'mnuExpandAll
        '
        Me.mnuExpandAll.Name = "mnuExpandAll"
        Me.mnuExpandAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mnuExpandAll.Size = New System.Drawing.Size(226, 24)
        Me.mnuExpandAll.Text = "Expand All"
        '
        'mnuChooseFont
        '
        Me.mnuChooseFont.Name = "mnuChooseFont"
        Me.mnuChooseFont.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuChooseFont.Size = New System.Drawing.Size(226, 24)
        Me.mnuChooseFont.Text = "Choose Font"
        '
        'mnuPreferences
        '
        Me.mnuPreferences.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPreferences.Name = "mnuPreferences"
        Me.mnuPreferences.Size = New System.Drawing.Size(97, 24)
        Me.mnuPreferences.Text = "Preferences"
        '
        'mnuHelp
        '
        Me.mnuHelp.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(53, 24)
        Me.mnuHelp.Text = "Help"
        '
        'ssStatus
        '
        Me.ssStatus.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ssStatus.Location = New System.Drawing.Point(0, 477)
        Me.ssStatus.Name = "ssStatus"
        Me.ssStatus.Size = New System.Drawing.Size(497, 22)
        Me.ssStatus.TabIndex = 4
        Me.ssStatus.Text = "StatusStrip1"
        '
        'hexboxDisplay
        '
        Me.hexboxDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.hexboxDisplay.ColumnInfoVisible = True
        Me.hexboxDisplay.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.hexboxDisplay.GroupSize = 0
        Me.hexboxDisplay.LineInfoVisible = True
        Me.hexboxDisplay.Location = New System.Drawing.Point(534, 52)
        Me.hexboxDisplay.Name = "hexboxDisplay"
        Me.hexboxDisplay.ShadowSelectionColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.hexboxDisplay.Size = New System.Drawing.Size(60, 400)
        Me.hexboxDisplay.StringViewVisible = True
        Me.hexboxDisplay.TabIndex = 8
        Me.hexboxDisplay.UseFixedBytesPerLine = True
        Me.hexboxDisplay.VScrollBarVisible = True
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 500
        '
        'pbSearch
        '
        Me.pbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbSearch.Location = New System.Drawing.Point(12, 477)
        Me.pbSearch.Name = "pbSearch"
        Me.pbSearch.Size = New System.Drawing.Size(472, 23)
        Me.pbSearch.TabIndex = 9
        Me.pbSearch.Visible = False
        '
        'MKVInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 499)
        Me.Controls.Add(Me.pbSearch)
        Me.Controls.Add(Me.hexboxDisplay)
        Me.Controls.Add(Me.ssStatus)
        Me.Controls.Add(Me.tvItems)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MKVInfo"
        Me.Text = "MKV Display"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvItems As System.Windows.Forms.TreeView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPreferences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents mnuValidate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHexEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hexboxDisplay As Be.Windows.Forms.HexBox
    Friend WithEvents mnuSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGoToAddress As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFindElementByName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFindElementByID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFindNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFindData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrSearch As System.Windows.Forms.Timer
    Friend WithEvents pbSearch As System.Windows.Forms.ProgressBar
    Friend WithEvents mnuSaveToText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDisplayHex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSkipClusters As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExpandAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChooseFont As System.Windows.Forms.ToolStripMenuItem

End Class
