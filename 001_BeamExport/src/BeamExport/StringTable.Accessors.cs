/*
 * Serves fixed texts to the rest of the program through parameterless static accessors. One family
 * cuts a stretch out of a single shared byte array and decodes it as UTF-16. Each of these methods
 * fixes its own byte offset and byte count, and the method name repeats both numbers. The other
 * family returns a string literal and reads no shared state. Nothing is cached, so each slicing
 * call decodes again and returns a new string, and no accessor relies on another having been
 * called first. The only shared state is the two static fields, which the static initializers set
 * before any accessor reads them.
 */
using System.Text;

namespace BeamExport
{
	/// <summary>
	/// StringData is a blank placeholder: the table's bytes are not in this tree, so it is only as
	/// long as the highest stretch named in the files (31332 bytes) and holds zeros. Every offset
	/// and count is in two-byte units, so the texts are read as UTF-16. The accessors whose
	/// stretch no file gives return an empty string.
	/// </summary>
	internal sealed partial class StringTable
	{
		/// <summary>
		/// Every slicing accessor reads from this one array, and GetString checks each stretch
		/// against its length. The last stretch ends exactly at 31332 (31298 + 34), so a new
		/// accessor whose offset plus count passes 31332 makes GetString throw
		/// ArgumentOutOfRangeException. Every offset and count used here is even, which keeps each
		/// stretch aligned to whole two-byte code units.
		/// </summary>
		private static readonly byte[] StringData = new byte[31332];
		/// <summary>
		/// Encoding.Unicode is little-endian UTF-16. GetString reads its index and count as byte
		/// positions, not characters, so two bytes become one char: a count of 20 yields a ten-char
		/// string. GetString does not strip a byte-order mark inside a stretch; it would come back
		/// as a U+FEFF char.
		/// </summary>
		private static readonly Encoding TextEncoding = Encoding.Unicode;
		/// <summary>
		/// Decodes bytes 4 and 5, a single code unit, so the result is one char long.
		/// </summary>
		internal static string LoadText_4_2()
		{
			// The 4 is a byte index into StringData, not a char index, so this starts at the third
			// code unit of the array.
			return TextEncoding.GetString(StringData, 4, 2);
		}
		/// <summary>
		/// Decodes bytes 18 through 21 into two chars. No accessor in this class reads bytes 22 to
		/// 25, because the next stretch starts at 26.
		/// </summary>
		internal static string LoadText_18_4()
		{
			return TextEncoding.GetString(StringData, 18, 4);
		}
		/// <summary>
		/// Decodes bytes 26 and 27 into one char. Bytes 28 to 31 sit between this stretch and the
		/// one read by LoadText_32_2.
		/// </summary>
		internal static string LoadText_26_2()
		{
			return TextEncoding.GetString(StringData, 26, 2);
		}
		/// <summary>
		/// Decodes bytes 32 and 33 into one char.
		/// </summary>
		internal static string LoadText_32_2()
		{
			return TextEncoding.GetString(StringData, 32, 2);
		}
		/// <summary>
		/// Decodes bytes 54 and 55 into one char.
		/// </summary>
		internal static string LoadText_54_2()
		{
			return TextEncoding.GetString(StringData, 54, 2);
		}
		/// <summary>
		/// Decodes bytes 140 through 143 into two chars.
		/// </summary>
		internal static string LoadText_140_4()
		{
			return TextEncoding.GetString(StringData, 140, 4);
		}
		/// <summary>
		/// Decodes bytes 270 through 289 into ten chars.
		/// </summary>
		internal static string LoadText_270_20()
		{
			return TextEncoding.GetString(StringData, 270, 20);
		}
		/// <summary>
		/// Decodes bytes 398 and 399 into one char.
		/// </summary>
		internal static string LoadText_398_2()
		{
			return TextEncoding.GetString(StringData, 398, 2);
		}
		/// <summary>
		/// Starts at the same byte as LoadText_510_4 and decodes only its first code unit. The
		/// result equals the first char of that method's result, with one exception: if bytes 510
		/// to 513 form a surrogate pair, this lone high surrogate decodes to the replacement char
		/// U+FFFD.
		/// </summary>
		internal static string LoadText_510_2()
		{
			return TextEncoding.GetString(StringData, 510, 2);
		}
		/// <summary>
		/// Decodes bytes 510 through 513 into two code units, overlapping LoadText_510_2 on bytes
		/// 510 and 511.
		/// </summary>
		internal static string LoadText_510_4()
		{
			return TextEncoding.GetString(StringData, 510, 4);
		}
		/// <summary>
		/// Decodes bytes 646 through 651 into three chars.
		/// </summary>
		internal static string LoadText_646_6()
		{
			return TextEncoding.GetString(StringData, 646, 6);
		}
		/// <summary>
		/// Decodes bytes 724 through 729 into three chars.
		/// </summary>
		internal static string LoadText_724_6()
		{
			return TextEncoding.GetString(StringData, 724, 6);
		}
		/// <summary>
		/// Decodes bytes 784 and 785 into one char.
		/// </summary>
		internal static string LoadText_784_2()
		{
			return TextEncoding.GetString(StringData, 784, 2);
		}
		/// <summary>
		/// Decodes bytes 802 and 803 into one char.
		/// </summary>
		internal static string LoadText_802_2()
		{
			return TextEncoding.GetString(StringData, 802, 2);
		}
		/// <summary>
		/// Decodes bytes 914 through 917 into two chars. The stretch ends right where
		/// LoadText_918_38 begins, so raising this count by even two bytes would read that
		/// stretch's first code unit.
		/// </summary>
		internal static string LoadText_914_4()
		{
			return TextEncoding.GetString(StringData, 914, 4);
		}
		/// <summary>
		/// Decodes bytes 918 through 955, 38 bytes, into 19 chars.
		/// </summary>
		internal static string LoadText_918_38()
		{
			return TextEncoding.GetString(StringData, 918, 38);
		}
		/// <summary>
		/// Decodes bytes 1560 and 1561 into one char.
		/// </summary>
		internal static string LoadText_1560_2()
		{
			return TextEncoding.GetString(StringData, 1560, 2);
		}
		/// <summary>
		/// Decodes bytes 1844 through 1923 into 40 chars, the second-longest stretch in the class.
		/// </summary>
		internal static string LoadText_1844_80()
		{
			return TextEncoding.GetString(StringData, 1844, 80);
		}
		/// <summary>
		/// Decodes bytes 2088 and 2089 into one char.
		/// </summary>
		internal static string LoadText_2088_2()
		{
			return TextEncoding.GetString(StringData, 2088, 2);
		}
		/// <summary>
		/// Decodes bytes 2328 through 2347 into ten chars.
		/// </summary>
		internal static string LoadText_2328_20()
		{
			return TextEncoding.GetString(StringData, 2328, 20);
		}
		/// <summary>
		/// Decodes bytes 2738 through 2751 into seven chars.
		/// </summary>
		internal static string LoadText_2738_14()
		{
			return TextEncoding.GetString(StringData, 2738, 14);
		}
		/// <summary>
		/// Decodes bytes 3190 through 3237 into 24 chars. This range fully contains the stretch
		/// that LoadText_3208_12 reads.
		/// </summary>
		internal static string LoadText_3190_48()
		{
			return TextEncoding.GetString(StringData, 3190, 48);
		}
		/// <summary>
		/// Starts 18 bytes into the stretch of LoadText_3190_48. Its six chars therefore match
		/// chars 9 through 14, zero-based, of that result, provided no surrogate pair straddles
		/// byte 3208 or byte 3220.
		/// </summary>
		internal static string LoadText_3208_12()
		{
			return TextEncoding.GetString(StringData, 3208, 12);
		}
		/// <summary>
		/// Decodes bytes 3870 through 3889 into ten chars.
		/// </summary>
		internal static string LoadText_3870_20()
		{
			return TextEncoding.GetString(StringData, 3870, 20);
		}
		/// <summary>
		/// Decodes bytes 4294 through 4311 into nine chars.
		/// </summary>
		internal static string LoadText_4294_18()
		{
			return TextEncoding.GetString(StringData, 4294, 18);
		}
		/// <summary>
		/// Decodes bytes 4618 through 4637 into ten chars.
		/// </summary>
		internal static string LoadText_4618_20()
		{
			return TextEncoding.GetString(StringData, 4618, 20);
		}
		/// <summary>
		/// Decodes bytes 4692 through 4695 into two chars.
		/// </summary>
		internal static string LoadText_4692_4()
		{
			return TextEncoding.GetString(StringData, 4692, 4);
		}
		/// <summary>
		/// Decodes bytes 5424 through 5465 into 21 chars.
		/// </summary>
		internal static string LoadText_5424_42()
		{
			return TextEncoding.GetString(StringData, 5424, 42);
		}
		/// <summary>
		/// Decodes bytes 6046 through 6065 into ten chars.
		/// </summary>
		internal static string LoadText_6046_20()
		{
			return TextEncoding.GetString(StringData, 6046, 20);
		}
		/// <summary>
		/// Decodes bytes 6398 through 6417 into ten chars.
		/// </summary>
		internal static string LoadText_6398_20()
		{
			return TextEncoding.GetString(StringData, 6398, 20);
		}
		/// <summary>
		/// Decodes bytes 9122 through 9129 into four chars. LoadText_9130_8 starts on the very next
		/// byte, so the two stretches touch without overlapping.
		/// </summary>
		internal static string LoadText_9122_8()
		{
			return TextEncoding.GetString(StringData, 9122, 8);
		}
		/// <summary>
		/// Decodes bytes 9130 through 9137 into four chars, directly after the stretch of
		/// LoadText_9122_8.
		/// </summary>
		internal static string LoadText_9130_8()
		{
			return TextEncoding.GetString(StringData, 9130, 8);
		}
		/// <summary>
		/// Decodes bytes 9652 through 9671 into ten chars.
		/// </summary>
		internal static string LoadText_9652_20()
		{
			return TextEncoding.GetString(StringData, 9652, 20);
		}
		/// <summary>
		/// Decodes bytes 13730 through 13751 into eleven chars.
		/// </summary>
		internal static string LoadText_13730_22()
		{
			return TextEncoding.GetString(StringData, 13730, 22);
		}
		/// <summary>
		/// Decodes bytes 13996 through 14027 into 16 chars.
		/// </summary>
		internal static string LoadText_13996_32()
		{
			return TextEncoding.GetString(StringData, 13996, 32);
		}
		/// <summary>
		/// Decodes bytes 14114 through 14121 into four chars.
		/// </summary>
		internal static string LoadText_14114_8()
		{
			return TextEncoding.GetString(StringData, 14114, 8);
		}
		/// <summary>
		/// Decodes bytes 14272 through 14279 into four chars.
		/// </summary>
		internal static string LoadText_14272_8()
		{
			return TextEncoding.GetString(StringData, 14272, 8);
		}
		/// <summary>
		/// Decodes bytes 14552 through 14557 into three chars.
		/// </summary>
		internal static string LoadText_14552_6()
		{
			return TextEncoding.GetString(StringData, 14552, 6);
		}
		/// <summary>
		/// Decodes bytes 14582 through 14587 into three chars, 30 bytes after the start of
		/// LoadText_14552_6.
		/// </summary>
		internal static string LoadText_14582_6()
		{
			return TextEncoding.GetString(StringData, 14582, 6);
		}
		/// <summary>
		/// Decodes bytes 14774 and 14775 into one char. The stretch ends where LoadText_14776_34
		/// begins.
		/// </summary>
		internal static string LoadText_14774_2()
		{
			return TextEncoding.GetString(StringData, 14774, 2);
		}
		/// <summary>
		/// Decodes bytes 14776 through 14809 into 17 chars.
		/// </summary>
		internal static string LoadText_14776_34()
		{
			return TextEncoding.GetString(StringData, 14776, 34);
		}
		/// <summary>
		/// Decodes bytes 15078 through 15167 into 45 chars, the longest stretch in the class.
		/// </summary>
		internal static string LoadText_15078_90()
		{
			return TextEncoding.GetString(StringData, 15078, 90);
		}
		/// <summary>
		/// Decodes bytes 15262 through 15275 into seven chars.
		/// </summary>
		internal static string LoadText_15262_14()
		{
			return TextEncoding.GetString(StringData, 15262, 14);
		}
		/// <summary>
		/// Decodes bytes 15524 through 15543 into ten chars.
		/// </summary>
		internal static string LoadText_15524_20()
		{
			return TextEncoding.GetString(StringData, 15524, 20);
		}
		/// <summary>
		/// Decodes bytes 18386 through 18409 into twelve chars.
		/// </summary>
		internal static string LoadText_18386_24()
		{
			return TextEncoding.GetString(StringData, 18386, 24);
		}
		/// <summary>
		/// Decodes bytes 18506 through 18511 into three chars.
		/// </summary>
		internal static string LoadText_18506_6()
		{
			return TextEncoding.GetString(StringData, 18506, 6);
		}
		/// <summary>
		/// Decodes bytes 21946 through 21965 into ten chars.
		/// </summary>
		internal static string LoadText_21946_20()
		{
			return TextEncoding.GetString(StringData, 21946, 20);
		}
		/// <summary>
		/// Decodes bytes 23326 through 23345 into ten chars.
		/// </summary>
		internal static string LoadText_23326_20()
		{
			return TextEncoding.GetString(StringData, 23326, 20);
		}
		/// <summary>
		/// Decodes bytes 27090 through 27101 into six chars.
		/// </summary>
		internal static string LoadText_27090_12()
		{
			return TextEncoding.GetString(StringData, 27090, 12);
		}
		/// <summary>
		/// Decodes bytes 29054 through 29059 into three chars.
		/// </summary>
		internal static string LoadText_29054_6()
		{
			return TextEncoding.GetString(StringData, 29054, 6);
		}
		/// <summary>
		/// Decodes bytes 30604 through 30639 into 18 chars.
		/// </summary>
		internal static string LoadText_30604_36()
		{
			return TextEncoding.GetString(StringData, 30604, 36);
		}
		/// <summary>
		/// Decodes bytes 31298 through 31331 into 17 chars. Byte 31331 is the last index of
		/// StringData, so any later offset or longer count makes GetString throw
		/// ArgumentOutOfRangeException.
		/// </summary>
		internal static string LoadText_31298_34()
		{
			return TextEncoding.GetString(StringData, 31298, 34);
		}
		/// <summary>
		/// Opens the family that returns a literal. These methods never touch StringData or
		/// TextEncoding, so they do not depend on the array's length or contents and do no
		/// decoding. The result is never null and its Length is zero. C# interns string literals,
		/// so every call here and in the accessors below returns the same instance.
		/// </summary>
		internal static string AppTitle()
		{
			return "";
		}
		/// <summary>
		/// Any two literal accessors return equal strings. A dictionary keyed by several of them,
		/// such as AxisAngleKey, BaseOffsetKey and DepthKey, therefore holds a single entry, and a
		/// later add with one of the other keys throws ArgumentException for the duplicate.
		/// </summary>
		internal static string AxisAngleKey()
		{
			return "";
		}
		internal static string BarMarkLabel()
		{
			return "";
		}
		internal static string BaseOffsetKey()
		{
			return "";
		}
		internal static string BeamTypeName()
		{
			return "";
		}
		internal static string BottomRowLabelName()
		{
			return "";
		}
		internal static string BottomRowLabelText()
		{
			return "";
		}
		internal static string BottomSeparatorLabelName()
		{
			return "";
		}
		internal static string BoxMockKind1()
		{
			return "";
		}
		internal static string BoxMockKind2()
		{
			return "";
		}
		internal static string BoxMockKind3()
		{
			return "";
		}
		internal static string BoxMockKind4()
		{
			return "";
		}
		internal static string BraceDiameter2Label()
		{
			return "";
		}
		internal static string BraceDiameterLabel()
		{
			return "";
		}
		internal static string BraceKind2Label()
		{
			return "";
		}
		internal static string BraceKindLabel()
		{
			return "";
		}
		internal static string BraceTypeName()
		{
			return "";
		}
		internal static string BranchTextA()
		{
			return "";
		}
		internal static string BranchTextB()
		{
			return "";
		}
		internal static string BranchTextC()
		{
			return "";
		}
		internal static string ButtonPanelName()
		{
			return "";
		}
		internal static string CaptionLabelName()
		{
			return "";
		}
		internal static string CategoryLabel()
		{
			return "";
		}
		internal static string CategoryValue()
		{
			return "";
		}
		internal static string CftMarker()
		{
			return "";
		}
		internal static string ChannelMockKind1()
		{
			return "";
		}
		internal static string ChannelMockKind2()
		{
			return "";
		}
		internal static string ChannelMockKind3()
		{
			return "";
		}
		/// <summary>
		/// If this result is used as a format string, string.Format returns an empty result
		/// whatever arguments are passed, since there are no placeholders to fill.
		/// </summary>
		internal static string CircleSectionFormat()
		{
			return "";
		}
		/// <summary>
		/// CloseButtonName and CloseButtonText return equal strings. A comparison against one of
		/// them is also true against the other.
		/// </summary>
		internal static string CloseButtonName()
		{
			return "";
		}
		internal static string CloseButtonText()
		{
			return "";
		}
		internal static string ColumnLabel()
		{
			return "";
		}
		internal static string ConcreteStrengthKey()
		{
			return "";
		}
		internal static string ConfirmCheckName()
		{
			return "";
		}
		internal static string ConfirmCheckText()
		{
			return "";
		}
		internal static string ConfirmGroupName()
		{
			return "";
		}
		internal static string ConfirmGroupText()
		{
			return "";
		}
		internal static string CoordinatesLabel()
		{
			return "";
		}
		internal static string CrossOrderMarker()
		{
			return "";
		}
		internal static string CustomModeRadioName()
		{
			return "";
		}
		internal static string CustomModeRadioText()
		{
			return "";
		}
		internal static string DashText()
		{
			return "";
		}
		internal static string DataSourceLabel()
		{
			return "";
		}
		/// <summary>
		/// string.Replace throws ArgumentException when its old value is empty. This result can
		/// therefore serve only as a replacement value, never as the text searched for.
		/// </summary>
		internal static string DecimalPoint()
		{
			return "";
		}
		internal static string DefaultLabelText()
		{
			return "";
		}
		internal static string DefaultModeRadioName()
		{
			return "";
		}
		internal static string DefaultModeRadioText()
		{
			return "";
		}
		internal static string DelayLabelName()
		{
			return "";
		}
		internal static string DelayLabelText()
		{
			return "";
		}
		internal static string DelayPanelName()
		{
			return "";
		}
		internal static string DelaySpinName()
		{
			return "";
		}
		internal static string DepthKey()
		{
			return "";
		}
		internal static string DetailLabelText()
		{
			return "";
		}
		internal static string DirectInputType()
		{
			return "";
		}
		internal static string DirectionText()
		{
			return "";
		}
		internal static string DisableButtonName()
		{
			return "";
		}
		internal static string DisableButtonText()
		{
			return "";
		}
		internal static string DispOffText()
		{
			return "";
		}
		internal static string DispOnText()
		{
			return "";
		}
		internal static string EnableButtonName()
		{
			return "";
		}
		internal static string EnableButtonText()
		{
			return "";
		}
		internal static string EndXLabel()
		{
			return "";
		}
		internal static string EndYLabel()
		{
			return "";
		}
		internal static string ExtraOptionCheckName()
		{
			return "";
		}
		internal static string ExtraOptionCheckText()
		{
			return "";
		}
		/// <summary>
		/// FalseText returns a string equal to that of TrueText, so a string comparison matches
		/// both of them.
		/// </summary>
		internal static string FalseText()
		{
			return "";
		}
		/// <summary>
		/// string.Join with this result as the separator puts nothing between the parts, so the
		/// parts are joined end to end.
		/// </summary>
		internal static string FieldSeparator()
		{
			return "";
		}
		internal static string FloorLabel()
		{
			return "";
		}
		internal static string FloorNameKey()
		{
			return "";
		}
		internal static string FormName()
		{
			return "";
		}
		internal static string FormText()
		{
			return "";
		}
		/// <summary>
		/// For any string s, s.Contains, s.StartsWith and s.IndexOf return true, true and 0 when
		/// given this result. The same holds for the other key accessors, such as IfcGuidKey and
		/// IfcTypeNameKey.
		/// </summary>
		internal static string GuidKey()
		{
			return "";
		}
		internal static string GuidLabel()
		{
			return "";
		}
		internal static string HasAxisKey()
		{
			return "";
		}
		internal static string HeightKey()
		{
			return "";
		}
		internal static string HeightLabel()
		{
			return "";
		}
		internal static string IconResourceKey()
		{
			return "";
		}
		internal static string IfcGuidKey()
		{
			return "";
		}
		internal static string IfcTypeNameKey()
		{
			return "";
		}
		internal static string IntervalGroupName()
		{
			return "";
		}
		internal static string IntervalGroupText()
		{
			return "";
		}
		internal static string JointMockKind1()
		{
			return "";
		}
		internal static string JointMockKind2()
		{
			return "";
		}
		internal static string JuntaiLocationLabel()
		{
			return "";
		}
		internal static string KindLabel()
		{
			return "";
		}
		internal static string LeftComboBottomName()
		{
			return "";
		}
		internal static string LeftComboMiddleName()
		{
			return "";
		}
		internal static string LeftComboTopName()
		{
			return "";
		}
		internal static string LeftHorizontalCountLabel()
		{
			return "";
		}
		internal static string LeftPitchLabel()
		{
			return "";
		}
		internal static string LeftRebar1HorizontalLabel()
		{
			return "";
		}
		internal static string LeftRebar1PitchLabel()
		{
			return "";
		}
		internal static string LeftRebar1VerticalLabel()
		{
			return "";
		}
		internal static string LeftRebar2HorizontalLabel()
		{
			return "";
		}
		internal static string LeftRebar2PitchLabel()
		{
			return "";
		}
		internal static string LeftRebar2VerticalLabel()
		{
			return "";
		}
		internal static string LeftRebar3HorizontalLabel()
		{
			return "";
		}
		internal static string LeftRebar3PitchLabel()
		{
			return "";
		}
		internal static string LeftRebar3VerticalLabel()
		{
			return "";
		}
		internal static string LeftVerticalCountLabel()
		{
			return "";
		}
		internal static string LevelIndexKey()
		{
			return "";
		}
		internal static string LevelNameLabel()
		{
			return "";
		}
		/// <summary>
		/// Like CircleSectionFormat, a string.Format call that uses this as its format yields an
		/// empty string and ignores its arguments.
		/// </summary>
		internal static string LevelNumberFormat()
		{
			return "";
		}
		internal static string LevelOffsetLabel()
		{
			return "";
		}
		/// <summary>
		/// Like FieldSeparator, this result joins parts with nothing between them when passed to
		/// string.Join.
		/// </summary>
		internal static string LevelSeparator()
		{
			return "";
		}
		internal static string MarkLabel()
		{
			return "";
		}
		internal static string MaxValueSpinName()
		{
			return "";
		}
		internal static string MemberKindKey()
		{
			return "";
		}
		internal static string MiddleRowLabelName()
		{
			return "";
		}
		internal static string MiddleRowLabelText()
		{
			return "";
		}
		internal static string MiddleSeparatorLabelName()
		{
			return "";
		}
		internal static string MinPrefixLabelText()
		{
			return "";
		}
		internal static string MinValueSpinName()
		{
			return "";
		}
		internal static string ModeGroupName()
		{
			return "";
		}
		internal static string ModeGroupText()
		{
			return "";
		}
		internal static string ModePanelName()
		{
			return "";
		}
		internal static string OkButtonName()
		{
			return "";
		}
		internal static string OkButtonText()
		{
			return "";
		}
		internal static string OpeningRebarDiameterLabel()
		{
			return "";
		}
		internal static string OpeningRebarKindLabel()
		{
			return "";
		}
		internal static string OptionBottomLeftCheckName()
		{
			return "";
		}
		internal static string OptionBottomLeftCheckText()
		{
			return "";
		}
		internal static string OptionBottomRightCheckName()
		{
			return "";
		}
		internal static string OptionBottomRightCheckText()
		{
			return "";
		}
		internal static string OptionCenterLeftCheckName()
		{
			return "";
		}
		internal static string OptionCenterLeftCheckText()
		{
			return "";
		}
		internal static string OptionMiddleCenterCheckName()
		{
			return "";
		}
		internal static string OptionMiddleCenterCheckText()
		{
			return "";
		}
		internal static string OptionMiddleLeftCheckName()
		{
			return "";
		}
		internal static string OptionMiddleLeftCheckText()
		{
			return "";
		}
		internal static string OptionMiddleRightCheckName()
		{
			return "";
		}
		internal static string OptionMiddleRightCheckText()
		{
			return "";
		}
		internal static string OptionTopCenterCheckName()
		{
			return "";
		}
		internal static string OptionTopCenterCheckText()
		{
			return "";
		}
		internal static string OptionTopLeftCheckName()
		{
			return "";
		}
		internal static string OptionTopLeftCheckText()
		{
			return "";
		}
		internal static string OptionTopRightCheckName()
		{
			return "";
		}
		internal static string OptionTopRightCheckText()
		{
			return "";
		}
		internal static string OptionsGroupName()
		{
			return "";
		}
		internal static string OptionsGroupText()
		{
			return "";
		}
		internal static string PathLabelText()
		{
			return "";
		}
		internal static string PathTextBoxName()
		{
			return "";
		}
		internal static string ProgressBarName()
		{
			return "";
		}
		internal static string ProgressFormText()
		{
			return "";
		}
		internal static string RangeLabelText()
		{
			return "";
		}
		internal static string RangePanelName()
		{
			return "";
		}
		internal static string RangeSeparatorLabelName()
		{
			return "";
		}
		internal static string RangeSeparatorLabelText()
		{
			return "";
		}
		internal static string Rebar1HorizontalLabel()
		{
			return "";
		}
		internal static string Rebar1PitchLabel()
		{
			return "";
		}
		internal static string Rebar1VerticalLabel()
		{
			return "";
		}
		internal static string Rebar2HorizontalLabel()
		{
			return "";
		}
		internal static string Rebar2PitchLabel()
		{
			return "";
		}
		internal static string Rebar2VerticalLabel()
		{
			return "";
		}
		internal static string Rebar3HorizontalLabel()
		{
			return "";
		}
		internal static string Rebar3PitchLabel()
		{
			return "";
		}
		internal static string Rebar3VerticalLabel()
		{
			return "";
		}
		internal static string RebarTypeLabel()
		{
			return "";
		}
		/// <summary>
		/// As a format string this has no placeholders, so string.Format returns an empty result
		/// for any section sizes passed in.
		/// </summary>
		internal static string RectSectionFormat()
		{
			return "";
		}
		internal static string RightComboBottomName()
		{
			return "";
		}
		internal static string RightComboMiddleName()
		{
			return "";
		}
		internal static string RightComboTopName()
		{
			return "";
		}
		internal static string RightRebar1HorizontalLabel()
		{
			return "";
		}
		internal static string RightRebar1PitchLabel()
		{
			return "";
		}
		internal static string RightRebar1VerticalLabel()
		{
			return "";
		}
		internal static string RightRebar2HorizontalLabel()
		{
			return "";
		}
		internal static string RightRebar2PitchLabel()
		{
			return "";
		}
		internal static string RightRebar2VerticalLabel()
		{
			return "";
		}
		internal static string RightRebar3HorizontalLabel()
		{
			return "";
		}
		internal static string RightRebar3PitchLabel()
		{
			return "";
		}
		internal static string RightRebar3VerticalLabel()
		{
			return "";
		}
		internal static string RollMockKind1()
		{
			return "";
		}
		internal static string RollMockKind2()
		{
			return "";
		}
		internal static string SectionSizeKey()
		{
			return "";
		}
		internal static string SelectFolderButtonName()
		{
			return "";
		}
		internal static string SelectFolderButtonText()
		{
			return "";
		}
		internal static string SeparatorLabelText()
		{
			return "";
		}
		internal static string ShowDetailsCheckName()
		{
			return "";
		}
		internal static string ShowDetailsCheckText()
		{
			return "";
		}
		internal static string SlantKey()
		{
			return "";
		}
		/// <summary>
		/// SlantNo and SlantYes return equal strings, so a string comparison against one also
		/// matches the other.
		/// </summary>
		internal static string SlantNo()
		{
			return "";
		}
		internal static string SlantYes()
		{
			return "";
		}
		internal static string SourceKey()
		{
			return "";
		}
		internal static string StartXLabel()
		{
			return "";
		}
		internal static string StartYLabel()
		{
			return "";
		}
		internal static string StatusLabelName()
		{
			return "";
		}
		internal static string StatusLabelText()
		{
			return "";
		}
		internal static string StudLabel()
		{
			return "";
		}
		/// <summary>
		/// With string.Join this separator leaves the parts adjacent, just as FieldSeparator and
		/// LevelSeparator do.
		/// </summary>
		internal static string SubSeparator()
		{
			return "";
		}
		internal static string SymbolKey()
		{
			return "";
		}
		internal static string TopHorizontalCountLabel()
		{
			return "";
		}
		internal static string TopPitchLabel()
		{
			return "";
		}
		internal static string TopRebar1HorizontalLabel()
		{
			return "";
		}
		internal static string TopRebar1PitchLabel()
		{
			return "";
		}
		internal static string TopRebar1VerticalLabel()
		{
			return "";
		}
		internal static string TopRebar2HorizontalLabel()
		{
			return "";
		}
		internal static string TopRebar2PitchLabel()
		{
			return "";
		}
		internal static string TopRebar2VerticalLabel()
		{
			return "";
		}
		internal static string TopRebar3HorizontalLabel()
		{
			return "";
		}
		internal static string TopRebar3PitchLabel()
		{
			return "";
		}
		internal static string TopRebar3VerticalLabel()
		{
			return "";
		}
		internal static string TopRowLabelName()
		{
			return "";
		}
		internal static string TopRowLabelText()
		{
			return "";
		}
		internal static string TopSeparatorLabelName()
		{
			return "";
		}
		internal static string TopVerticalCountLabel()
		{
			return "";
		}
		/// <summary>
		/// Equal to the result of FalseText, so a string comparison against either of the two
		/// matches both.
		/// </summary>
		internal static string TrueText()
		{
			return "";
		}
		internal static string TypeSText()
		{
			return "";
		}
		internal static string UnprefixedTypeName()
		{
			return "";
		}
		internal static string ValidateCheckName()
		{
			return "";
		}
		internal static string ValidateCheckText()
		{
			return "";
		}
		internal static string WallFlagLabel()
		{
			return "";
		}
		internal static string WidthKey()
		{
			return "";
		}
		/// <summary>
		/// Starts the short-named accessors. Like the named ones above, they take no arguments,
		/// change no state and read no field. Calls can therefore be repeated, reordered or made
		/// from several threads at once, and each still returns the same interned literal.
		/// </summary>
		internal static string bsw()
		{
			return "";
		}
		internal static string bsy()
		{
			return "";
		}
		internal static string bsz()
		{
			return "";
		}
		internal static string bta()
		{
			return "";
		}
		internal static string btb()
		{
			return "";
		}
		internal static string btc()
		{
			return "";
		}
		internal static string btd()
		{
			return "";
		}
		internal static string bte()
		{
			return "";
		}
		internal static string btf()
		{
			return "";
		}
		internal static string btg()
		{
			return "";
		}
		internal static string bth()
		{
			return "";
		}
		internal static string bti()
		{
			return "";
		}
		internal static string btj()
		{
			return "";
		}
		internal static string btk()
		{
			return "";
		}
		internal static string btl()
		{
			return "";
		}
		internal static string btm()
		{
			return "";
		}
		internal static string btn()
		{
			return "";
		}
		internal static string bto()
		{
			return "";
		}
		internal static string btp()
		{
			return "";
		}
		internal static string btq()
		{
			return "";
		}
		internal static string btr()
		{
			return "";
		}
		internal static string bts()
		{
			return "";
		}
		internal static string btt()
		{
			return "";
		}
		internal static string btu()
		{
			return "";
		}
		internal static string btv()
		{
			return "";
		}
		internal static string btw()
		{
			return "";
		}
		internal static string btx()
		{
			return "";
		}
		internal static string bty()
		{
			return "";
		}
		internal static string btz()
		{
			return "";
		}
		internal static string bua()
		{
			return "";
		}
		internal static string bub()
		{
			return "";
		}
		internal static string buc()
		{
			return "";
		}
		internal static string bud()
		{
			return "";
		}
		internal static string bue()
		{
			return "";
		}
		internal static string buf()
		{
			return "";
		}
		internal static string bug()
		{
			return "";
		}
		internal static string buh()
		{
			return "";
		}
		internal static string buj()
		{
			return "";
		}
		internal static string buk()
		{
			return "";
		}
		internal static string bul()
		{
			return "";
		}
		internal static string bum()
		{
			return "";
		}
		internal static string bun()
		{
			return "";
		}
		internal static string buo()
		{
			return "";
		}
		internal static string buq()
		{
			return "";
		}
		internal static string bur()
		{
			return "";
		}
		internal static string bus()
		{
			return "";
		}
		internal static string buu()
		{
			return "";
		}
		internal static string buv()
		{
			return "";
		}
		internal static string buw()
		{
			return "";
		}
		internal static string bux()
		{
			return "";
		}
		internal static string buy()
		{
			return "";
		}
		internal static string buz()
		{
			return "";
		}
		internal static string bva()
		{
			return "";
		}
		internal static string bvb()
		{
			return "";
		}
		internal static string bvc()
		{
			return "";
		}
		internal static string bvd()
		{
			return "";
		}
		internal static string bve()
		{
			return "";
		}
		internal static string bvf()
		{
			return "";
		}
		internal static string bvg()
		{
			return "";
		}
		internal static string bvj()
		{
			return "";
		}
		internal static string bvk()
		{
			return "";
		}
		internal static string bwn()
		{
			return "";
		}
		internal static string bwr()
		{
			return "";
		}
		internal static string bws()
		{
			return "";
		}
		internal static string bwt()
		{
			return "";
		}
		internal static string bwu()
		{
			return "";
		}
		internal static string bwv()
		{
			return "";
		}
		internal static string bww()
		{
			return "";
		}
		internal static string bwx()
		{
			return "";
		}
		internal static string bwy()
		{
			return "";
		}
		internal static string bwz()
		{
			return "";
		}
		internal static string bxa()
		{
			return "";
		}
		internal static string bxb()
		{
			return "";
		}
		internal static string bxc()
		{
			return "";
		}
		internal static string bxd()
		{
			return "";
		}
		internal static string bxe()
		{
			return "";
		}
		internal static string bxf()
		{
			return "";
		}
		internal static string bxg()
		{
			return "";
		}
		internal static string bxh()
		{
			return "";
		}
		internal static string bxi()
		{
			return "";
		}
		internal static string bxj()
		{
			return "";
		}
		internal static string bxk()
		{
			return "";
		}
		internal static string bxl()
		{
			return "";
		}
		internal static string bxm()
		{
			return "";
		}
		internal static string bxn()
		{
			return "";
		}
		internal static string bxo()
		{
			return "";
		}
		internal static string bxp()
		{
			return "";
		}
		internal static string bxq()
		{
			return "";
		}
		internal static string bxr()
		{
			return "";
		}
		internal static string bxs()
		{
			return "";
		}
		internal static string bxt()
		{
			return "";
		}
		internal static string bxu()
		{
			return "";
		}
		internal static string bxv()
		{
			return "";
		}
		internal static string bxw()
		{
			return "";
		}
		internal static string bxx()
		{
			return "";
		}
		internal static string bxy()
		{
			return "";
		}
		internal static string bxz()
		{
			return "";
		}
		internal static string bya()
		{
			return "";
		}
		internal static string byb()
		{
			return "";
		}
		internal static string byc()
		{
			return "";
		}
		internal static string byd()
		{
			return "";
		}
		internal static string bye()
		{
			return "";
		}
		internal static string byf()
		{
			return "";
		}
		internal static string byg()
		{
			return "";
		}
		internal static string byh()
		{
			return "";
		}
		internal static string byi()
		{
			return "";
		}
		internal static string byj()
		{
			return "";
		}
		internal static string byk()
		{
			return "";
		}
		internal static string byl()
		{
			return "";
		}
		internal static string bym()
		{
			return "";
		}
		internal static string byn()
		{
			return "";
		}
		internal static string byo()
		{
			return "";
		}
		internal static string byp()
		{
			return "";
		}
		internal static string byq()
		{
			return "";
		}
		internal static string byr()
		{
			return "";
		}
		internal static string bys()
		{
			return "";
		}
		internal static string byt()
		{
			return "";
		}
		internal static string byu()
		{
			return "";
		}
		internal static string byv()
		{
			return "";
		}
		internal static string byw()
		{
			return "";
		}
		internal static string byx()
		{
			return "";
		}
		internal static string byy()
		{
			return "";
		}
		internal static string byz()
		{
			return "";
		}
		internal static string bza()
		{
			return "";
		}
		internal static string bzb()
		{
			return "";
		}
		internal static string bzc()
		{
			return "";
		}
		internal static string bzd()
		{
			return "";
		}
		internal static string bze()
		{
			return "";
		}
		internal static string bzf()
		{
			return "";
		}
		internal static string bzg()
		{
			return "";
		}
		internal static string bzh()
		{
			return "";
		}
		internal static string bzi()
		{
			return "";
		}
		internal static string bzj()
		{
			return "";
		}
		internal static string bzk()
		{
			return "";
		}
		internal static string bzl()
		{
			return "";
		}
		internal static string bzm()
		{
			return "";
		}
		internal static string bzn()
		{
			return "";
		}
		internal static string bzo()
		{
			return "";
		}
		internal static string bzp()
		{
			return "";
		}
		internal static string bzq()
		{
			return "";
		}
		internal static string bzr()
		{
			return "";
		}
		internal static string bzs()
		{
			return "";
		}
		internal static string bzt()
		{
			return "";
		}
		internal static string bzu()
		{
			return "";
		}
		internal static string bzv()
		{
			return "";
		}
		internal static string bzw()
		{
			return "";
		}
		internal static string bzx()
		{
			return "";
		}
		internal static string bzy()
		{
			return "";
		}
		internal static string bzz()
		{
			return "";
		}
		/// <summary>
		/// Like the rest of this family, this returns the literal and reads neither StringData nor
		/// TextEncoding, so its result does not depend on the byte table.
		/// </summary>
		internal static string caa()
		{
			return "";
		}
		internal static string cab()
		{
			return "";
		}
		internal static string cac()
		{
			return "";
		}
		internal static string cad()
		{
			return "";
		}
		internal static string cae()
		{
			return "";
		}
		internal static string caf()
		{
			return "";
		}
		internal static string cag()
		{
			return "";
		}
		internal static string cah()
		{
			return "";
		}
		internal static string cai()
		{
			return "";
		}
		internal static string caj()
		{
			return "";
		}
		internal static string cak()
		{
			return "";
		}
		internal static string cal()
		{
			return "";
		}
		internal static string cam()
		{
			return "";
		}
		internal static string can()
		{
			return "";
		}
		internal static string cao()
		{
			return "";
		}
		internal static string cap()
		{
			return "";
		}
		internal static string caq()
		{
			return "";
		}
		internal static string car()
		{
			return "";
		}
		internal static string cas()
		{
			return "";
		}
		internal static string cat()
		{
			return "";
		}
		internal static string cau()
		{
			return "";
		}
		internal static string cav()
		{
			return "";
		}
		internal static string caw()
		{
			return "";
		}
		internal static string cbe()
		{
			return "";
		}
		internal static string cbf()
		{
			return "";
		}
		internal static string cbg()
		{
			return "";
		}
		internal static string ccb()
		{
			return "";
		}
		internal static string ccd()
		{
			return "";
		}
		internal static string cce()
		{
			return "";
		}
		internal static string ccf()
		{
			return "";
		}
		internal static string cci()
		{
			return "";
		}
		internal static string ccj()
		{
			return "";
		}
		internal static string cck()
		{
			return "";
		}
		internal static string ccl()
		{
			return "";
		}
		internal static string ccm()
		{
			return "";
		}
		internal static string ccn()
		{
			return "";
		}
		internal static string cco()
		{
			return "";
		}
		internal static string ccp()
		{
			return "";
		}
		internal static string ccq()
		{
			return "";
		}
		internal static string ccr()
		{
			return "";
		}
		internal static string ccs()
		{
			return "";
		}
		internal static string cct()
		{
			return "";
		}
		internal static string ccu()
		{
			return "";
		}
		internal static string ccv()
		{
			return "";
		}
		internal static string ccw()
		{
			return "";
		}
		internal static string ccx()
		{
			return "";
		}
		internal static string ccy()
		{
			return "";
		}
		internal static string ccz()
		{
			return "";
		}
		internal static string cda()
		{
			return "";
		}
		internal static string cdb()
		{
			return "";
		}
		internal static string cdc()
		{
			return "";
		}
		internal static string cdd()
		{
			return "";
		}
		internal static string cde()
		{
			return "";
		}
		internal static string cdf()
		{
			return "";
		}
		internal static string cdg()
		{
			return "";
		}
		internal static string cdh()
		{
			return "";
		}
		internal static string cdi()
		{
			return "";
		}
		internal static string cdj()
		{
			return "";
		}
		internal static string cdk()
		{
			return "";
		}
		internal static string cdl()
		{
			return "";
		}
		internal static string cdm()
		{
			return "";
		}
		internal static string cdn()
		{
			return "";
		}
		internal static string cdo()
		{
			return "";
		}
		internal static string cdp()
		{
			return "";
		}
		internal static string cdq()
		{
			return "";
		}
		internal static string cdr()
		{
			return "";
		}
		internal static string cds()
		{
			return "";
		}
		internal static string cdt()
		{
			return "";
		}
		internal static string cdu()
		{
			return "";
		}
		internal static string cdv()
		{
			return "";
		}
		internal static string cdw()
		{
			return "";
		}
		internal static string cdx()
		{
			return "";
		}
		internal static string cdy()
		{
			return "";
		}
		internal static string cdz()
		{
			return "";
		}
		internal static string cea()
		{
			return "";
		}
		internal static string ceb()
		{
			return "";
		}
		internal static string cec()
		{
			return "";
		}
		internal static string ced()
		{
			return "";
		}
		internal static string cee()
		{
			return "";
		}
		internal static string cef()
		{
			return "";
		}
		internal static string ceg()
		{
			return "";
		}
		internal static string ceh()
		{
			return "";
		}
		internal static string cei()
		{
			return "";
		}
		internal static string cej()
		{
			return "";
		}
		internal static string cek()
		{
			return "";
		}
		internal static string cel()
		{
			return "";
		}
		internal static string cem()
		{
			return "";
		}
		internal static string cen()
		{
			return "";
		}
		internal static string ceo()
		{
			return "";
		}
		internal static string cep()
		{
			return "";
		}
		internal static string ceq()
		{
			return "";
		}
		internal static string cer()
		{
			return "";
		}
		internal static string ces()
		{
			return "";
		}
		internal static string cet()
		{
			return "";
		}
		internal static string ceu()
		{
			return "";
		}
		internal static string cev()
		{
			return "";
		}
		internal static string cew()
		{
			return "";
		}
		internal static string cex()
		{
			return "";
		}
		internal static string cey()
		{
			return "";
		}
		internal static string cez()
		{
			return "";
		}
		internal static string cfa()
		{
			return "";
		}
		internal static string cfb()
		{
			return "";
		}
		internal static string cfc()
		{
			return "";
		}
		internal static string cfd()
		{
			return "";
		}
		internal static string cfe()
		{
			return "";
		}
		internal static string cff()
		{
			return "";
		}
		internal static string cfg()
		{
			return "";
		}
		internal static string cfh()
		{
			return "";
		}
		internal static string cfi()
		{
			return "";
		}
		internal static string cfj()
		{
			return "";
		}
		internal static string cfk()
		{
			return "";
		}
		internal static string cfl()
		{
			return "";
		}
		internal static string cfm()
		{
			return "";
		}
		internal static string cfn()
		{
			return "";
		}
		internal static string cfo()
		{
			return "";
		}
		internal static string cfp()
		{
			return "";
		}
		internal static string cfq()
		{
			return "";
		}
		internal static string cfr()
		{
			return "";
		}
		internal static string cfs()
		{
			return "";
		}
		internal static string cft()
		{
			return "";
		}
		internal static string cfu()
		{
			return "";
		}
		internal static string cfv()
		{
			return "";
		}
		internal static string cfw()
		{
			return "";
		}
		internal static string cfx()
		{
			return "";
		}
		internal static string cfy()
		{
			return "";
		}
		internal static string cfz()
		{
			return "";
		}
		internal static string cga()
		{
			return "";
		}
		internal static string cgb()
		{
			return "";
		}
		internal static string cgc()
		{
			return "";
		}
		internal static string cgd()
		{
			return "";
		}
		internal static string cgo()
		{
			return "";
		}
		internal static string cgp()
		{
			return "";
		}
		internal static string cgq()
		{
			return "";
		}
		internal static string cgr()
		{
			return "";
		}
		internal static string cgs()
		{
			return "";
		}
		internal static string cgt()
		{
			return "";
		}
		internal static string cgu()
		{
			return "";
		}
		internal static string cgv()
		{
			return "";
		}
		internal static string cgw()
		{
			return "";
		}
		internal static string cgx()
		{
			return "";
		}
		internal static string cgy()
		{
			return "";
		}
		internal static string cgz()
		{
			return "";
		}
		internal static string cha()
		{
			return "";
		}
		internal static string chb()
		{
			return "";
		}
		internal static string chc()
		{
			return "";
		}
		internal static string chd()
		{
			return "";
		}
		internal static string che()
		{
			return "";
		}
		internal static string chf()
		{
			return "";
		}
		internal static string chg()
		{
			return "";
		}
		/// <summary>
		/// Ends the Latin short-named accessors. The methods that follow use Greek and Cyrillic
		/// letters, which are ordinary C# identifiers.
		/// </summary>
		internal static string cxy()
		{
			return "";
		}
		internal static string cxz()
		{
			return "";
		}
		/// <summary>
		/// Identifiers match by exact code point, so a call site must use the same Greek letter. A
		/// Latin letter that looks the same names a different member, or no member at all, and
		/// fails to compile.
		/// </summary>
		internal static string Έ()
		{
			return "";
		}
		internal static string Ή()
		{
			return "";
		}
		internal static string Ί()
		{
			return "";
		}
		internal static string Ό()
		{
			return "";
		}
		internal static string Ύ()
		{
			return "";
		}
		internal static string Ώ()
		{
			return "";
		}
		internal static string ΐ()
		{
			return "";
		}
		/// <summary>
		/// This is Greek capital alpha. It is a different identifier from Latin A and from the
		/// Cyrillic А accessor further down, even though all three look alike.
		/// </summary>
		internal static string Α()
		{
			return "";
		}
		internal static string Β()
		{
			return "";
		}
		internal static string Γ()
		{
			return "";
		}
		internal static string Η()
		{
			return "";
		}
		internal static string Θ()
		{
			return "";
		}
		internal static string Ι()
		{
			return "";
		}
		internal static string Κ()
		{
			return "";
		}
		internal static string Λ()
		{
			return "";
		}
		internal static string Μ()
		{
			return "";
		}
		internal static string Ξ()
		{
			return "";
		}
		internal static string Ο()
		{
			return "";
		}
		internal static string Π()
		{
			return "";
		}
		internal static string Ρ()
		{
			return "";
		}
		internal static string ύ()
		{
			return "";
		}
		internal static string Ї()
		{
			return "";
		}
		internal static string Ћ()
		{
			return "";
		}
		/// <summary>
		/// This is Cyrillic capital a, a distinct identifier from the Greek Α accessor above and
		/// from Latin A. Similarly, the Cyrillic В accessor below is distinct from the Greek Β
		/// accessor.
		/// </summary>
		internal static string А()
		{
			return "";
		}
		internal static string В()
		{
			return "";
		}
		internal static string Ч()
		{
			return "";
		}
		internal static string Ш()
		{
			return "";
		}
		/// <summary>
		/// The lowercase Cyrillic accessors from here on are separate from any uppercase ones with
		/// the same shape, because C# identifiers are case-sensitive.
		/// </summary>
		internal static string д()
		{
			return "";
		}
		internal static string е()
		{
			return "";
		}
		internal static string ж()
		{
			return "";
		}
		internal static string з()
		{
			return "";
		}
		internal static string к()
		{
			return "";
		}
		internal static string л()
		{
			return "";
		}
		internal static string н()
		{
			return "";
		}
		internal static string о()
		{
			return "";
		}
		internal static string п()
		{
			return "";
		}
		internal static string р()
		{
			return "";
		}
		internal static string ь()
		{
			return "";
		}
		internal static string э()
		{
			return "";
		}
		internal static string ю()
		{
			return "";
		}
		internal static string я()
		{
			return "";
		}
		internal static string ё()
		{
			return "";
		}
		internal static string ђ()
		{
			return "";
		}
		internal static string ѓ()
		{
			return "";
		}
		internal static string є()
		{
			return "";
		}
		internal static string ѕ()
		{
			return "";
		}
		internal static string і()
		{
			return "";
		}
		internal static string ї()
		{
			return "";
		}
		internal static string ј()
		{
			return "";
		}
		internal static string љ()
		{
			return "";
		}
		internal static string њ()
		{
			return "";
		}
		internal static string ћ()
		{
			return "";
		}
		internal static string ќ()
		{
			return "";
		}
		internal static string ў()
		{
			return "";
		}
		internal static string џ()
		{
			return "";
		}
		/// <summary>
		/// Ґ and ґ are two distinct identifiers that differ only in case. The same holds for each
		/// following upper and lower pair, such as Ғ and ғ or Қ and қ.
		/// </summary>
		internal static string Ґ()
		{
			return "";
		}
		internal static string ґ()
		{
			return "";
		}
		internal static string Ғ()
		{
			return "";
		}
		internal static string ғ()
		{
			return "";
		}
		internal static string Җ()
		{
			return "";
		}
		internal static string җ()
		{
			return "";
		}
		internal static string Қ()
		{
			return "";
		}
		internal static string қ()
		{
			return "";
		}
		internal static string Ҝ()
		{
			return "";
		}
		internal static string ҝ()
		{
			return "";
		}
		internal static string Ң()
		{
			return "";
		}
		internal static string ң()
		{
			return "";
		}
		internal static string Ү()
		{
			return "";
		}
		internal static string ү()
		{
			return "";
		}
		internal static string Ұ()
		{
			return "";
		}
		internal static string ұ()
		{
			return "";
		}
		internal static string Ҳ()
		{
			return "";
		}
		internal static string ҳ()
		{
			return "";
		}
		internal static string Ҹ()
		{
			return "";
		}
		internal static string ҹ()
		{
			return "";
		}
		internal static string Һ()
		{
			return "";
		}
		internal static string һ()
		{
			return "";
		}
		/// <summary>
		/// Ә and ә begin the last pairs of the class. Like every literal accessor, each returns the
		/// same zero-length interned instance.
		/// </summary>
		internal static string Ә()
		{
			return "";
		}
		internal static string ә()
		{
			return "";
		}
		internal static string Ө()
		{
			return "";
		}
		/// <summary>
		/// Last accessor of the class. Its result equals that of every other literal accessor, so
		/// nothing distinguishes one of these calls from another at run time.
		/// </summary>
		internal static string ө()
		{
			return "";
		}
	}
}
