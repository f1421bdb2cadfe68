''' <summary>
''' The Matroska element table: the EBML header, the elements of RFC 9559 (the deprecated ones
''' included) and the global Void and CRC-32. Keys are element IDs in the text that Global.GetID
''' makes: each ID byte in upper-case hex without a leading zero, so 45 0D is "45D".
''' </summary>
Module GenCode

    ''' <summary>
    ''' One row of the element table. Rows are built once in the items initializer and then only
    ''' read. name is what mandatoryItems refers to, and ID is the key in MKVItems. container and
    ''' type both come from the one type letter passed to the constructor, so they cannot disagree.
    ''' </summary>
    Structure MKVItem
        ''' <summary>
        ''' The element name. MandatoryItem entries match on this exact spelling, so renaming a row
        ''' here means renaming it in mandatoryItems too. For example, "Timecode" is both the E7 row
        ''' and the child required under "Cluster".
        ''' </summary>
        Dim name As String
        ''' <summary>
        ''' The lookup key, compared as a whole string. Its case and dropped leading zeros must
        ''' match the text made for the ID bytes: the EBML header is "1A45DFA3" and a one-byte ID
        ''' such as Void is "EC". Because zeros are dropped, different byte runs can share a text:
        ''' 04 5D and 45 0D both give "45D".
        ''' </summary>
        Dim ID As String
        ''' <summary>
        ''' 0 for EBML and Segment, 1 for their children and so on; -1 for the global elements.
        ''' </summary>
        Dim level As Integer
        ''' <summary>
        ''' True only for masters, whose payload is a run of child elements rather than a value. The
        ''' constructor derives it from the type letter, so for any row it equals type = "m"c.
        ''' </summary>
        Dim container As Boolean
        ''' <summary>
        ''' One letter for the payload type, as used in the table: "m" master, "u" unsigned and "i"
        ''' signed integer, "f" float (Duration), "d" date (DateUTC), "s" ASCII string (DocType,
        ''' CodecID), "8" UTF-8 string (Title, MuxingApp) and "b" binary (SimpleBlock, SeekID).
        ''' </summary>
        Dim type As Char
        ''' <summary>
        ''' Arguments go in table order: name, ID text, level, type letter. The level is stored as
        ''' given, so a row's depth is exactly the number written for it in items.
        ''' </summary>
        Sub New(ByVal n As String, ByVal i As String, ByVal l As Integer, ByVal t As Char)
            name = n
            ID = i
            ' Depth in the file. SeekID at 3 sits in Seek (2), which sits in SeekHead (1), which
            ' sits in Segment (0). Items follows the pattern that a child is one deeper than its
            ' master, so a new row needs its parent's level plus one.
            level = l
            ' In VB this is a comparison, not an assignment: the parentheses hold the Boolean test
            ' t = "m"c. So New MKVItem("Cues", "1C53BB6B", 1, "m"c) gets container True, and
            ' ("CueTime", "B3", 3, "u"c) gets False.
            container = (t = "m"c)
            type = t
        End Sub
    End Structure

    ''' <summary>
    ''' A master and the children it must hold: those required that have no default value.
    ''' </summary>
    Structure MandatoryItem
        ''' <summary>
        ''' The master's element name, not its ID, so it must equal the name field of a row in
        ''' items. For example, "Segment" here means the row with ID 18538067.
        ''' </summary>
        Dim container As String
        ''' <summary>
        ''' Names of the required children, spelled as in items; a master may list several, as
        ''' TrackEntry lists TrackNumber, TrackUID, TrackType and CodecID. Children that are
        ''' required but have a default value are left out, since a reader takes the default when
        ''' they are absent.
        ''' </summary>
        Dim mandatoryItems() As String
        ''' <summary>
        ''' Stores the array reference it is given, not a copy, so the literal arrays written in
        ''' mandatoryItems are the ones kept.
        ''' </summary>
        Sub New(ByVal c As String, ByVal m() As String)
            container = c
            mandatoryItems = m
        End Sub
    End Structure

    ''' <summary>
    ''' A Hashtable, so an unknown ID gives Nothing, which callers read as an empty name.
    ''' </summary>
    Friend MKVItems As New Hashtable

    ''' <summary>
    ''' One entry per master that has children it must hold; masters not listed here, such as Colour
    ''' or Audio, require nothing in this table. Requirements nest: Segment requires SegmentInfo,
    ''' and SegmentInfo requires MuxingApp and WritingApp, so a complete Segment holds both apps one
    ''' level further down. Entries name elements by text, so they depend on the names in items
    ''' staying as spelled.
    ''' </summary>
    Friend mandatoryItems() As MandatoryItem = { _
      New MandatoryItem("EBML", {"DocType"}), _
      New MandatoryItem("DocTypeExtension", {"DocTypeExtensionName", "DocTypeExtensionVersion"}), _
      New MandatoryItem("SeekHead", {"Seek"}), _
      New MandatoryItem("Seek", {"SeekID", "SeekPosition"}), _
      New MandatoryItem("Segment", {"SegmentInfo"}), _
      New MandatoryItem("ChapterTranslate", {"ChapterTranslateID", "ChapterTranslateCodec"}), _
      New MandatoryItem("SegmentInfo", {"MuxingApp", "WritingApp"}), _
      New MandatoryItem("Cluster", {"Timecode"}), _
      New MandatoryItem("BlockGroup", {"Block"}), _
      New MandatoryItem("BlockAdditions", {"BlockMore"}), _
      New MandatoryItem("BlockMore", {"BlockAdditional"}), _
      New MandatoryItem("ReferenceFrame", {"ReferenceOffset", "ReferenceTimestamp"}), _
      New MandatoryItem("TrackInfo", {"TrackEntry"}), _
      New MandatoryItem("TrackEntry", {"TrackNumber", "TrackUID", "TrackType", "CodecID"}), _
      New MandatoryItem("TrackTranslate", {"TrackTranslateTrackID", "TrackTranslateCodec"}), _
      New MandatoryItem("Video", {"PixelWidth", "PixelHeight"}), _
      New MandatoryItem("TrackCombinePlanes", {"TrackPlane"}), _
      New MandatoryItem("TrackPlane", {"TrackPlaneUID", "TrackPlaneType"}), _
      New MandatoryItem("TrackJoinBlocks", {"TrackJoinUID"}), _
      New MandatoryItem("ContentEncodings", {"ContentEncoding"}), _
      New MandatoryItem("ContentEncAESSettings", {"AESSettingsCipherMode"}), _
      New MandatoryItem("Cues", {"CuePoint"}), _
      New MandatoryItem("CuePoint", {"CueTime", "CueTrackPositions"}), _
      New MandatoryItem("CueTrackPositions", {"CueTrack", "CueClusterPosition"}), _
      New MandatoryItem("CueReference", {"CueRefTime", "CueRefCluster"}), _
      New MandatoryItem("Attachments", {"AttachedFile"}), _
      New MandatoryItem("AttachedFile", {"FileName", "FileMimeType", "FileData", "FileUID"}), _
      New MandatoryItem("Chapters", {"EditionEntry"}), _
      New MandatoryItem("EditionDisplay", {"EditionString"}), _
      New MandatoryItem("EditionEntry", {"ChapterAtom"}), _
      New MandatoryItem("ChapterAtom", {"ChapterUID", "ChapterTimeStart"}), _
      New MandatoryItem("ChapterTrack", {"ChapterTrackUID"}), _
      New MandatoryItem("ChapterDisplay", {"ChapString"}), _
      New MandatoryItem("ChapProcessCommand", {"ChapProcessTime", "ChapProcessData"}), _
      New MandatoryItem("Tags", {"Tag"}), _
      New MandatoryItem("Tag", {"Targets", "SimpleTag"}), _
      New MandatoryItem("SimpleTag", {"TagName"})}

    ''' <summary>
    ''' Private source for MKVItems; other code reaches these rows only through the Hashtable once
    ''' BuildMKVItems has run. Rows are listed in nesting order, each master followed by its
    ''' children: Cluster 1, BlockGroup 2, BlockAdditions 3, BlockMore 4, BlockAdditional 5. Void
    ''' and CRC-32 carry -1 because they may appear inside any master. The length of the ID text
    ''' gives the byte count only when no byte is below 10 hex.
    ''' </summary>
    Private items() As MKVItem = { _
      New MKVItem("EBML", "1A45DFA3", 0, "m"c), _
      New MKVItem("EBMLVersion", "4286", 1, "u"c), _
      New MKVItem("EBMLReadVersion", "42F7", 1, "u"c), _
      New MKVItem("EBMLMaxIDLength", "42F2", 1, "u"c), _
      New MKVItem("EBMLMaxSize", "42F3", 1, "u"c), _
      New MKVItem("DocType", "4282", 1, "s"c), _
      New MKVItem("DocTypeVersion", "4287", 1, "u"c), _
      New MKVItem("DocTypeReadVersion", "4285", 1, "u"c), _
      New MKVItem("DocTypeExtension", "4281", 1, "m"c), _
      New MKVItem("DocTypeExtensionName", "4283", 2, "s"c), _
      New MKVItem("DocTypeExtensionVersion", "4284", 2, "u"c), _
      New MKVItem("Void", "EC", -1, "b"c), _
      New MKVItem("CRC-32", "BF", -1, "b"c), _
      New MKVItem("Segment", "18538067", 0, "m"c), _
      New MKVItem("SeekHead", "114D9B74", 1, "m"c), _
      New MKVItem("Seek", "4DBB", 2, "m"c), _
      New MKVItem("SeekID", "53AB", 3, "b"c), _
      New MKVItem("SeekPosition", "53AC", 3, "u"c), _
      New MKVItem("SegmentInfo", "1549A966", 1, "m"c), _
      New MKVItem("SegmentUUID", "73A4", 2, "b"c), _
      New MKVItem("SegmentFilename", "7384", 2, "8"c), _
      New MKVItem("PrevUUID", "3CB923", 2, "b"c), _
      New MKVItem("PrevFilename", "3C83AB", 2, "8"c), _
      New MKVItem("NextUUID", "3EB923", 2, "b"c), _
      New MKVItem("NextFilename", "3E83BB", 2, "8"c), _
      New MKVItem("SegmentFamily", "4444", 2, "b"c), _
      New MKVItem("ChapterTranslate", "6924", 2, "m"c), _
      New MKVItem("ChapterTranslateID", "69A5", 3, "b"c), _
      New MKVItem("ChapterTranslateCodec", "69BF", 3, "u"c), _
      New MKVItem("ChapterTranslateEditionUID", "69FC", 3, "u"c), _
      New MKVItem("TimecodeScale", "2AD7B1", 2, "u"c), _
      New MKVItem("Duration", "4489", 2, "f"c), _
      New MKVItem("DateUTC", "4461", 2, "d"c), _
      New MKVItem("Title", "7BA9", 2, "8"c), _
      New MKVItem("MuxingApp", "4D80", 2, "8"c), _
      New MKVItem("WritingApp", "5741", 2, "8"c), _
      New MKVItem("Cluster", "1F43B675", 1, "m"c), _
      New MKVItem("Timecode", "E7", 2, "u"c), _
      New MKVItem("SilentTracks", "5854", 2, "m"c), _
      New MKVItem("SilentTrackNumber", "58D7", 3, "u"c), _
      New MKVItem("Position", "A7", 2, "u"c), _
      New MKVItem("PrevSize", "AB", 2, "u"c), _
      New MKVItem("SimpleBlock", "A3", 2, "b"c), _
      New MKVItem("BlockGroup", "A0", 2, "m"c), _
      New MKVItem("Block", "A1", 3, "b"c), _
      New MKVItem("BlockVirtual", "A2", 3, "b"c), _
      New MKVItem("BlockAdditions", "75A1", 3, "m"c), _
      New MKVItem("BlockMore", "A6", 4, "m"c), _
      New MKVItem("BlockAdditional", "A5", 5, "b"c), _
      New MKVItem("BlockAddID", "EE", 5, "u"c), _
      New MKVItem("BlockDuration", "9B", 3, "u"c), _
      New MKVItem("ReferencePriority", "FA", 3, "u"c), _
      New MKVItem("ReferenceBlock", "FB", 3, "i"c), _
      New MKVItem("ReferenceVirtual", "FD", 3, "i"c), _
      New MKVItem("CodecState", "A4", 3, "b"c), _
      New MKVItem("DiscardPadding", "75A2", 3, "i"c), _
      New MKVItem("Slices", "8E", 3, "m"c), _
      New MKVItem("TimeSlice", "E8", 4, "m"c), _
      New MKVItem("LaceNumber", "CC", 5, "u"c), _
      New MKVItem("FrameNumber", "CD", 5, "u"c), _
      New MKVItem("BlockAdditionID", "CB", 5, "u"c), _
      New MKVItem("Delay", "CE", 5, "u"c), _
      New MKVItem("SliceDuration", "CF", 5, "u"c), _
      New MKVItem("ReferenceFrame", "C8", 3, "m"c), _
      New MKVItem("ReferenceOffset", "C9", 4, "u"c), _
      New MKVItem("ReferenceTimestamp", "CA", 4, "u"c), _
      New MKVItem("EncryptedBlock", "AF", 2, "b"c), _
      New MKVItem("TrackInfo", "1654AE6B", 1, "m"c), _
      New MKVItem("TrackEntry", "AE", 2, "m"c), _
      New MKVItem("TrackNumber", "D7", 3, "u"c), _
      New MKVItem("TrackUID", "73C5", 3, "u"c), _
      New MKVItem("TrackType", "83", 3, "u"c), _
      New MKVItem("FlagEnabled", "B9", 3, "u"c), _
      New MKVItem("FlagDefault", "88", 3, "u"c), _
      New MKVItem("FlagForced", "55AA", 3, "u"c), _
      New MKVItem("FlagHearingImpaired", "55AB", 3, "u"c), _
      New MKVItem("FlagVisualImpaired", "55AC", 3, "u"c), _
      New MKVItem("FlagTextDescriptions", "55AD", 3, "u"c), _
      New MKVItem("FlagOriginal", "55AE", 3, "u"c), _
      New MKVItem("FlagCommentary", "55AF", 3, "u"c), _
      New MKVItem("FlagLacing", "9C", 3, "u"c), _
      New MKVItem("MinCache", "6DE7", 3, "u"c), _
      New MKVItem("MaxCache", "6DF8", 3, "u"c), _
      New MKVItem("DefaultDuration", "23E383", 3, "u"c), _
      New MKVItem("DefaultDecodedFieldDuration", "234E7A", 3, "u"c), _
      New MKVItem("TrackTimestampScale", "23314F", 3, "f"c), _
      New MKVItem("TrackOffset", "537F", 3, "i"c), _
      New MKVItem("MaxBlockAdditionID", "55EE", 3, "u"c), _
      New MKVItem("BlockAdditionMapping", "41E4", 3, "m"c), _
      New MKVItem("BlockAddIDValue", "41F0", 4, "u"c), _
      New MKVItem("BlockAddIDName", "41A4", 4, "s"c), _
      New MKVItem("BlockAddIDType", "41E7", 4, "u"c), _
      New MKVItem("BlockAddIDExtraData", "41ED", 4, "b"c), _
      New MKVItem("Name", "536E", 3, "8"c), _
      New MKVItem("Language", "22B59C", 3, "s"c), _
      New MKVItem("LanguageBCP47", "22B59D", 3, "s"c), _
      New MKVItem("CodecID", "86", 3, "s"c), _
      New MKVItem("CodecPrivate", "63A2", 3, "b"c), _
      New MKVItem("CodecName", "258688", 3, "8"c), _
      New MKVItem("AttachmentLink", "7446", 3, "u"c), _
      New MKVItem("CodecSettings", "3A9697", 3, "8"c), _
      New MKVItem("CodecInfoURL", "3B4040", 3, "s"c), _
      New MKVItem("CodecDownloadURL", "26B240", 3, "s"c), _
      New MKVItem("CodecDecodeAll", "AA", 3, "u"c), _
      New MKVItem("TrackOverlay", "6FAB", 3, "u"c), _
      New MKVItem("CodecDelay", "56AA", 3, "u"c), _
      New MKVItem("SeekPreRoll", "56BB", 3, "u"c), _
      New MKVItem("TrackTranslate", "6624", 3, "m"c), _
      New MKVItem("TrackTranslateTrackID", "66A5", 4, "b"c), _
      New MKVItem("TrackTranslateCodec", "66BF", 4, "u"c), _
      New MKVItem("TrackTranslateEditionUID", "66FC", 4, "u"c), _
      New MKVItem("Video", "E0", 3, "m"c), _
      New MKVItem("FlagInterlaced", "9A", 4, "u"c), _
      New MKVItem("FieldOrder", "9D", 4, "u"c), _
      New MKVItem("StereoMode", "53B8", 4, "u"c), _
      New MKVItem("AlphaMode", "53C0", 4, "u"c), _
      New MKVItem("OldStereoMode", "53B9", 4, "u"c), _
      New MKVItem("PixelWidth", "B0", 4, "u"c), _
      New MKVItem("PixelHeight", "BA", 4, "u"c), _
      New MKVItem("PixelCropBottom", "54AA", 4, "u"c), _
      New MKVItem("PixelCropTop", "54BB", 4, "u"c), _
      New MKVItem("PixelCropLeft", "54CC", 4, "u"c), _
      New MKVItem("PixelCropRight", "54DD", 4, "u"c), _
      New MKVItem("DisplayWidth", "54B0", 4, "u"c), _
      New MKVItem("DisplayHeight", "54BA", 4, "u"c), _
      New MKVItem("DisplayUnit", "54B2", 4, "u"c), _
      New MKVItem("AspectRatioType", "54B3", 4, "u"c), _
      New MKVItem("UncompressedFourCC", "2EB524", 4, "b"c), _
      New MKVItem("GammaValue", "2FB523", 4, "f"c), _
      New MKVItem("FrameRate", "2383E3", 4, "f"c), _
      New MKVItem("Colour", "55B0", 4, "m"c), _
      New MKVItem("MatrixCoefficients", "55B1", 5, "u"c), _
      New MKVItem("BitsPerChannel", "55B2", 5, "u"c), _
      New MKVItem("ChromaSubsamplingHorz", "55B3", 5, "u"c), _
      New MKVItem("ChromaSubsamplingVert", "55B4", 5, "u"c), _
      New MKVItem("CbSubsamplingHorz", "55B5", 5, "u"c), _
      New MKVItem("CbSubsamplingVert", "55B6", 5, "u"c), _
      New MKVItem("ChromaSitingHorz", "55B7", 5, "u"c), _
      New MKVItem("ChromaSitingVert", "55B8", 5, "u"c), _
      New MKVItem("Range", "55B9", 5, "u"c), _
      New MKVItem("TransferCharacteristics", "55BA", 5, "u"c), _
      New MKVItem("Primaries", "55BB", 5, "u"c), _
      New MKVItem("MaxCLL", "55BC", 5, "u"c), _
      New MKVItem("MaxFALL", "55BD", 5, "u"c), _
      New MKVItem("MasteringMetadata", "55D0", 5, "m"c), _
      New MKVItem("PrimaryRChromaticityX", "55D1", 6, "f"c), _
      New MKVItem("PrimaryRChromaticityY", "55D2", 6, "f"c), _
      New MKVItem("PrimaryGChromaticityX", "55D3", 6, "f"c), _
      New MKVItem("PrimaryGChromaticityY", "55D4", 6, "f"c), _
      New MKVItem("PrimaryBChromaticityX", "55D5", 6, "f"c), _
      New MKVItem("PrimaryBChromaticityY", "55D6", 6, "f"c), _
      New MKVItem("WhitePointChromaticityX", "55D7", 6, "f"c), _
      New MKVItem("WhitePointChromaticityY", "55D8", 6, "f"c), _
      New MKVItem("LuminanceMax", "55D9", 6, "f"c), _
      New MKVItem("LuminanceMin", "55DA", 6, "f"c), _
      New MKVItem("Projection", "7670", 4, "m"c), _
      New MKVItem("ProjectionType", "7671", 5, "u"c), _
      New MKVItem("ProjectionPrivate", "7672", 5, "b"c), _
      New MKVItem("ProjectionPoseYaw", "7673", 5, "f"c), _
      New MKVItem("ProjectionPosePitch", "7674", 5, "f"c), _
      New MKVItem("ProjectionPoseRoll", "7675", 5, "f"c), _
      New MKVItem("Audio", "E1", 3, "m"c), _
      New MKVItem("SamplingFrequency", "B5", 4, "f"c), _
      New MKVItem("OutputSamplingFrequency", "78B5", 4, "f"c), _
      New MKVItem("Channels", "9F", 4, "u"c), _
      New MKVItem("ChannelPositions", "7D7B", 4, "b"c), _
      New MKVItem("BitDepth", "6264", 4, "u"c), _
      New MKVItem("TrackOperation", "E2", 3, "m"c), _
      New MKVItem("TrackCombinePlanes", "E3", 4, "m"c), _
      New MKVItem("TrackPlane", "E4", 5, "m"c), _
      New MKVItem("TrackPlaneUID", "E5", 6, "u"c), _
      New MKVItem("TrackPlaneType", "E6", 6, "u"c), _
      New MKVItem("TrackJoinBlocks", "E9", 4, "m"c), _
      New MKVItem("TrackJoinUID", "ED", 5, "u"c), _
      New MKVItem("TrickTrackUID", "C0", 3, "u"c), _
      New MKVItem("TrickTrackSegmentUID", "C1", 3, "b"c), _
      New MKVItem("TrickTrackFlag", "C6", 3, "u"c), _
      New MKVItem("TrickMasterTrackUID", "C7", 3, "u"c), _
      New MKVItem("TrickMasterTrackSegmentUID", "C4", 3, "b"c), _
      New MKVItem("ContentEncodings", "6D80", 3, "m"c), _
      New MKVItem("ContentEncoding", "6240", 4, "m"c), _
      New MKVItem("ContentEncodingOrder", "5031", 5, "u"c), _
      New MKVItem("ContentEncodingScope", "5032", 5, "u"c), _
      New MKVItem("ContentEncodingType", "5033", 5, "u"c), _
      New MKVItem("ContentCompression", "5034", 5, "m"c), _
      New MKVItem("ContentCompAlgo", "4254", 6, "u"c), _
      New MKVItem("ContentCompSettings", "4255", 6, "b"c), _
      New MKVItem("ContentEncryption", "5035", 5, "m"c), _
      New MKVItem("ContentEncAlgo", "47E1", 6, "u"c), _
      New MKVItem("ContentEncKeyID", "47E2", 6, "b"c), _
      New MKVItem("ContentEncAESSettings", "47E7", 6, "m"c), _
      New MKVItem("AESSettingsCipherMode", "47E8", 7, "u"c), _
      New MKVItem("ContentSignature", "47E3", 6, "b"c), _
      New MKVItem("ContentSigKeyID", "47E4", 6, "b"c), _
      New MKVItem("ContentSigAlgo", "47E5", 6, "u"c), _
      New MKVItem("ContentSigHashAlgo", "47E6", 6, "u"c), _
      New MKVItem("Cues", "1C53BB6B", 1, "m"c), _
      New MKVItem("CuePoint", "BB", 2, "m"c), _
      New MKVItem("CueTime", "B3", 3, "u"c), _
      New MKVItem("CueTrackPositions", "B7", 3, "m"c), _
      New MKVItem("CueTrack", "F7", 4, "u"c), _
      New MKVItem("CueClusterPosition", "F1", 4, "u"c), _
      New MKVItem("CueRelativePosition", "F0", 4, "u"c), _
      New MKVItem("CueDuration", "B2", 4, "u"c), _
      New MKVItem("CueBlockNumber", "5378", 4, "u"c), _
      New MKVItem("CueCodecState", "EA", 4, "u"c), _
      New MKVItem("CueReference", "DB", 4, "m"c), _
      New MKVItem("CueRefTime", "96", 5, "u"c), _
      New MKVItem("CueRefCluster", "97", 5, "u"c), _
      New MKVItem("CueRefNumber", "535F", 5, "u"c), _
      New MKVItem("CueRefCodecState", "EB", 5, "u"c), _
      New MKVItem("Attachments", "1941A469", 1, "m"c), _
      New MKVItem("AttachedFile", "61A7", 2, "m"c), _
      New MKVItem("FileDescription", "467E", 3, "8"c), _
      New MKVItem("FileName", "466E", 3, "8"c), _
      New MKVItem("FileMimeType", "4660", 3, "s"c), _
      New MKVItem("FileData", "465C", 3, "b"c), _
      New MKVItem("FileUID", "46AE", 3, "u"c), _
      New MKVItem("FileReferral", "4675", 3, "b"c), _
      New MKVItem("FileUsedStartTime", "4661", 3, "u"c), _
      New MKVItem("FileUsedEndTime", "4662", 3, "u"c), _
      New MKVItem("Chapters", "1043A770", 1, "m"c), _
      New MKVItem("EditionEntry", "45B9", 2, "m"c), _
      New MKVItem("EditionUID", "45BC", 3, "u"c), _
      New MKVItem("EditionFlagHidden", "45BD", 3, "u"c), _
      New MKVItem("EditionFlagDefault", "45DB", 3, "u"c), _
      New MKVItem("EditionFlagOrdered", "45DD", 3, "u"c), _
      New MKVItem("EditionDisplay", "4520", 3, "m"c), _
      New MKVItem("EditionString", "4521", 4, "8"c), _
      New MKVItem("EditionLanguageIETF", "45E4", 4, "s"c), _
      New MKVItem("ChapterAtom", "B6", 3, "m"c), _
      New MKVItem("ChapterUID", "73C4", 4, "u"c), _
      New MKVItem("ChapterStringUID", "5654", 4, "8"c), _
      New MKVItem("ChapterTimeStart", "91", 4, "u"c), _
      New MKVItem("ChapterTimeEnd", "92", 4, "u"c), _
      New MKVItem("ChapterFlagHidden", "98", 4, "u"c), _
      New MKVItem("ChapterFlagEnabled", "4598", 4, "u"c), _
      New MKVItem("ChapterSegmentUUID", "6E67", 4, "b"c), _
      New MKVItem("ChapterContentType", "4588", 4, "u"c), _
      New MKVItem("ChapterSegmentEditionUID", "6EBC", 4, "u"c), _
      New MKVItem("ChapterPhysicalEquiv", "63C3", 4, "u"c), _
      New MKVItem("ChapterTrack", "8F", 4, "m"c), _
      New MKVItem("ChapterTrackUID", "89", 5, "u"c), _
      New MKVItem("ChapterDisplay", "80", 4, "m"c), _
      New MKVItem("ChapString", "85", 5, "8"c), _
      New MKVItem("ChapLanguage", "437C", 5, "s"c), _
      New MKVItem("ChapLanguageBCP47", "437D", 5, "s"c), _
      New MKVItem("ChapCountry", "437E", 5, "s"c), _
      New MKVItem("ChapProcess", "6944", 4, "m"c), _
      New MKVItem("ChapProcessCodecID", "6955", 5, "u"c), _
      New MKVItem("ChapProcessPrivate", "45D", 5, "b"c), _
      New MKVItem("ChapProcessCommand", "6911", 5, "m"c), _
      New MKVItem("ChapProcessTime", "6922", 6, "u"c), _
      New MKVItem("ChapProcessData", "6933", 6, "b"c), _
      New MKVItem("Tags", "1254C367", 1, "m"c), _
      New MKVItem("Tag", "7373", 2, "m"c), _
      New MKVItem("Targets", "63C0", 3, "m"c), _
      New MKVItem("TargetTypeValue", "68CA", 4, "u"c), _
      New MKVItem("TargetType", "63CA", 4, "s"c), _
      New MKVItem("TagTrackUID", "63C5", 4, "u"c), _
      New MKVItem("TagEditionUID", "63C9", 4, "u"c), _
      New MKVItem("TagChapterUID", "63C4", 4, "u"c), _
      New MKVItem("TagAttachmentUID", "63C6", 4, "u"c), _
      New MKVItem("SimpleTag", "67C8", 3, "m"c), _
      New MKVItem("TagName", "45A3", 4, "8"c), _
      New MKVItem("TagLanguage", "447A", 4, "s"c), _
      New MKVItem("TagLanguageBCP47", "447B", 4, "s"c), _
      New MKVItem("TagDefault", "4484", 4, "u"c), _
      New MKVItem("TagDefaultBogus", "44B4", 4, "u"c), _
      New MKVItem("TagString", "4487", 4, "8"c), _
      New MKVItem("TagBinary", "4485", 4, "b"c)}

    ''' <summary>
    ''' Fills MKVItems from items, keyed by ID text. It must run before any lookup, because the
    ''' Hashtable starts empty and every ID would otherwise give Nothing. It must run only once,
    ''' because Hashtable.Add throws ArgumentException for a key already present. For the same
    ''' reason, two rows with the same ID would stop the build at the second one, leaving only the
    ''' rows before it added.
    ''' </summary>
    Friend Sub BuildMKVItems()
        ' mi is a copy of each structure, and Add boxes it again, so the Hashtable holds its own
        ' copies. Changing a field of a row in items afterwards does not reach MKVItems, and an
        ' MKVItem read back out is a further unboxed copy.
        For Each mi As MKVItem In items
            ' Hashtable compares String keys by ordinal equality. A lookup therefore needs the
            ' exact upper-case text: "A3" finds SimpleBlock, but "a3" gives Nothing.
            MKVItems.Add(mi.ID, mi)
        Next
    End Sub

End Module
