Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports System.Collections.Generic
Imports System.Globalization

Public Class Validation
    ''' <summary>
    ''' The two version limits are passed to genericValidateVersion. The two max values are upper
    ''' bounds for the EBMLMaxIDLength and EBMLMaxSize values read from the header.
    ''' </summary>
    Const supportedDocTypeReadVersion = 2
    Const supportedDocTypeVersion = 2
    Const maxEBMLMaxIDLength = 4
    Const maxEBMLMaxSize = 8

    'Assign delegate function to strings
    Dim CheckNodeFunctions As New Dictionary(Of String, CheckNodeFunction)
    ''' <summary>
    ''' Every validator gets the tree node whose element name matched its dictionary key, and works
    ''' only from that node's text, its Tag and its children.
    ''' </summary>
    Friend Delegate Sub CheckNodeFunction(ByVal tn As System.Windows.Forms.TreeNode)

    ''' <summary>
    ''' Opened for each run by the Start handler and closed when the run ends or is cancelled;
    ''' ValidateSeekPoint uses it to read the file length and the ID at a seek target.
    ''' </summary>
    Private br As BinaryReader
    ''' <summary>
    ''' Stays True until CheckNode sees its first node, so only the very first node of a run is
    ''' required to be EBML.
    ''' </summary>
    Private firstNode As Boolean = True
    ''' <summary>
    ''' Sum of the sizes parsed by TallyVoids, reported with numVoids in the closing Info line.
    ''' </summary>
    Private totalVoids As Long
    Private numVoids As Integer
    ''' <summary>
    ''' Holds the Integer returned by genericValidateVersion, which is -1 when the value couldn't be
    ''' read, and Nothing when no such node was seen during this run.
    ''' </summary>
    Private docTypeVersion As Object
    Private docTypeReadVersion As Object
    ''' <summary>
    ''' Each of these flags is set only by ValidateSeekPoint, when a SeekID names that level-one
    ''' element; after the walk, CheckSeekReference warns for every flag still False.
    ''' </summary>
    Private SegmentInfoReferenced As Boolean
    Private TrackInfoReferenced As Boolean
    Private CuesReferenced As Boolean
    Private TagsReferenced As Boolean
    Private ChaptersReferenced As Boolean
    Private AttachmentsReferenced As Boolean
    Private SecondaryReferenced As Boolean
    ''' <summary>
    ''' Presence flags set while walking: CheckNode sets the first two by element name, and
    ''' ValidateCluster sets foundCluster.
    ''' </summary>
    Private foundSegInfo As Boolean
    Private foundSeekHead As Boolean
    Private foundCluster As Boolean
    ''' <summary>
    ''' Zero means no container of that kind has been seen yet. The first container's address is
    ''' stored, and any later one gives a warning. A failed GetAddress stores -1, which still counts
    ''' as seen.
    ''' </summary>
    Private attachmentsOffset As Long
    Private chaptersOffset As Long
    Private cuesOffset As Long
    Private seekHeadOffset As Long
    Private segmentInfoOffset As Long
    Private tagsOffset As Long
    Private trackInfoOffset As Long
    Private Structure CheckNodeStruct
        Public ID As String
        Public fnc As CheckNodeFunction
    End Structure
    Private videoCodecs As String() = {"V_MS/VFW/FOURCC", "V_UNCOMPRESSED", "V_MPEG4/ISO/*", "V_MPEG*", "V_REAL/*", "V_QUICKTIME", "V_THEORA", "V_PRORES"}
    Private audioCodecs As String() = {"A_MPEG/*", "A_PCM/*", "A_MPC", "A_AC3*", "A_ALAC", "A_DTS*", "A_VORBIS", "A_FLAC", "A_REAL/*", "A_MS/ACM", "A_AAC*", "A_QUICKTIME*", "A_TTA1", "A_WAVPACK4"}
    Private subtitleCodecs As String() = {"S_TEXT/*", "S_IMAGE/BMP", "S_VOBSUB", "S_KATE"}
    ''' <summary>
    ''' TrackNumber values in the order their TrackEntry nodes were visited. ValidateBlock and
    ''' ValidateCueTrackPositions look up boxed Integers here, so a lookup only succeeds for a track
    ''' visited earlier in the walk.
    ''' </summary>
    Private tracks As New ArrayList

    Private Enum MsgType
        Info
        Warning
        ErrorMsg
    End Enum

    ''' <summary>
    ''' The dispatch table must exist before the first run. It is filled once here, because
    ''' Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Private Sub Validation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateCheckNodeFunctions()
        btnStartValidation_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The button toggles between Start and Cancel. The run is synchronous, and the DoEvents calls
    ''' let a click on Cancel reach the Else branch, which sets the shared cancel flag that the walk
    ''' checks.
    ''' </summary>
    Private Sub btnStartValidation_Click(sender As System.Object, e As System.EventArgs) Handles btnStartValidation.Click
        'Read through the mkvdisplay tree and check for
        'valid hierarchy and content
        'The check functions will need to be recursive (one function) calls itself
        'Save the results in a listbox so user can scroll

        If btnStartValidation.Text = "Start" Then
            Try
                ' FileShare.ReadWrite lets the file open even while another handle has it open for
                ' writing; on failure the run stops before any state is reset.
                br = New BinaryReader(File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Catch ex As Exception
                LogError("Could not open " & fileName & ", " & ex.Message)
                Exit Sub
            End Try

            btnStartValidation.Text = "Cancel"
            ' Each run starts from a clean state, so a second Start finds what the first one found.
            firstNode = True
            totalVoids = 0
            numVoids = 0
            docTypeVersion = Nothing
            docTypeReadVersion = Nothing
            SegmentInfoReferenced = False
            TrackInfoReferenced = False
            CuesReferenced = False
            TagsReferenced = False
            ChaptersReferenced = False
            AttachmentsReferenced = False
            SecondaryReferenced = False
            foundSegInfo = False
            foundSeekHead = False
            foundCluster = False
            attachmentsOffset = 0
            chaptersOffset = 0
            cuesOffset = 0
            seekHeadOffset = 0
            segmentInfoOffset = 0
            tagsOffset = 0
            trackInfoOffset = 0
            tracks.Clear()
            ' Lets the form repaint and process a Cancel click before the walk begins.
            Application.DoEvents()

            If skipClusters Then
                LogStatus("Skip Clusters has been selected, Clusters will not be validated.")
            End If
            LogStatus("Validation starting ...")
            For Each n As TreeNode In MKVInfo.tvItems.Nodes
                ' Checked between root nodes. CheckNode also checks it on entry, so a cancel
                ' during a deep subtree unwinds quickly; the flag is cleared here so the next run
                ' isn't cancelled at once.
                If cancel Then
                    'Cancel button clicked
                    cancel = False
                    br.Close()
                    Exit Sub
                End If
                ' A pre-order walk of each root, so validators see elements in the order the tree
                ' lists them.
                CheckNode(n)
            Next

            ' Each call warns when no Seek named that element, whether or not the element itself
            ' is in the file.
            CheckSeekReference(SegmentInfoReferenced, "Segment Info")
            CheckSeekReference(TrackInfoReferenced, "Track Info")
            CheckSeekReference(CuesReferenced, "Cues")
            CheckSeekReference(TagsReferenced, "Tags")
            CheckSeekReference(ChaptersReferenced, "Chapters")
            CheckSeekReference(AttachmentsReferenced, "Attachments")
            CheckSeekReference(SecondaryReferenced, "Secondary SeekHead")

            ' The versions are compared only when both hold nonzero values; for example, a read
            ' version of 3 with a version of 2 logs an error.
            If Not docTypeReadVersion = 0 AndAlso Not docTypeVersion = 0 AndAlso docTypeReadVersion > docTypeVersion Then
                LogViolation("DocTypeReadVersion (" & docTypeReadVersion & ") is greater than DocTypeVersion (" & docTypeVersion & ")", MsgType.ErrorMsg)
            End If

            If foundSegInfo = False Then
                LogViolation("No Segment Info element found", MsgType.ErrorMsg)
            End If

            If foundSeekHead = False Then
                LogViolation("No SeekHead found", MsgType.ErrorMsg)
            End If

            ' A cuesOffset of 0 means ValidateCues never ran for this file.
            If foundCluster = True AndAlso cuesOffset = 0 Then
                LogViolation("The segment has Clusters but no Cues section (bad for seeking", MsgType.Warning)
            End If

            If foundCluster = True AndAlso trackInfoOffset = 0 Then
                LogViolation("The segment has Clusters but no TrackInfo section", MsgType.Warning)
            End If

            If cuesOffset <> 0 AndAlso segmentInfoOffset = 0 Then
                LogViolation("A Cues (index) is defined but no SegmentInfo was found", MsgType.Warning)
            End If

            ' Reported on every completed run, even when no voids were found (0 voids for 0
            ' bytes).
            LogViolation("There were " & numVoids & " voids for " & totalVoids & " bytes.", MsgType.Info)
            LogStatus("Validation complete.")
            btnStartValidation.Text = "Start"
            br.Close()
        Else
            btnStartValidation.Text = "Start"
            cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Uses an open dialog with CheckFileExists off so that a new file name can be typed;
    ''' StreamWriter creates the file or overwrites an existing one.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        Dim fd As New OpenFileDialog
        Dim sw As StreamWriter

        fd.AddExtension = True
        fd.Multiselect = False
        fd.CheckFileExists = False
        fd.Filter = "Validation Log File (*.txt)|*.txt"
        fd.Title = "Create Validation Log File"

        ' An empty lastDir falls back to the process's current directory.
        If lastDir = "" Then
            fd.InitialDirectory = Environment.CurrentDirectory
        Else
            fd.InitialDirectory = lastDir
        End If

        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                sw = New StreamWriter(fd.FileName)
            Catch ex As Exception
                LogError("Could not open " & fd.FileName)
                Exit Sub
            End Try

            ' Writes one line per listbox entry, in display order, so the saved log matches what
            ' the user sees.
            For Each s As String In Me.lbValidStatus.Items
                sw.WriteLine(s)
            Next

            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' The keys must match the names that ElementNameFromNode returns. Block and SimpleBlock share
    ''' one validator, and any element without a key is only checked for mandatory children and
    ''' recursed into.
    ''' </summary>
    Private Sub CreateCheckNodeFunctions()
        CheckNodeFunctions.Add("EBMLMaxIDLength", AddressOf ValidateEBMLMaxIDLength)
        CheckNodeFunctions.Add("EBMLMaxSize", AddressOf ValidateEBMLMaxSize)
        CheckNodeFunctions.Add("Seek", AddressOf ValidateSeekPoint)
        CheckNodeFunctions.Add("DocType", AddressOf ValidateDocType)
        CheckNodeFunctions.Add("DocTypeVersion", AddressOf ValidateVersion)
        CheckNodeFunctions.Add("DocTypeReadVersion", AddressOf ValidateReadVersion)
        CheckNodeFunctions.Add("Video", AddressOf ValidateVideo)
        CheckNodeFunctions.Add("Block", AddressOf ValidateBlock)
        CheckNodeFunctions.Add("SimpleBlock", AddressOf ValidateBlock)
        CheckNodeFunctions.Add("TrackEntry", AddressOf ValidateTrack)
        CheckNodeFunctions.Add("Attachments", AddressOf ValidateAttachments)
        CheckNodeFunctions.Add("Chapters", AddressOf ValidateChapters)
        CheckNodeFunctions.Add("Cues", AddressOf ValidateCues)
        CheckNodeFunctions.Add("SeekHead", AddressOf ValidateSeekHead)
        CheckNodeFunctions.Add("SegmentInfo", AddressOf ValidateSegmentInfo)
        CheckNodeFunctions.Add("Tags", AddressOf ValidateTags)
        CheckNodeFunctions.Add("TrackInfo", AddressOf ValidateTrackInfo)
        CheckNodeFunctions.Add("CueTrackPositions", AddressOf ValidateCueTrackPositions)
        CheckNodeFunctions.Add("Cluster", AddressOf ValidateCluster)
        CheckNodeFunctions.Add("Void", AddressOf TallyVoids)
    End Sub

    ''' <summary>
    ''' The l argument is only used as the label in the warning text.
    ''' </summary>
    Private Sub CheckSeekReference(ByVal b As Boolean, ByVal l As String)
        If b = False Then
            LogViolation(l & " was not referenced in the Primary Seek", MsgType.Warning)
        End If
    End Sub

    ''' <summary>
    ''' The name is the text before the first space; for example, "EBMLMaxIDLength (size(4)) = 0x04"
    ''' gives "EBMLMaxIDLength". When there is no space, an error is logged and "" is returned.
    ''' </summary>
    Private Function ElementNameFromNode(ByVal tName As String) As String
        'Parse name like EBMLMaxIDLength (size(4)) = 0x04
        'Find space, name is before space
        Dim i As Integer
        i = tName.IndexOf(" ")
        If i = -1 Then
            LogError("Invalid node: " & tName & ", it will be ignored.")
            Return ""
        Else
            Return tName.Substring(0, i)
        End If
    End Function

    ''' <summary>
    ''' The steps run in a fixed order: the presence flags are set, the first node is checked, the
    ''' name is mapped to an ID, the validator runs, the mandatory children are checked, and then
    ''' each child is checked. Because of this order, a master element's validator runs before any
    ''' of its children are checked.
    ''' </summary>
    Private Sub CheckNode(ByVal tn As TreeNode)
        Dim childItems As String()
        Dim childItemsFound As New ArrayList
        Dim elName As String
        Dim chName As String
        Dim nodID As String
        Dim mki As GenCode.MKVItem

        If cancel Then
            Exit Sub
        End If

        'Calls a function to check the values within
        'if its a node, check the required items in that node
        'call checknode for each sub element

        If tn.Text.IndexOf(" ") = -1 Then
            ' A node without a space has no name that can be parsed, so its whole subtree is
            ' skipped.
            LogError("Invalid node in tree: " & tn.Text & ", it will be ignored.")
            Exit Sub
        End If
        elName = ElementNameFromNode(tn.Text)
        If elName = "SegmentInfo" Then
            foundSegInfo = True
        End If
        If elName = "SeekHead" Then
            foundSeekHead = True
        End If
        ' The first node of a run is checked here, and the check happens only once.
        If firstNode Then
            'First node encountered should be a EBML node
            firstNode = False
            If elName <> "EBML" Then
                LogViolation("First node is not an EBML", MsgType.ErrorMsg)
            End If
        End If
        ' An empty ID means the name isn't known; the node and its subtree are skipped, and no
        ' validator runs for them.
        nodID = NameToID.Item(elName)
        If nodID = "" Then
            'If the ID is invalid it can't be checked
            LogViolation("Invalid node name: " & elName, MsgType.ErrorMsg)
            Exit Sub
        End If

        If CheckNodeFunctions.ContainsKey(elName) Then
            'Call the element validation function
            CheckNodeFunctions.Item(elName).Invoke(tn)
        End If

        ' The container flag of the element's MKVItem decides whether its children are checked and
        ' recursed into; a leaf element stops here.
        mki = MKVItems(nodID)
        If mki.container Then
            'If this is a Master item, check it for the presence of mandatory subitems
            childItems = CType(mandatoryItemsHash(elName), String())
            If Not childItems Is Nothing Then
                'There are mandatory items, find out if they are present
                'first mk a list of the items in the master item
                For Each ch As TreeNode In tn.Nodes
                    ' A child whose text has no space is logged and not counted, so a mandatory
                    ' child with malformed text is also reported as missing.
                    If ch.Text.IndexOf(" ") = -1 Then
                        LogError("Invalid node in tree: " & ch.Text & ", it will be ignored.")
                    Else
                        chName = ElementNameFromNode(ch.Text)
                        ' Only whether a name is present matters, so repeated children are stored
                        ' once and repeats aren't reported.
                        If Not childItemsFound.Contains(chName) Then
                            childItemsFound.Add(chName)
                        End If
                    End If
                Next
                'Then find out if each mandatory item is there
                For Each mand As String In childItems
                    ' Each missing mandatory child adds its own line to the listbox.
                    If Not childItemsFound.Contains(mand) Then
                        'The mandatory sub item wasn't in the tree
                        Me.lbValidStatus.Items.Add(elName & " doesn't have mandatory subitem " & mand)
                        Application.DoEvents()
                    End If
                Next
            End If
            'check subnodes of master node
            For Each b As TreeNode In tn.Nodes
                ' Recursion goes through every child, in tree order, whether or not a mandatory
                ' list exists.
                CheckNode(b)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The child nodes are identified by the MKID in their Tag: 53AB is the SeekID and 53AC is the
    ''' SeekPosition. If either appears more than once, the last one parsed wins, and the pair is
    ''' checked against the file only after all children have been read.
    ''' </summary>
    Private Sub ValidateSeekPoint(ByVal tn As TreeNode)
        'Within a seekpoint are two items Seek ID and Seek Position as indicated by the format of display of 'Seek' nodes
        'Find out which item is valid in the seekpoint
        'That item will tell you what element is being referred to 
        'If its a lev 1 element that element is marked as being present
        'Also, if the seekpoint points to a location past the end of the file that is an error

        Dim sid As String = ""
        Dim elemInfo As MKID
        Dim pLoc As Long

        For Each ch As TreeNode In tn.Nodes
            'ch is either a SeekPosition or a SeekID
            elemInfo = ch.Tag
            Select Case elemInfo.ID
                Case "53AB"
                    'Seek ID
                    Dim j As Integer
                    j = ch.Text.IndexOf("=")
                    If j = -1 Then
                        LogViolation(ch.Text & " not valid for a SeekID", MsgType.ErrorMsg)
                        Continue For
                    End If
                    ' For example, text ending "= 0X1549A966 (size(4))" becomes
                    ' "1549A966(size(4))" after 0X and the spaces are removed, and is then cut at
                    ' "(" to "1549A966".
                    sid = ch.Text.Substring(j + 2).Replace("0X", "").Replace(" ", "")
                    j = sid.IndexOf("(")
                    If j = -1 Then
                        LogViolation(sid & " not valid for SeekID", MsgType.ErrorMsg)
                        Continue For
                    End If
                    sid = sid.Substring(0, j)
                    'Determine if this ID is a Lev 1 Element then set a flag indicating that
                    Select Case sid
                        Case "1549A966"
                            'Segment Info
                            SegmentInfoReferenced = True
                        Case "1654AE6B"
                            'Track Info
                            TrackInfoReferenced = True
                        Case "1C53BB6B"
                            'Cues
                            CuesReferenced = True
                        Case "1254C367"
                            'Tags
                            TagsReferenced = True
                        Case "1043A770"
                            'Chapters
                            ChaptersReferenced = True
                        Case "1941A469"
                            'Attachments
                            AttachmentsReferenced = True
                        Case "114D9B74"
                            'SeekHead
                            SecondaryReferenced = True
                        Case "1F43B675"
                            'Cluster
                        Case Else
                            'Its not a Level 1 Element
                            LogViolation("Seek points to a " & sid & " which is not a level one element.", MsgType.Warning)
                    End Select
                Case "53AC"
                    'Seek Position
                    'the string in sid should be the element ID, the seekposition will tell where in the file the subsequent elementID should occur
                    Dim j As Integer
                    Dim pLocText As String
                    j = ch.Text.IndexOf("=")
                    If j = -1 Then
                        LogViolation(ch.Text & " not valid for SeekPosition", MsgType.ErrorMsg)
                        Continue For
                    End If
                    ' A value written in hex ("= 0X...") is read from 4 characters past "=",
                    ' otherwise only "= " is skipped.
                    If ch.Text.Substring(j + 2).StartsWith("0X") Then
                        pLocText = ch.Text.Substring(j + 4)
                        ' For example, text ending "= 0X00E4" parses as hex 00E4, so pLoc is 228;
                        ' a decimal "= 228" gives the same value through the Else branch.
                        If Not Long.TryParse(pLocText, NumberStyles.HexNumber, Nothing, pLoc) Then
                            LogViolation(ch.Text & " has an invalid position", MsgType.ErrorMsg)
                            Continue For
                        End If
                    Else
                        pLocText = ch.Text.Substring(j + 2)
                        If Not Long.TryParse(pLocText, pLoc) Then
                            LogViolation(ch.Text & " has an invalid position", MsgType.ErrorMsg)
                            Continue For
                        End If
                    End If
                    ' The SeekPosition is relative to segmentOffset, so the sum is compared with
                    ' the file length; a target exactly at the length passes this check.
                    If pLoc + segmentOffset > br.BaseStream.Length Then
                        LogViolation("Seek for " & sid & " points past the end of the file.", MsgType.ErrorMsg)
                    End If
                Case Else
                    'Error
                    LogError("Invalid Element in Seek: " & elemInfo.ID)
            End Select
        Next

        ' A position of 0 is treated the same as a missing SeekPosition, so a seek to offset 0 of
        ' the segment is reported here.
        If sid = "" OrElse pLoc = 0 Then
            LogViolation("Seek at  doesn't have a SeekID and a Seekposition", MsgType.ErrorMsg)
        Else
            ' This moves the shared reader to the target before reading the ID. The check is a
            ' plain string comparison, so the ID text from GetID must be in the same form as sid.
            br.BaseStream.Position = pLoc + segmentOffset
            elemInfo = GetID(br)
            If elemInfo.ID <> sid Then
                LogViolation("Seek at  points to " & pLoc & "  which should have a " _
                        & sid & " but actually has a " & elemInfo.ID, MsgType.ErrorMsg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The children are read in tree order, and TrackNumber is added to tracks before the codec is
    ''' judged, so a track with a bad codec still counts as valid for blocks and cues. The codec
    ''' check uses the TrackType seen so far, so if CodecID comes before TrackType, trackType is
    ''' still 0 and the Case Else branch runs.
    ''' </summary>
    Private Sub ValidateTrack(ByVal tn As TreeNode)
        'Check the values in a track
        'Once the track is validated store the track # in tracks ArrayList

        Dim elName As String
        Dim trackNumber As Integer
        Dim trackType As Integer
        Dim codec As String
        Dim codecValid As Boolean

        For Each n As TreeNode In tn.Nodes
            elName = ElementNameFromNode(n.Text)
            Select Case elName
                Case "TrackNumber"
                    trackNumber = GetInteger(n.Text)
                    tracks.Add(trackNumber)
                Case "TrackType"
                    trackType = GetInteger(n.Text)
                Case "CodecID"
                    codec = GetString(n.Text)
                    ' Any lowercase letter logs an error. Matching then goes on with the original
                    ' text, so a lowercase codec won't match the uppercase lists either.
                    If codec <> codec.ToUpper Then
                        LogViolation("CodecID " & codec & " should be uppercase.", MsgType.ErrorMsg)
                    End If
                    Select Case trackType
                        Case 1
                            'Video
                            For Each s As String In videoCodecs
                                ' AndAlso binds tighter than OrElse, so the test is (wildcard
                                ' entry and containing its prefix) or an exact match. For example,
                                ' "A_AAC*" accepts "A_AAC/MPEG4/LC".
                                If s.Contains("*") AndAlso codec.Contains(s.Substring(0, s.Length - 1)) OrElse s = codec Then
                                    codecValid = True
                                    Exit For
                                End If
                            Next
                        Case 2 'Audio
                            For Each s As String In audioCodecs
                                If s.Contains("*") AndAlso codec.Contains(s.Substring(0, s.Length - 1)) OrElse s = codec Then
                                    codecValid = True
                                    Exit For
                                End If
                            Next
                        ' Track types 3, 16 and 32 accept any codec, while type 18 accepts only
                        ' B_VOBBTN.
                        Case 3 'Complex
                            codecValid = True
                        Case 16 'Logo
                            codecValid = True
                        Case 17 'Subtitle
                            For Each s As String In subtitleCodecs
                                If s.Contains("*") AndAlso codec.Contains(s.Substring(0, s.Length - 1)) OrElse s = codec Then
                                    codecValid = True
                                    Exit For
                                End If
                            Next
                        Case 18 'Buttons
                            If codec = "B_VOBBTN" Then
                                codecValid = True
                            End If
                        Case 32 'Control
                            codecValid = True
                        Case Else
                            LogViolation("Invalid value for track type for track " & trackNumber & ": " & trackType, MsgType.ErrorMsg)
                    End Select
                    ' codecValid starts False on each call and is set only by a match, so an
                    ' unknown track type also gives this warning; a track with no CodecID child
                    ' isn't checked at all.
                    If codecValid = False Then
                        LogViolation("Track " & trackNumber & " has a codec " & codec & " which doesn't appear valid", MsgType.Warning)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' A size written in hex is read from "size(0X" onward (7 characters), otherwise from "size(" (5
    ''' characters). For example, "size(0X1F)" adds 31. A missing ')' is logged, but the void is
    ''' still counted with 0 bytes.
    ''' </summary>
    Private Sub TallyVoids(ByVal tn As TreeNode)
        Dim loc As Integer
        ' The first "size(" in the text is the one used, which in the node format is the size
        ' written just after the element name.
        loc = tn.Text.IndexOf("size(")
        If loc = -1 Then
            LogError(tn.Text & " is an invalid Void node")
            Exit Sub
        End If
        Dim remainder As String
        Dim voidSize As Long
        If tn.Text.Substring(loc + 5).StartsWith("0X") Then
            remainder = tn.Text.Substring(loc + 7)
            loc = remainder.IndexOf(")")
            If loc = -1 Then
                LogError(tn.Text & " is an invalid Void node")
            Else
                remainder = remainder.Substring(0, loc)
                If Not Long.TryParse(remainder, NumberStyles.HexNumber, Nothing, voidSize) Then
                    LogViolation(tn.Text & " has an invalid value for size.", MsgType.ErrorMsg)
                    Exit Sub
                End If
            End If
        Else
            remainder = tn.Text.Substring(loc + 5)
            loc = remainder.IndexOf(")")
            If loc = -1 Then
                LogError(tn.Text & " is an invalid Void node")
            Else
                remainder = remainder.Substring(0, loc)
                If Not Long.TryParse(remainder, voidSize) Then
                    LogViolation(tn.Text & " has an invalid value for size.", MsgType.ErrorMsg)
                    Exit Sub
                End If
            End If
        End If
        ' A void is counted here whenever the parse didn't Exit Sub, so a bad hex or decimal size
        ' leaves both totals unchanged.
        numVoids += 1
        totalVoids += voidSize
    End Sub

    ''' <summary>
    ''' The text after the first " = " is trimmed and must equal "matroska" exactly, case included.
    ''' </summary>
    Private Sub ValidateDocType(ByVal tn As TreeNode)
        'doctype will have a value of matroska
        Dim loc As Integer
        loc = tn.Text.IndexOf(" = ")
        If loc = -1 Then
            LogError(tn.Text & " is invalid node for DocType")
            Exit Sub
        End If
        Dim v As String = tn.Text.Substring(loc + 3)
        If v.Trim <> "matroska" Then
            LogViolation("Invalid DocType of " & v.Trim, MsgType.ErrorMsg)
        End If
    End Sub

    ''' <summary>
    ''' The returned value is kept for the version comparison after the walk; -1 is stored when the
    ''' node couldn't be read.
    ''' </summary>
    Private Sub ValidateVersion(ByVal tn As TreeNode)
        docTypeVersion = genericValidateVersion(tn, "DocTypeVersion", supportedDocTypeVersion)
    End Sub

    Private Sub ValidateReadVersion(ByVal tn As TreeNode)
        docTypeReadVersion = genericValidateVersion(tn, "DocTypeReadVersion", supportedDocTypeReadVersion)
    End Sub

    ''' <summary>
    ''' GetInteger returns -1 on failure, which is below the limit, so an unreadable value isn't
    ''' reported by this check.
    ''' </summary>
    Private Sub ValidateEBMLMaxIDLength(ByVal tn As TreeNode)
        Dim i As Integer
        i = GetInteger(tn.Text)
        If i > maxEBMLMaxIDLength Then
            LogViolation("EBMLMaxIDLength of " & i & " is greater than " & maxEBMLMaxIDLength & " (max allowed)", MsgType.ErrorMsg)
        End If
    End Sub

    Private Sub ValidateEBMLMaxSize(ByVal tn As TreeNode)
        Dim i As Integer
        i = GetInteger(tn.Text)
        If i > maxEBMLMaxSize Then
            LogViolation("EBMLMaxSize of " & i & " is greater than " & maxEBMLMaxSize & " (max allowed)", MsgType.ErrorMsg)
        End If
    End Sub

    ''' <summary>
    ''' The function returns -1 both when " = " is missing, which is the IndexOf result, and when
    ''' GetInteger fails. For example, "DocTypeVersion (size(1)) = 0X4" gives 4, which is above the
    ''' limit of 2 and so is logged.
    ''' </summary>
    Private Function genericValidateVersion(ByVal tn As TreeNode, ByVal label As String, ByVal v As Integer) As Integer
        Dim i As Integer
        i = tn.Text.IndexOf(" = ")
        If i = -1 Then
            LogError(tn.Text & " is invalid node for " & label)
        Else
            i = GetInteger(tn.Text)
            If i = -1 Then
                LogViolation(tn.Text & " has an invalid value for " & label & ".", MsgType.ErrorMsg)
            ElseIf i > v Then
                LogViolation(i & " is greater than the supported version for " & label & ".", MsgType.ErrorMsg)
            End If
        End If
        Return i
    End Function

    ''' <summary>
    ''' Only CueTrack children are checked against tracks, so every TrackEntry must have been
    ''' visited before the Cues in tree order for a valid track to be found.
    ''' </summary>
    Private Sub ValidateCueTrackPositions(ByVal tn As TreeNode)
        Dim elName As String = ""
        Dim elValue As Integer
        For Each ch As TreeNode In tn.Nodes
            GetNameAndValue(ch.Text, elName, elValue)
            If elName = "CueTrack" Then
                If Not tracks.Contains(elValue) Then
                    LogViolation("CueTrack references track " & elValue & ", which isn't a valid track.", MsgType.ErrorMsg)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The block's value text must contain "track number " (13 characters), followed by the number
    ''' and a comma. For example, "track number 1, block duration ..." gives "1". IsNumeric guards
    ''' the CInt conversion.
    ''' </summary>
    Private Sub ValidateBlock(ByVal tn As TreeNode)
        Dim remainder As String
        Dim i As Integer
        Dim trackNumber As String
        Dim trackNumberInteger As Integer

        remainder = GetString(tn.Text)
        i = remainder.IndexOf("track number ")
        If i = -1 Then
            LogError("Invalid string for block: " & tn.Text)
            Exit Sub
        End If
        remainder = remainder.Substring(i + 13)
        i = remainder.IndexOf(",")
        'Getting string like "1 block duration . . .
        If i = -1 Then
            LogError("Invalid string for block: " & tn.Text)
            Exit Sub
        End If
        trackNumber = remainder.Substring(0, i)
        If Not IsNumeric(trackNumber) Then
            LogError("Invalid string for block: " & tn.Text)
            Exit Sub
        End If
        trackNumberInteger = CInt(trackNumber)
        If Not tracks.Contains(trackNumberInteger) Then
            LogViolation("Track " & trackNumber & " referenced in block is not valid.", MsgType.ErrorMsg)
        End If
    End Sub

    ''' <summary>
    ''' The video fields are identified by the MKID in each child's Tag; any field with no child
    ''' stays 0, which the checks below read as absent.
    ''' </summary>
    Private Sub ValidateVideo(ByVal tn As TreeNode)
        Dim vidDisplayUnit, displayWidth As Integer
        Dim vidDisplayHeight, aspectRatioType As Integer
        Dim cropBottom, cropTop, cropLeft, cropRight As Integer
        Dim i As Integer
        Dim elemInfo As MKID

        For Each n As TreeNode In tn.Nodes
            elemInfo = n.Tag
            Select Case elemInfo.ID
                Case "B0"
                    'Pixel Width
                    i = GetInteger(n.Text)
                Case "BA"
                    'Pixel Height
                    i = GetInteger(n.Text)
                Case "54B0"
                    'Display Width
                    displayWidth = GetInteger(n.Text)
                Case "54BA"
                    'Display Height
                    vidDisplayHeight = GetInteger(n.Text)
                Case "54B2"
                    'Display Unit
                    vidDisplayUnit = GetInteger(n.Text)
                Case "54B3"
                    'Constrained
                    aspectRatioType = GetInteger(n.Text)
                Case "54AA"
                    'Pixel Crop Bottom
                    cropBottom = GetInteger(n.Text)
                Case "54BB"
                    'Pixel Crop Top
                    cropTop = GetInteger(n.Text)
                Case "54CC"
                    'Pixel Crop Left
                    cropLeft = GetInteger(n.Text)
                Case "54DD"
                    'Pixel CropRight 
                    cropRight = GetInteger(n.Text)
            End Select
        Next

        ' A nonzero DisplayUnit requires both DisplayWidth and DisplayHeight to be nonzero.
        If vidDisplayUnit <> 0 Then
            'Aspect ratio
            If displayWidth = 0 OrElse vidDisplayHeight = 0 Then
                LogViolation("DisplayUnit is not 0, but there isn't a value for DisplayWidth or DisplayHeight", MsgType.ErrorMsg)
            End If
        End If

        ' When the AspectRatioType (54B3) is 0, any nonzero crop is reported.
        If aspectRatioType = 0 Then
            If cropBottom <> 0 Then
                LogViolation("Video track has unconstrained aspect ration and a bottom crop of " & cropBottom, MsgType.ErrorMsg)
            End If
            If cropTop <> 0 Then
                LogViolation("Video track has unconstrained aspect ration and a top crop of " & cropTop, MsgType.ErrorMsg)
            End If
            If cropLeft <> 0 Then
                LogViolation("Video track has unconstrained aspect ration and a left crop of " & cropLeft, MsgType.ErrorMsg)
            End If
            If cropRight <> 0 Then
                LogViolation("Video track has unconstrained aspect ration and a right crop of " & cropRight, MsgType.ErrorMsg)
            End If
        End If

        ' For example, with DisplayUnit 3, a DisplayWidth of 16 is reported, while 4 and 3 pass.
        If vidDisplayUnit = 3 Then
            If displayWidth > 10 OrElse vidDisplayHeight > 10 Then
                LogViolation("DisplayUnit seems to be pixels not aspect-ratio", MsgType.ErrorMsg)
            End If
        End If

    End Sub

    ''' <summary>
    ''' This method and the next four store the first container's address from GetAddress and warn
    ''' on any later one of the same kind.
    ''' </summary>
    Private Sub ValidateAttachments(ByVal tn As TreeNode)
        If attachmentsOffset = 0 Then
            attachmentsOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple Attachment containers found.", MsgType.Warning)
        End If
    End Sub

    Private Sub ValidateChapters(ByVal tn As TreeNode)
        If chaptersOffset = 0 Then
            chaptersOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple Chapter containers.", MsgType.Warning)
        End If
    End Sub

    Private Sub ValidateCues(ByVal tn As TreeNode)
        If cuesOffset = 0 Then
            cuesOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple Cues containers found.", MsgType.Warning)
        End If
    End Sub

    ''' <summary>
    ''' For SeekHead, repeats give no warning; only the first address is kept.
    ''' </summary>
    Private Sub ValidateSeekHead(ByVal tn As TreeNode)
        If seekHeadOffset = 0 Then
            seekHeadOffset = GetAddress(tn.Text)
        End If
    End Sub

    Private Sub ValidateSegmentInfo(ByVal tn As TreeNode)
        If segmentInfoOffset = 0 Then
            segmentInfoOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple SegmentInfo containers found.", MsgType.Warning)
        End If
    End Sub

    Private Sub ValidateCluster(ByVal tn As TreeNode)
        foundCluster = True
    End Sub

    Private Sub ValidateTags(ByVal tn As TreeNode)
        If tagsOffset = 0 Then
            tagsOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple Tags containers found.", MsgType.Warning)
        End If
    End Sub

    Private Sub ValidateTrackInfo(ByVal tn As TreeNode)
        If trackInfoOffset = 0 Then
            trackInfoOffset = GetAddress(tn.Text)
        Else
            LogViolation("Multiple TrackInfo container found.", MsgType.Warning)
        End If
    End Sub

    ''' <summary>
    ''' The name is the text before the first space. The value comes from GetInteger, which itself
    ''' searches for " = ", so the Substring only trims the start. For example, "CueTrack (size(1))
    ''' = 0X1" gives "CueTrack" and 1. When there is no space, both ByRef arguments keep the values
    ''' they came in with.
    ''' </summary>
    Private Sub GetNameAndValue(ByVal tnText As String, _
                                ByRef elName As String, _
                                ByRef elValue As Integer)
        'EBMLMaxIDLength (size(4)) = 0x04
        Dim i As Integer
        i = tnText.IndexOf(" ")
        If i = -1 Then
            LogError(tnText & " does not have a valid element name")
            Exit Sub
        End If
        elName = tnText.Substring(0, i)
        elValue = GetInteger(tnText.Substring(i + 3))
        ' By this point a missing " = " has already made elValue -1 through GetInteger; this check
        ' only logs it.
        i = tnText.IndexOf(" = ")
        If i = -1 Then
            LogError(tnText & " does not have a valid value")
        End If
    End Sub

    ''' <summary>
    ''' The address is the token after "@ " up to the next space. For example, "@ 0X00E4 (size(2))"
    ''' gives "0X00E4", which parses as hex to 228, and a decimal token goes through IsNumeric and
    ''' CLng. A missing "@" or space returns -1.
    ''' </summary>
    Private Function GetAddress(ByVal tnText As String) As Long
        'tnText is a treenode text value like Seek (size(19)) @ 0x00e4 (size(2)):    197.
        'we need the address (197) or string converted to long
        Dim i As Integer
        Dim address As Long = -1
        i = tnText.IndexOf("@")
        If i = -1 Then
            'There's an @ then the string
            LogError(tnText & " doesn't have a valid address.")
            Return -1
        End If
        tnText = tnText.Substring(i + 2)
        i = tnText.IndexOf(" ")
        If i = -1 Then
            'the address then a space
            LogError(tnText & " doesn't have a valid address.")
            Return -1
        End If
        tnText = tnText.Substring(0, i).Trim

        If tnText.StartsWith("0X") Then
            ' The "0X" before the hex digits is dropped, as GetLong does.
            Long.TryParse(tnText.Substring(2), NumberStyles.HexNumber, Nothing, address)
        Else
            If IsNumeric(tnText) Then
                address = CLng(tnText)
            Else
                LogError(tnText & " doesn't have a valid address.")
            End If
        End If

        GetAddress = address
    End Function

    ''' <summary>
    ''' Returns -1 on failure. A value written in hex has its "0X" dropped first.
    ''' </summary>
    Private Function GetLong(ByVal s As String) As Long
        If s.StartsWith("0X") Then
            s = s.Substring(2)
            ' TryParse writes straight into the function's return variable, and a failure then
            ' sets it to -1.
            If Not Long.TryParse(s, NumberStyles.HexNumber, Nothing, GetLong) Then
                GetLong = -1
            End If
        Else
            If Not Long.TryParse(s, GetLong) Then
                GetLong = -1
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns -1 on a missing " = " or an unparseable value. A value written in hex has its first two
    ''' characters ("0X") dropped. For example, "= 0X4" gives 4.
    ''' </summary>
    Private Function GetInteger(ByVal s As String) As Integer
        Dim i As Integer
        i = s.IndexOf(" = ")
        If i = -1 Then
            LogError(s & " does not have a valid value")
            GetInteger = -1
        Else
            ' Everything after the first " = " is parsed, so any text after the number, other than
            ' white space, makes the parse fail and gives -1.
            s = s.Substring(i + 3)
            If s.StartsWith("0X") Then
                s = s.Substring(2)
                If Not Integer.TryParse(s, NumberStyles.HexNumber, Nothing, GetInteger) Then
                    GetInteger = -1
                End If
            Else
                If Not Integer.TryParse(s, GetInteger) Then
                    GetInteger = -1
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' The result is the trimmed text after the first " = ", up to the end of the node text. When "
    ''' = " is missing, an error is logged and a string made of one double-quote character is
    ''' returned.
    ''' </summary>
    Private Function GetString(ByVal s As String) As String
        '0F (size(1)) = "V_MPEG4/ISO/AP" (size(14))
        'We need the last string
        'Looking for the value after " = "
        Dim i As Integer
        i = s.IndexOf(" = ")
        If i = -1 Then
            LogError(s & " does not have a valid value")
            Return """"
        End If
        Return s.Substring(i + 3).Trim
    End Function

    ''' <summary>
    ''' Each violation becomes one line in lbValidStatus, which btnSave_Click later writes to the
    ''' log file.
    ''' </summary>
    Private Sub LogViolation(ByVal s As String, ByVal mt As MsgType)
        'Add the error to the listbox etc
        Me.lbValidStatus.Items.Add(s)
    End Sub

End Class
