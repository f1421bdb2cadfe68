' Parses a Matroska file into a tree view and can show the same bytes in a hex editor panel beside
' it. ReadFile walks the top-level elements through the shared BinaryReader, and ReadContainer
' recurses into each container until it has consumed that container's declared length. Every
' node's Tag holds an MKID (offset, payload length, ID length, size-field length), which the
' search, export, reformatting and hex-selection code all rely on. Byte and text searches run
' inside the hex box and map the hit back to a node with FindElementByAddress. Preferences and
' window placement persist in one registry key under the current user.
Imports System.IO
Imports System.IO.File
Imports MKVDisplay.GenCode
Imports Microsoft.Win32
Imports System.Xml
Imports System.Text

Public Class MKVInfo
    ''' <summary>
    ''' SearchForGoodLocation accepts a resync point only when this many element headers in a row
    ''' carry known IDs, each starting exactly where the previous element ends; at 3, a candidate
    ''' and the next two elements must all resolve.
    ''' </summary>
    Private Const maxAttemptsToRecover As Integer = 3

    Friend RegistryRoot As RegistryKey

    ''' <summary>
    ''' Starts at 1,000,000 and is replaced when a TimecodeScale element is parsed; Duration is
    ''' scaled by whatever value is current when it is read.
    ''' </summary>
    Private timecodeScale As Long = 1000000
    Private tab As Char = ControlChars.Tab
    ''' <summary>
    ''' Opened by ReadFile and shared with ReadContainer and SearchForGoodLocation; its stream
    ''' position is the parse cursor, so each reader leaves it just past what it consumed.
    ''' </summary>
    Private br As BinaryReader
    ''' <summary>
    ''' Set once per parse and used as the divisor for both parsing progress and search progress.
    ''' </summary>
    Private fileSize As Long
    ''' <summary>
    ''' Starts at -1 so that the first computed percentage always differs and gets logged.
    ''' </summary>
    Private lastPercentComplete As Integer = -1
    Private displayFont As Font
    ''' <summary>
    ''' Together with foundFindNextStartingNode, this lets a by-ID search resume after the node it
    ''' last selected instead of finding the same node again.
    ''' </summary>
    Private lastFindNode As TreeNode
    Private lastFindByID As String
    Private lastFindDataString As String
    Private lastFindMatchCase As Boolean
    ''' <summary>
    ''' At most one of lastFindDataBytes and lastFindDataString is set at a time, and that one
    ''' decides what Find Next repeats; both are cleared by the ID searches.
    ''' </summary>
    Private lastFindDataBytes() As Byte
    Private foundFindNextStartingNode As Boolean
    ''' <summary>
    ''' Created by OpenFileHex and disposed by CloseFileHex, which first offers to save any pending
    ''' edits.
    ''' </summary>
    Friend FileByteProvider As Be.Windows.Forms.FileByteProvider
    ''' <summary>
    ''' Captured when the hex panel is shown so CloseFileHex can shrink the form and tree back
    ''' afterwards.
    ''' </summary>
    Friend origTvWidth As Integer
    Friend origFormWidth As Integer
    ''' <summary>
    ''' Counts the nodes added while parsing and serves as pbSearch.Maximum when ChangeNumberDisplay
    ''' walks the tree.
    ''' </summary>
    Friend totalNodes As Integer

    Private Sub mainform_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim fontFamily As String
        Dim fontSize As String

        ' Must run before the two loops below, since they read mandatoryItems and MKVItems.
        BuildMKVItems()
        For Each mi In mandatoryItems
            mandatoryItemsHash.Add(mi.container, mi.mandatoryItems)
        Next
        For Each mi As MKVItem In MKVItems.Values
            NameToID.Add(mi.name, mi.ID)
        Next
        ' Junk nodes built in ReadContainer carry ID "00", so this entry lets Find Element by Name
        ' locate them.
        NameToID.Add("Junk", "00")

        lastDir = GetSetting("Preferences", "lastDir")
        skipClusters = GetBoolFromRegistry("skipClusters")
        If skipClusters Then mnuSkipClusters.Checked = True
        displayHex = GetBoolFromRegistry("displayHex")
        If displayHex Then mnuDisplayHex.Checked = True
        expandAll = GetBoolFromRegistry("expandAll")
        If expandAll Then mnuExpandAll.Checked = True
        hexEdit = GetBoolFromRegistry("HexEdit")

        fontFamily = GetSetting("Preferences", "FontFamily")
        fontSize = GetSetting("Preferences", "FontSize")
        ' The font is applied only when both parts were saved; the size string is converted with
        ' CSng.
        If fontFamily <> "" AndAlso fontSize <> "" Then
            tvItems.Font = New Font(fontFamily, CSng(fontSize))
        End If

        ' A -1 default marks a missing value, and the saved bounds are applied only when all four
        ' are present. FormClosing writes these under "Config" but they are read with
        ' "Preferences"; both reach the same key because CheckRegistryRoot keeps returning the
        ' first key it opened.
        Dim savedLeft = GetIntFromRegistry("xPos", -1)
        Dim savedTop = GetIntFromRegistry("yPos", -1)
        Dim savedWidth = GetIntFromRegistry("width", -1)
        Dim savedHeight = GetIntFromRegistry("height", -1)
        Dim maximized = GetBoolFromRegistry("Maximized")

        If savedLeft <> -1 AndAlso savedTop <> -1 AndAlso savedWidth <> -1 AndAlso savedHeight <> -1 Then
            Me.Location = New Drawing.Point(savedLeft, savedTop)
            Me.Width = savedWidth
            Me.Height = savedHeight
            If maximized Then
                Me.WindowState = FormWindowState.Maximized
            End If
        End If
        ' The hex box stays hidden until OpenFileHex sizes and places it next to the tree.
        hexboxDisplay.Visible = False
        hexboxDisplay.Anchor = AnchorStyles.None
    End Sub

    Private Sub mainform_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Toggling hex edit off here goes through CloseFileHex(True), which offers to save edits
        ' and shrinks the form back before the width below is recorded.
        If hexboxDisplay.Visible Then
            mnuHexEdit_Click(Nothing, Nothing)
        End If

        If Me.WindowState = FormWindowState.Maximized Then
            SaveSetting("Config", "Maximized", CStr(True))
        Else
            SaveSetting("Config", "Maximized", CStr(False))
            ' Negative coordinates, such as those of a minimized window, are not stored.
            If Me.Location.X >= 0 AndAlso Me.Location.Y >= 0 Then
                SaveSetting("Config", "xPos", Me.Location.X.ToString())
                SaveSetting("Config", "yPos", Me.Location.Y.ToString())
                SaveSetting("Config", "width", Me.Width.ToString())
                SaveSetting("Config", "height", Me.Height.ToString())
            End If
        End If
    End Sub

    Private Sub mnuFileOpen_Click(sender As Object, e As EventArgs) Handles mnuFileOpen.Click
        Dim fd As New OpenFileDialog()

        fd.AddExtension = True
        fd.Multiselect = False
        fd.CheckFileExists = True
        fd.Filter = "MKV Files (*.mkv)|*.mkv"
        fd.Title = "Open MKV File"
        If lastDir = "" Then
            fd.InitialDirectory = Environment.CurrentDirectory
        Else
            fd.InitialDirectory = lastDir
        End If

        If fd.ShowDialog() = DialogResult.OK Then
            lastDir = Path.GetDirectoryName(fd.FileName)
            SaveSetting("Preferences", "lastDir", lastDir)
            ' fileName must be set before ReadFile and OpenFileHex, which both read it.
            fileName = fd.FileName
            ReadFile(fd.FileName)
            ' Clearing cancel after the parse keeps an abort chosen while reading this file from
            ' stopping later parses and reformatting.
            cancel = False
            ' With False, this only swaps the provider to the new file when the hex panel is
            ' already showing.
            OpenFileHex(False)
            EnableMenuItems(True)
        End If
    End Sub

    Private Sub mnuSaveToText_Click(sender As Object, e As EventArgs) Handles mnuSaveToText.Click
        Dim fd As New OpenFileDialog()

        fd.AddExtension = True
        fd.Multiselect = False
        ' An open dialog is used to pick the target, so CheckFileExists is off to let a new name
        ' be typed; SaveToXML and SaveToText ask before overwriting.
        fd.CheckFileExists = False
        fd.Filter = "Text file (*.txt)|*.txt|XML file (*.xml)|*.xml|All files (*.*)|*.*"
        fd.Title = "Save to file"
        If lastDir = "" Then
            fd.InitialDirectory = Environment.CurrentDirectory
        Else
            fd.InitialDirectory = lastDir
        End If

        If fd.ShowDialog() = DialogResult.OK Then
            lastDir = Path.GetDirectoryName(fd.FileName)
            SaveSetting("Preferences", "lastDir", lastDir)
            ' The comparison is case-sensitive, so a name ending in ".XML" is written as text.
            If Path.GetExtension(fd.FileName) = ".xml" Then
                SaveToXML(fd.FileName)
            Else
                SaveToText(fd.FileName)
            End If

        End If

    End Sub

    Private Sub mnuPreferences_Click(sender As System.Object, e As System.EventArgs) Handles mnuPreferences.Click
        Dim p As New Preferences()

        p.cbHexEdit.Checked = hexEdit
        p.cbDisplayHex.Checked = displayHex
        p.cbExpandAll.Checked = expandAll
        p.cbSkipClusters.Checked = skipClusters
        p.lblCurrentFont.Font = tvItems.Font

        If p.ShowDialog() = DialogResult.OK Then
            SaveSetting("Preferences", "HexEdit", CStr(p.cbHexEdit.Checked))
            SaveSetting("Preferences", "displayHex", CStr(p.cbDisplayHex.Checked))
            SaveSetting("Preferences", "skipClusters", CStr(p.cbSkipClusters.Checked))
            SaveSetting("Preferences", "expandAll", CStr(p.cbExpandAll.Checked))
            mnuHexEdit.Checked = p.cbHexEdit.Checked
            hexEdit = p.cbHexEdit.Checked
            ' Enabling hex edit opens the panel at once for a loaded file; disabling it leaves an
            ' open panel alone.
            If hexEdit AndAlso fileName <> "" Then OpenFileHex(True)
            mnuDisplayHex.Checked = p.cbDisplayHex.Checked
            displayHex = p.cbDisplayHex.Checked
            mnuSkipClusters.Checked = p.cbSkipClusters.Checked
            skipClusters = p.cbSkipClusters.Checked
            mnuExpandAll.Checked = p.cbExpandAll.Checked
            expandAll = p.cbExpandAll.Checked

            tvItems.Font = p.newFont
            SaveSetting("Preferences", "FontFamily", tvItems.Font.FontFamily.Name)
            SaveSetting("Preferences", "FontSize", CStr(tvItems.Font.Size))
        End If
    End Sub

    Private Sub mnuGoToAddress_Click(sender As Object, e As EventArgs) Handles mnuGoToAddress.Click
        Dim gta As New GoToAddress()

        gta.type = "address"
        If gta.ShowDialog() = DialogResult.OK Then
            If mnuHexEdit.Checked Then
                ' Selects four bytes from the address in the hex view; the tree lookup below runs
                ' either way.
                hexboxDisplay.Select(gta.addr, 4)
            End If
            If Not FindElementByAddress(tvItems.Nodes, gta.addr) Then
                LogError("Could not find an Element containing address " & gta.addr)
            End If
        End If
        gta.Dispose()
    End Sub

    Private Sub mnuFindElementByName_Click(sender As Object, e As EventArgs) Handles mnuFindElementByName.Click
        Dim gta As New GoToAddress()

        gta.Text = "Enter Element Name"
        gta.lblType.Text = "Enter Name"
        gta.type = "element name"
        gta.tbAddress.CharacterCasing = CharacterCasing.Normal
        If gta.ShowDialog() = DialogResult.OK Then
            ' Resets the find state so the search starts from the top and Find Next later has the
            ' right mode.
            lastFindNode = Nothing
            mnuFindNext.Enabled = True
            ' True before the first search so that any node can match; after a hit it goes False,
            ' so Find Next skips nodes until it passes lastFindNode.
            foundFindNextStartingNode = True
            lastFindDataBytes = Nothing
            lastFindDataString = Nothing
            lastFindByID = CStr(NameToID.Item(gta.tbAddress.Text))
            ' An empty ID is treated as an unknown element name.
            If lastFindByID = "" Then
                LogError(gta.tbAddress.Text & " is not a valid element name.")
                gta.Dispose()
                Exit Sub
            End If
            If Not FindElementByID(tvItems.Nodes, lastFindByID) Then
                LogError("No element with name " & gta.tbAddress.Text & " found.")
            Else
                foundFindNextStartingNode = False
            End If
        End If
        gta.Dispose()
    End Sub

    Private Sub mnuFindElementByID_Click(sender As Object, e As EventArgs) Handles mnuFindElementByID.Click
        Dim gta As New GoToAddress()

        gta.Text = "Enter Element ID"
        gta.lblType.Text = "Enter ID"
        gta.type = "element ID"
        If gta.ShowDialog() = DialogResult.OK Then
            lastFindNode = Nothing
            mnuFindNext.Enabled = True
            lastFindDataBytes = Nothing
            lastFindDataString = Nothing
            foundFindNextStartingNode = True
            ' The typed text is compared as it stands with each node's MKID.ID string.
            lastFindByID = gta.tbAddress.Text
            If Not FindElementByID(tvItems.Nodes, lastFindByID) Then
                LogError("No element with ID " & gta.tbAddress.Text & " found.")
            Else
                foundFindNextStartingNode = False
            End If
        End If
        gta.Dispose()
    End Sub

    Private Sub mnuFindData_Click(sender As Object, e As EventArgs) Handles mnuFindData.Click
        Dim sfd As New SearchForData()
        Dim ret As Long

        ' The search runs inside the hex box, so hex edit mode is turned on first when it is off.
        If Not mnuHexEdit.Checked Then mnuHexEdit_Click(Nothing, Nothing)
        If sfd.ShowDialog() = DialogResult.OK Then
            ' tmrSearch polls the hex box's find position to move pbSearch while the search
            ' blocks; clicking pbSearch aborts it.
            tmrSearch.Start()
            pbSearch.Value = 0
            pbSearch.Visible = True
            ssStatus.Visible = False
            lastFindByID = Nothing
            If sfd.rbHex.Checked Then
                lastFindDataString = Nothing
                lastFindDataBytes = sfd.byteArray
                ' FindBytes returns -1 when nothing is found, -2 when the search was aborted, or
                ' else the byte offset of the hit.
                ret = FindBytes(lastFindDataBytes)
                If ret = -1 Then
                    Dim sb As New StringBuilder

                    For Each b In sfd.byteArray
                        ' "X" does not pad, so a byte 0x0A appears as "A".
                        sb.Append(b.ToString("X") & " ")
                    Next
                    LogError("Hex data: " & sb.ToString() & " was not found.")
                ElseIf ret = -2 Then
                    LogError("Search was cancelled.")
                End If
            ElseIf sfd.cbUnicode.Checked Then
                lastFindDataString = Nothing
                ' Encoding.Unicode is little-endian UTF-16, so "AB" is searched as the four bytes
                ' 41 00 42 00.
                lastFindDataBytes = Encoding.Unicode.GetBytes(sfd.tbString.Text)
                ret = FindBytes(lastFindDataBytes)
                If ret = -1 Then
                    LogError("Unicode String " & sfd.tbString.Text & " was not found.")
                ElseIf ret = -2 Then
                    LogError("Search was cancelled.")
                End If
            Else
                lastFindDataBytes = Nothing
                lastFindDataString = sfd.tbString.Text
                lastFindMatchCase = sfd.cbMatchCase.Checked
                ret = FindString(lastFindDataString)
                If ret = -1 Then
                    LogError("String " & sfd.tbString.Text & " was not found.")
                ElseIf ret = -2 Then
                    LogError("Search was cancelled.")
                End If
            End If
            pbSearch.Visible = False
            ssStatus.Visible = True
            tmrSearch.Stop()
            mnuFindNext.Enabled = True
        End If
        sfd.Dispose()
    End Sub

    Private Sub mnuFindNext_Click(sender As Object, e As EventArgs) Handles mnuFindNext.Click
        ' Bytes take precedence over text, and text over an element ID.
        If Not lastFindDataBytes Is Nothing Then
            If FindBytes(lastFindDataBytes) = -1 Then LogError("End of file.")
        ElseIf lastFindDataString <> "" Then
            If FindString(lastFindDataString) = -1 Then LogError("End of file.")
        Else
            If lastFindByID <> "" Then
                ' A pass that reaches the end leaves foundFindNextStartingNode True, so the next
                ' Find Next matches from the top again.
                If Not FindElementByID(tvItems.Nodes, lastFindByID) Then
                    LogError("End of file.")
                Else
                    foundFindNextStartingNode = False
                End If
            End If
        End If
    End Sub

    Private Sub mnuValidate_Click(sender As Object, e As EventArgs) Handles mnuValidate.Click
        ' Validation needs a parsed tree, so nothing is opened when the tree is empty.
        If tvItems.Nodes.Count = 0 Then
            MsgBox("Nothing to validate, please open a file.")
            Exit Sub
        End If

        Dim validationForm As New Validation()

        validationForm.ShowDialog()
    End Sub

    Private Sub mnuHexEdit_Click(sender As Object, e As EventArgs) Handles mnuHexEdit.Click
        If fileName = "" Then
            MsgBox("Please open a file first.")
            Exit Sub
        End If

        If mnuHexEdit.Checked Then
            mnuHexEdit.Checked = False
            CloseFileHex(True)
        Else
            mnuHexEdit.Checked = True
            OpenFileHex(True)
        End If
    End Sub

    Private Sub mnuSkipClusters_Click(sender As Object, e As EventArgs) Handles mnuSkipClusters.Click
        If mnuSkipClusters.Checked Then
            mnuSkipClusters.Checked = False
            skipClusters = False
            ' Cluster nodes were never built while skipping, so showing them again needs a full
            ' re-read of the file.
            If fileName <> "" AndAlso MsgBox("Re-read file to add clusters?", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                ReadFile(fileName)
            End If
        Else
            mnuSkipClusters.Checked = True
            skipClusters = True
            ' Only Cluster nodes directly under a top-level node whose text starts with "Segment"
            ' are removed.
            For Each tn As TreeNode In tvItems.Nodes
                If tn.Text.StartsWith("Segment") Then
                    ' The nodes are collected first and removed afterwards, so the collection is
                    ' not changed while it is being enumerated.
                    Dim clusterNodes = GetClusterNodes(tn.Nodes)
                    For Each clusterTN In clusterNodes
                        tn.Nodes.Remove(clusterTN)
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub mnuDisplayHex_Click(sender As Object, e As EventArgs) Handles mnuDisplayHex.Click
        If mnuDisplayHex.Checked Then
            mnuDisplayHex.Checked = False
            displayHex = False
        Else
            mnuDisplayHex.Checked = True
            displayHex = True
        End If

        ' ChangeNumberDisplay adds one to pbSearch.Value per node it rewrites.
        pbSearch.Maximum = totalNodes
        ssStatus.Visible = False
        pbSearch.Visible = True
        pbSearch.Value = 0
        ' BeginUpdate holds back repainting while every node's text is rewritten, and EndUpdate
        ' shows the result once.
        tvItems.BeginUpdate()
        ChangeNumberDisplay(tvItems.Nodes)
        pbSearch.Visible = False
        ssStatus.Visible = True
        ssStatus.Text = ""
        tvItems.EndUpdate()
    End Sub

    Private Sub mnuChooseFont_Click(sender As Object, e As EventArgs) Handles mnuChooseFont.Click
        Dim fd As New FontDialog()

        fd.FontMustExist = True
        fd.Font = tvItems.Font
        If fd.ShowDialog = DialogResult.OK Then
            tvItems.Font = fd.Font
            SaveSetting("Preferences", "FontFamily", fd.Font.FontFamily.Name)
            SaveSetting("Preferences", "FontSize", CStr(fd.Font.Size))
        End If
    End Sub

    Private Sub mnuExpandAll_Click(sender As Object, e As EventArgs) Handles mnuExpandAll.Click
        If mnuExpandAll.Checked Then
            mnuExpandAll.Checked = False
            expandAll = False
            tvItems.CollapseAll()
        Else
            mnuExpandAll.Checked = True
            expandAll = True
            ExpandAllExceptCuesClusters(tvItems.Nodes)
        End If
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs) Handles mnuHelp.Click
        Help.ShowHelp(Me, "mkvdisplay.chm")
    End Sub

    Private Sub tvItems_KeyUp(sender As Object, e As KeyEventArgs) Handles tvItems.KeyUp
        If e.Control Then
            ' Ctrl with plus or minus changes the tree font by one point; this size is not saved
            ' to the registry.
            If e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Oemplus Then
                tvItems.Font = New Font(tvItems.Font.FontFamily, tvItems.Font.Size + 1)
            ElseIf e.KeyCode = Keys.Subtract OrElse e.KeyCode = Keys.OemMinus Then
                tvItems.Font = New Font(tvItems.Font.FontFamily, tvItems.Font.Size - 1)
            End If
        End If

    End Sub

    Private Sub tvItems_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvItems.NodeMouseClick
        If e.Node Is Nothing Then Exit Sub
        ' The view scrolls to the element's first header byte, and the selection covers header
        ' plus payload; for offset 100, IDLen 4, dsLen 8 and len 1000, it selects 1012 bytes from
        ' 100.
        Dim offset As Long = GetOffsetFromTN(e.Node)
        Dim elemInfo As MKID = CType(e.Node.Tag, MKID)

        hexboxDisplay.ScrollByteIntoView(offset)
        hexboxDisplay.Select(elemInfo.offset, elemInfo.len + elemInfo.IDLen + elemInfo.dsLen)
    End Sub

    Private Sub tmrSearch_Tick(sender As Object, e As EventArgs) Handles tmrSearch.Tick
        Dim percent As Integer

        ' The percentage is the hex box's current find position over the file size; 50,000,000 of
        ' 200,000,000 bytes gives 25.
        percent = CInt(100 * hexboxDisplay.CurrentFindingPosition / fileSize)
        pbSearch.Value = percent
    End Sub

    Private Sub pbSearch_Click(sender As Object, e As EventArgs) Handles pbSearch.Click
        hexboxDisplay.AbortFind()
    End Sub

    ''' <summary>
    ''' With the panel already showing, only the provider is swapped for the current file, after
    ''' CloseFileHex has offered to save the old one's edits and closed it. Otherwise
    ''' openPanel decides whether to show it. Showing it widens the form by the hex box's required
    ''' width plus 5 and records the original widths that CloseFileHex restores.
    ''' </summary>
    Private Sub OpenFileHex(openPanel As Boolean)
        If hexboxDisplay.Visible = True Then
            ' Offers to save edits and disposes the old provider without shrinking the panel,
            ' which stays open for the new file.
            CloseFileHex(False)
            FileByteProvider = New Be.Windows.Forms.FileByteProvider(fileName)
            hexboxDisplay.ByteProvider = FileByteProvider
            Exit Sub
        End If
        If openPanel = False Then Exit Sub

        FileByteProvider = New Be.Windows.Forms.FileByteProvider(fileName)
        hexboxDisplay.ByteProvider = FileByteProvider
        hexboxDisplay.Visible = True
        origTvWidth = tvItems.Width
        origFormWidth = Me.Width
        tvItems.Anchor = AnchorStyles.Left
        ' The extra 5 pixels leave room for the 2-pixel gap set below next to the tree.
        Me.Width = Me.Width + hexboxDisplay.RequiredWidth + 5
        hexboxDisplay.Width = hexboxDisplay.RequiredWidth
        hexboxDisplay.Left = tvItems.Right + 2
        hexboxDisplay.Anchor = AnchorStyles.None
        hexboxDisplay.Top = tvItems.Top
        hexboxDisplay.Height = tvItems.Height
    End Sub

    Private Sub SaveToXML(fn As String)
        Dim xw As XmlWriter
        Dim xws As New XmlWriterSettings()

        ' Nothing is written when the user declines to overwrite an existing file.
        If (Exists(fn) AndAlso (MsgBox(fn & " already exists, overwrite?", MsgBoxStyle.YesNo) = MsgBoxResult.No)) Then
            Exit Sub
        End If

        Try
            xws.Indent = True
            xws.IndentChars = CStr(tab)
            xws.NewLineChars = vbNewLine
            xws.NewLineOnAttributes = True
            xw = XmlWriter.Create(fn, xws)
            xw.WriteStartDocument()
            xw.WriteComment("This file created by MKVIno for Windows")
            'Create the root element
            xw.WriteStartElement(XmlConvert.EncodeName(Path.GetFileNameWithoutExtension(fileName)))
            ' Each top-level node and its subtree become nested XML elements under the root.
            For Each tn As TreeNode In tvItems.Nodes
                PrintNodeToXML(xw, tn)
            Next
            xw.WriteEndElement()
            xw.WriteEndDocument()
            xw.Close()
        Catch ex As Exception
            LogError("Failed creating XML file. " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The element name is the node text before its first space, and the text after "= " becomes
    ''' the Value attribute, cut at the first "(". "Duration @ 100 size(11) = 5" gives Value "5".
    ''' Offset and Length are written in decimal whatever the display mode, and Length is the
    ''' payload only, without the header bytes that the node's size includes.
    ''' </summary>
    Private Sub PrintNodeToXML(xw As XmlWriter, tn As TreeNode)
        Dim end1, end2 As Integer
        Dim value As String
        Dim elemInfo As MKID = CType(tn.Tag, MKID)

        end1 = tn.Text.IndexOf(" ")
        ' A node text with no space has no name to use, so its whole subtree is skipped.
        If end1 = -1 Then
            LogError("Invalid node string: " & tn.Text)
            Exit Sub
        End If
        xw.WriteStartElement(tn.Text.Substring(0, end1))
        xw.WriteAttributeString("ID", elemInfo.ID)
        xw.WriteAttributeString("Offset", CStr(elemInfo.offset))
        xw.WriteAttributeString("Length", CStr(elemInfo.len))
        end1 = tn.Text.IndexOf("=")
        If end1 <> -1 Then
            ' The +2 skips the "=" and the following space that ReadContainer puts before each
            ' value.
            value = tn.Text.Substring(end1 + 2)
            end2 = value.IndexOf("(")
            ' This also drops a trailing "(name)" from SeekID values, and anything after a "("
            ' inside other values.
            If end2 <> -1 Then
                value = value.Substring(0, end2).Trim()
            End If
            xw.WriteAttributeString("Value", value)
        End If

        For Each nt As TreeNode In tn.Nodes
            PrintNodeToXML(xw, nt)
        Next
        xw.WriteEndElement()
    End Sub

    Private Sub SaveToText(fn As String)
        If (Exists(fn) AndAlso (MsgBox(fn & " already exists, overwrite?", MsgBoxStyle.YesNo) = MsgBoxResult.No)) Then
            Exit Sub
        End If

        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(fn)
        Catch ex As Exception
            LogError("Could not open " & fn & " ." & ex.Message)
            Exit Sub
        End Try
        For Each tn As TreeNode In tvItems.Nodes
            ' Top-level lines get one tab, and each deeper level adds another.
            PrintNodeToText(sw, tab, tn)
        Next
        sw.Close()
    End Sub

    Private Sub PrintNodeToText(sw As StreamWriter, tabs As String, tn As TreeNode)
        sw.WriteLine(tabs & tn.Text)
        If tn.Nodes.Count > 0 Then
            ' Only this call's copy of tabs grows, so siblings all share the same indent.
            tabs &= tab
            For Each tn2 As TreeNode In tn.Nodes
                PrintNodeToText(sw, tabs, tn2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks only at direct children whose text starts with "Cluster"; it does not search deeper.
    ''' </summary>
    Private Function GetClusterNodes(tnc As TreeNodeCollection) As List(Of TreeNode)
        GetClusterNodes = New List(Of TreeNode)

        For Each tn As TreeNode In tnc
            If tn IsNot Nothing AndAlso tn.Text.StartsWith("Cluster") Then
                GetClusterNodes.Add(tn)
            End If
        Next
    End Function

    ''' <summary>
    ''' Rebuilds each node's text from its name and MKID in the current number format, keeping any
    ''' " = value" part as it was read, and advances pbSearch once per node. mnuDisplayHex sets
    ''' pbSearch.Maximum to totalNodes for this.
    ''' </summary>
    Private Sub ChangeNumberDisplay(tnc As TreeNodeCollection)
        Dim s As String
        Dim pos As Integer

        For Each tn As TreeNode In tnc
            ' Returns without touching the remaining nodes when a cancel is pending.
            If cancel Then Exit Sub
            pos = tn.Text.IndexOf(" ")
            If pos = -1 Then
                LogError(tn.Text & " is not a valid node name.")
            Else
                s = tn.Text.Substring(0, pos)
                Dim elemInfo As MKID = CType(tn.Tag, MKID)
                ' The value after " = " is kept exactly as it was read; only the name, offset and
                ' size part is rebuilt.
                pos = tn.Text.IndexOf(" = ")
                tn.Text = GetTNText(s, elemInfo) & If(pos = -1, "", tn.Text.Substring(pos))
                pbSearch.Value += 1
                ' Lets the progress bar repaint while a large tree is reformatted.
                Application.DoEvents()
            End If
            If tn.Nodes.Count > 0 Then ChangeNumberDisplay(tn.Nodes)
        Next

    End Sub

    Private Function FindString(s As String) As Long
        Dim fo As New Be.Windows.Forms.FindOptions()
        Dim pos As Long

        Application.DoEvents()
        fo.Type = Be.Windows.Forms.FindType.Text
        ' Match case comes from the last SearchForData dialog, which also applies to Find Next.
        fo.MatchCase = lastFindMatchCase
        fo.Text = s
        pos = hexboxDisplay.Find(fo)
        ' -1 means not found and -2 means aborted; any other value is a file offset that is mapped
        ' to a node.
        If pos <> -1 AndAlso pos <> -2 Then
            If Not FindElementByAddress(tvItems.Nodes, pos) Then
                LogError("Could not find an Element containing address " & pos)
            End If
        End If
        Return pos
    End Function

    Private Function FindBytes(bytes() As Byte) As Long
        Dim fo As New Be.Windows.Forms.FindOptions()
        Dim pos As Long

        Application.DoEvents()
        fo.Type = Be.Windows.Forms.FindType.Hex
        fo.Hex = bytes
        pos = hexboxDisplay.Find(fo)
        If pos <> -1 AndAlso pos <> -2 Then
            If Not FindElementByAddress(tvItems.Nodes, pos) Then
                LogError("Could not find an Element containing address " & pos)
            End If
        End If
        Return pos
    End Function

    Private Sub CloseFileHex(closePanel As Boolean)
        ' When no provider was ever created, nothing happens here, including the panel layout.
        If Not FileByteProvider Is Nothing Then
            If FileByteProvider.HasChanges() Then
                If MsgBox(FileByteProvider.FileName & " has changed.  Save changes?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then FileByteProvider.ApplyChanges()
            End If
            FileByteProvider.Dispose()
            ' With False, only the provider is closed and the form keeps its widened layout for a
            ' following OpenFileHex.
            If closePanel Then
                tvItems.Anchor = AnchorStyles.Left
                Me.Width = origFormWidth
                tvItems.Width = origTvWidth
                hexboxDisplay.Visible = False
                hexboxDisplay.Anchor = AnchorStyles.None
                tvItems.Anchor = AnchorStyles.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the offset of the element's first ID byte, not the start of its payload.
    ''' </summary>
    Friend Function GetOffsetFromTN(tn As TreeNode) As Long
        Dim elemInfo As MKID = CType(tn.Tag, MKID)

        Return elemInfo.offset
    End Function

    Private Sub ExpandAllExceptCuesClusters(parentTN As TreeNodeCollection)
        For Each tn As TreeNode In parentTN
            ' Contains matches anywhere in the text, so any node whose text includes "Cluster" or
            ' "Cues" stays collapsed and its subtree is not visited; children are expanded before
            ' their parent.
            If Not tn.Text.Contains("Cluster") AndAlso Not tn.Text.Contains("Cues") Then
                If tn.Nodes.Count > 0 Then
                    ExpandAllExceptCuesClusters(tn.Nodes)
                End If
                tn.Expand()
            End If
        Next
    End Sub

    Private Sub ReadFile(fn As String)
        Try
            ' The file is opened read-only while other handles may still read and write it.
            br = New BinaryReader(Open(fn, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        Catch ex As Exception
            LogError("Could not open " & fn & ", " & ex.Message)
            Exit Sub
        End Try

        Me.Text = "MKVInfo - " & fn

        ' Each parse starts over with an empty tree, a zero node count and a new SeekTargets list.
        tvItems.Nodes.Clear()
        totalNodes = 0
        SeekTargets = New ArrayList()
        fileSize = br.BaseStream.Length
        ' Reads one top-level element per pass; containers are consumed by ReadContainer, which
        ' stops at the end of their declared length.
        While br.BaseStream.Position < fileSize
            If cancel Then
                br.Close()
                Exit Sub
            End If

            Dim elemInfo As MKID = GetID(br)
            Dim itemInfo As MKVItem = MKVItems.Item(elemInfo.ID)
            Dim tn As TreeNode

            ' For a Segment at offset 40 with a 4-byte ID and an 8-byte size field, segmentOffset
            ' becomes 52, the first byte of its payload.
            If itemInfo.name = "Segment" Then
                'needed for (possibly incorrect) CRC32 calculation of files with bogus junk between clusters
                segmentOffset = elemInfo.offset + elemInfo.IDLen + elemInfo.dsLen
            End If
            If Not itemInfo.container Then
                tn = New TreeNode(GetTNText(itemInfo.name, elemInfo))
                tn.Tag = elemInfo
                tvItems.Nodes.Add(tn)
            Else
                tn = New TreeNode(GetTNText(itemInfo.name, elemInfo))
                ' ReadContainer runs before the Tag is set and the node is added, so the node is
                ' filled out before it is attached to the tree.
                ReadContainer(tn, elemInfo.len)
                tn.Tag = elemInfo
                tvItems.Nodes.Add(tn)
            End If
            totalNodes += 1
        End While
        br.Close()
        ' With the hex edit preference on, the old provider is closed and the panel opened for
        ' this file, and the menu check is kept in step.
        If hexEdit Then
            CloseFileHex(False)
            OpenFileHex(True)
            If Not mnuHexEdit.Checked Then
                mnuHexEdit.Checked = True
            End If
        End If
        LogStatus("Done parsing ...")
        If expandAll Then ExpandAllExceptCuesClusters(tvItems.Nodes)
    End Sub

    Private Sub EnableMenuItems(b As Boolean)
        mnuSearch.Enabled = b
        mnuView.Enabled = b
        mnuSaveToText.Enabled = b
    End Sub

    ''' <summary>
    ''' Reads child elements until the stream reaches the container's end (the position on entry
    ''' plus len), adding one node per element to parentTN and recursing into nested containers.
    ''' Unknown IDs are logged, and when SearchForGoodLocation finds a resync point, the skipped
    ''' bytes become a Junk node.
    ''' </summary>
    Private Sub ReadContainer(ByRef parentTN As TreeNode, len As Long)
        Dim endPos As Long = br.BaseStream.Position + len
        Dim lastLevel As Integer

        While br.BaseStream.Position < endPos
            If cancel Then Exit Sub

            ' Progress is logged only when the whole percentage changes; 30,000,000 of 120,000,000
            ' bytes gives 25.
            Dim pctComplete As Integer = CInt(br.BaseStream.Position * 100 / fileSize)
            Dim tn As TreeNode
            If pctComplete <> lastPercentComplete Then
                LogStatus("Parsing " & pctComplete & "%")
                Application.DoEvents()
                lastPercentComplete = pctComplete
            End If

            ' The start of this element's header is kept as the point the recovery scan starts
            ' from.
            Dim lastLocation = br.BaseStream.Position
            Dim elemInfo As MKID = GetID(br)
            Dim itemInfo As MKVItem = MKVItems.Item(elemInfo.ID)
            ' An empty name marks an ID that has no entry in MKVItems.
            If itemInfo.name = "" Then
                If displayHex Then
                    LogErrorAbortIgnore("No record for ID " & elemInfo.ID & " at " & Hex(elemInfo.offset))
                Else
                    LogErrorAbortIgnore("No record for ID " & elemInfo.ID & " at " & elemInfo.offset)
                End If
                ' The error dialog can set cancel, which stops the parse here.
                If cancel Then Exit Sub
                Dim newPos = SearchForGoodLocation(lastLocation, 1)
                If newPos <> -1 Then
                    br.BaseStream.Position = newPos
                    itemInfo.name = "Junk"
                    ' The Junk node spans from the unknown header up to the resync point, with ID
                    ' "00" and zero header lengths, so its size is just the skipped byte count.
                    elemInfo = New MKID("00", lastLocation, newPos - lastLocation, 0, 0)
                    tn = New TreeNode(GetTNText(itemInfo.name, elemInfo))
                    tn.Tag = elemInfo
                    parentTN.Nodes.Add(tn)
                    totalNodes += 1
                    cancel = False
                End If
            ElseIf skipClusters AndAlso itemInfo.name = "Cluster" Then
                ' The payload is skipped and no node is made or counted.
                br.BaseStream.Seek(elemInfo.len, SeekOrigin.Current)
            Else

                ' Level-1 elements other than Cluster are recorded with their offsets in
                ' SeekTargets.
                If itemInfo.level = 1 AndAlso itemInfo.name <> "Cluster" Then
                    SeekTargets.Add(New Level1Element(itemInfo.name, elemInfo.offset))
                End If
                If itemInfo.container Then
                    tn = New TreeNode(GetTNText(itemInfo.name, elemInfo))
                    ReadContainer(tn, elemInfo.len)
                    tn.Tag = elemInfo
                    parentTN.Nodes.Add(tn)
                    totalNodes += 1
                Else
                    tn = New TreeNode(GetTNText(itemInfo.name, elemInfo))

                    ' An element whose level is -1 takes the level of the previous non-container
                    ' element read in this call.
                    If itemInfo.level = -1 Then
                        itemInfo.level = lastLevel
                    End If
                    lastLevel = itemInfo.level
                    ' The read and display functions are chosen by the item's type; when either
                    ' one is missing, the payload is skipped unread.
                    Dim rf = GetReadFunction(itemInfo.type)
                    Dim df = GetDisplayFunction(itemInfo.type)
                    If rf Is Nothing OrElse df Is Nothing Then
                        If itemInfo.type <> "m" Then
                            'Generic function for skipping master elements don't exist
                            LogError("No read or display function for type " & itemInfo.type)
                        End If
                        br.BaseStream.Seek(elemInfo.len, SeekOrigin.Current)
                    Else
                        Select Case itemInfo.name
                            Case "TimecodeScale"
                                ' Stored so that a Duration read later is scaled by it.
                                timecodeScale = CLng(rf(br, elemInfo.len))
                                tn.Text &= " = " & df(timecodeScale)
                            Case "Timecode"
                                ' The raw value is divided by 1000, so 12500 is displayed as 12.5.
                                lastClusterTimecode = CDec(rf(br, elemInfo.len) / 1000)
                                tn.Text &= " = " & lastClusterTimecode
                            Case "Duration"
                                Dim d As Double

                                d = CDbl(rf(br, elemInfo.len))
                                ' With the default scale, a raw 5000 becomes 5000 × 1 / 1000 = 5.
                                d *= timecodeScale / 1000000
                                d /= 1000
                                tn.Text &= " = " & d
                            Case "SeekID"
                                Dim bytes As Byte() = CType(rf(br, elemInfo.len), Byte())
                                Dim hexbytes As String = ""
                                Dim s As String = ""

                                ' The bytes are joined as unpadded hex to form the MKVItems key,
                                ' so {0x1A, 0x05} becomes "1A5".
                                For Each b As Byte In bytes
                                    hexbytes &= b.ToString("X")
                                Next
                                ' itemInfo is replaced by the entry for the ID being referred to,
                                ' so that its name can be shown in parentheses.
                                itemInfo = MKVItems(hexbytes)
                                For Each b As Byte In bytes
                                    s &= "0X" & b.ToString("X") & " "
                                Next
                                tn.Text &= " = " & s & " (" & itemInfo.name & ")"
                            Case "Block"
                                tn.Text &= " = " & DisplayBlock(CType(rf(br, elemInfo.len), Byte()))
                            Case "SimpleBlock"
                                tn.Text &= " = " & DisplaySimpleBlock(CType(rf(br, elemInfo.len), Byte()))
                            Case Else
                                tn.Text &= " = " & df(rf(br, elemInfo.len))
                        End Select
                    End If
                    tn.Tag = elemInfo
                    parentTN.Nodes.Add(tn)
                    totalNodes += 1
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Recovers from an unknown ID by scanning forward one byte at a time for a header with a known
    ''' ID, then checking that the headers which follow it also resolve, up to maxAttemptsToRecover
    ''' in a row. It returns the header offset of the first element in that chain, or -1 when the
    ''' scan runs off the end or a later header is unknown.
    ''' </summary>
    Private Function SearchForGoodLocation(saveLocation As Long, attempt As Integer) As Long
        Dim mid As MKID
        Dim ret As Long

        Do
            Try
                While True
                    ' The scan starts one byte past the given position, so the failed header
                    ' itself is never retried.
                    saveLocation += 1
                    br.BaseStream.Seek(saveLocation, SeekOrigin.Begin)
                    mid = GetID(br)
                    Dim mki As MKVItem = MKVItems.Item(mid.ID)
                    If mki.name = "" Then
                        ' Only the first attempt keeps scanning past unknown IDs; a deeper attempt
                        ' fails as soon as the expected header is unknown.
                        If attempt = 1 Then
                            Continue While
                        Else
                            Return -1
                        End If
                    End If
                    Exit While
                End While
            Catch ex As Exception
                Return -1
            End Try
            If attempt = maxAttemptsToRecover Then Return saveLocation
            ' Moves back over the ID and size bytes to the start of the header just parsed.
            saveLocation = br.BaseStream.Position - mid.IDLen - mid.dsLen
            ' Seeking len - 1 leaves the stream one byte short of the element's end, and the next
            ' attempt's increment lands exactly on the following header. For a header at 1007 with
            ' a 1-byte ID, a 1-byte size and len 20, this seeks to 1028, and the next attempt
            ' reads at 1029.
            br.BaseStream.Seek(mid.len - 1, SeekOrigin.Current)
            ret = SearchForGoodLocation(br.BaseStream.Position, attempt + 1)
            If ret = -2 Then Return saveLocation
        Loop While ret = -1
        Return saveLocation
    End Function

    Private Function FindElementByAddress(tnNodes As TreeNodeCollection, addr As Long) As Boolean
        Dim mid As MKID

        For Each tn As TreeNode In tnNodes
            mid = CType(tn.Tag, MKID)
            ' Any node whose header bytes, [offset, offset + IDLen + dsLen), contain the address
            ' matches, whether it is a container or a leaf.
            If addr >= mid.offset AndAlso addr < mid.offset + mid.IDLen + mid.dsLen Then
                tn.EnsureVisible()
                tvItems.SelectedNode = tn
                Return True
            End If
            ' Addresses in a container's payload are looked for among its children; a leaf matches
            ' its payload directly. A leaf at 200 with IDLen 2, dsLen 1 and len 10 covers 200 to
            ' 212.
            If tn.Nodes.Count > 0 Then
                If FindElementByAddress(tn.Nodes, addr) Then Return True
            Else
                If addr > mid.offset AndAlso addr < mid.offset + mid.len + mid.IDLen + mid.dsLen Then
                    tn.EnsureVisible()
                    tvItems.SelectedNode = tn
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Function FindElementByID(tnNodes As TreeNodeCollection, ID As String) As Boolean
        Dim mid As MKID

        For Each tn As TreeNode In tnNodes
            ' Passing the previous hit turns matching on without matching it again; its own
            ' children are not visited.
            If tn Is lastFindNode Then
                foundFindNextStartingNode = True
                Continue For
            End If
            mid = CType(tn.Tag, MKID)
            ' Nodes are visited in tree order, parents before children, and the first match after
            ' the starting point is selected.
            If foundFindNextStartingNode AndAlso mid.ID = ID Then
                lastFindNode = tn
                tvItems.SelectedNode = tn
                Return True
            End If
            If tn.Nodes.Count > 0 Then
                If FindElementByID(tn.Nodes, ID) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The size shown includes the header bytes. For offset 5, IDLen 2, dsLen 1 and len 1, this
    ''' gives "name @ 5 size(4)", or "name @ 0X5 size(0X4)" in hex mode.
    ''' </summary>
    Private Function GetTNText(name As String, elemInfo As MKID) As String
        If displayHex Then
            Return name & " @ " & "0X" & Hex(elemInfo.offset) & " size(0X" & Hex(elemInfo.len + elemInfo.dsLen + elemInfo.IDLen) & ")"
        End If
        Return name & " @ " & elemInfo.offset.ToString() & " size(" & (elemInfo.len + elemInfo.dsLen + elemInfo.IDLen).ToString() & ")"
    End Function

    ''' <summary>
    ''' The first call opens, or creates, the named subkey under the current user's software path
    ''' and caches it; every later call returns that cached key and ignores keyname and needWrite.
    ''' </summary>
    Friend Function CheckRegistryRoot(keyname As String, Optional needWrite As Boolean = True) As RegistryKey
        Dim reg As RegistryKey

        If RegistryRoot Is Nothing Then
            reg = Registry.CurrentUser
            Dim myKey As RegistryKey = reg.OpenSubKey("Software\Example Labs\MKVInfo\" + keyname, needWrite)
            If myKey Is Nothing Then
                myKey = reg.CreateSubKey("Software\Example Labs\MKVInfo\" + keyname)
            End If
            RegistryRoot = myKey
            Return myKey
        Else
            Return RegistryRoot
        End If
    End Function

    Friend Function GetSetting(keyname As String, valuename As String) As String
        Dim rk As RegistryKey = CheckRegistryRoot(keyname)

        If rk Is Nothing Then
            Return ""
        Else
            ' A value that is missing reads as an empty string.
            Return CStr(rk.GetValue(valuename, ""))
        End If
    End Function

    Friend Sub SaveSetting(keyname As String, valuename As String, value As String)
        Dim rk As RegistryKey = CheckRegistryRoot(keyname)

        If Not rk Is Nothing Then
            ' Every setting is stored as a string and converted back by the Get helpers.
            rk.SetValue(valuename, value)
        End If
    End Sub

    Private Function GetBoolFromRegistry(key As String, Optional def As Boolean = False) As Boolean
        Dim settingStr = GetSetting("Preferences", key)
        Dim settingB As Boolean

        ' Boolean.TryParse ignores case, so "true" and "TRUE" both work; an empty value gives
        ' False whatever def is, and only unparsable text returns def.
        If Not settingStr = "" AndAlso Not Boolean.TryParse(settingStr, settingB) Then
            LogError("Invalid value for " & key & ": " & settingStr)
            Return def
        End If
        Return settingB
    End Function

    Private Function GetIntFromRegistry(key As String, Optional def As Integer = 0) As Integer
        Dim settingStr = GetSetting("Preferences", key)

        If settingStr = "" Then
            Return def
        End If
        If Not IsNumeric(settingStr) Then
            LogError("Invalid value for " & key & ": " & settingStr)
            Return def
        End If
        ' IsNumeric accepts decimals, and CInt rounds them, so "12.6" becomes 13.
        Return CInt(settingStr)
    End Function

End Class
