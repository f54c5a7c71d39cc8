/*
 * Returns fixed text by decoding byte ranges from one shared array. Each parameterless static
 * method passes StringData, a start offset and a byte count to TextEncoding.GetString and returns
 * the result. Nothing here caches, so each call decodes its range again. The ranges are not in
 * offset order, and many overlap or sit back to back, so the layout of StringData and these
 * offset/count pairs must be changed together. The highest end reached is 31222 (Fragment209:
 * 31202 + 20), so StringData must be at least that long for every range to lie inside it.
 */
using System.Text;

namespace BeamExport
{
	internal sealed partial class StringTable
	{
		/// <summary>
		/// Each range is half-open, [offset, offset + count): this one covers bytes 3910 through
		/// 4093. Fragment001 to Fragment010 each take 184 bytes and Fragment011 to Fragment018 each
		/// take 186. These are the longest ranges in the table, and their offsets are scattered.
		/// </summary>
		internal static string Fragment001()
		{
			return TextEncoding.GetString(StringData, 3910, 184);
		}
		/// <summary>
		/// Covers 622..805. Fragment299 ends at 622 and Fragment174 starts at 806, so the three
		/// ranges run back to back. Moving this offset or lengthening the count would take in bytes
		/// that those neighbours also decode.
		/// </summary>
		internal static string Fragment002()
		{
			return TextEncoding.GetString(StringData, 622, 184);
		}
		/// <summary>
		/// Ends at 3608 (3424 + 184), which is exactly where Fragment116 begins.
		/// </summary>
		internal static string Fragment003()
		{
			return TextEncoding.GetString(StringData, 3424, 184);
		}
		/// <summary>
		/// Begins at 25734, where Fragment277 (25726 + 8) ends, so the two ranges touch.
		/// </summary>
		internal static string Fragment004()
		{
			return TextEncoding.GetString(StringData, 25734, 184);
		}
		/// <summary>
		/// Ends at 21290 (21106 + 184), the offset Fragment029 starts from.
		/// </summary>
		internal static string Fragment005()
		{
			return TextEncoding.GetString(StringData, 21106, 184);
		}
		internal static string Fragment006()
		{
			return TextEncoding.GetString(StringData, 19122, 184);
		}
		internal static string Fragment007()
		{
			return TextEncoding.GetString(StringData, 10862, 184);
		}
		internal static string Fragment008()
		{
			return TextEncoding.GetString(StringData, 13812, 184);
		}
		internal static string Fragment009()
		{
			return TextEncoding.GetString(StringData, 20124, 184);
		}
		internal static string Fragment010()
		{
			return TextEncoding.GetString(StringData, 7742, 184);
		}
		internal static string Fragment011()
		{
			return TextEncoding.GetString(StringData, 12492, 186);
		}
		internal static string Fragment012()
		{
			return TextEncoding.GetString(StringData, 1576, 186);
		}
		internal static string Fragment013()
		{
			return TextEncoding.GetString(StringData, 13422, 186);
		}
		/// <summary>
		/// Ends at 26954 (26768 + 186), where Fragment121 starts. Fragment121 ends at 27024 (26954
		/// + 70), where Fragment271 starts, so the three form one contiguous run from 26768 to
		/// 27031.
		/// </summary>
		internal static string Fragment014()
		{
			return TextEncoding.GetString(StringData, 26768, 186);
		}
		internal static string Fragment015()
		{
			return TextEncoding.GetString(StringData, 23572, 186);
		}
		/// <summary>
		/// Ends at 20612 (20426 + 186), the start of Fragment031.
		/// </summary>
		internal static string Fragment016()
		{
			return TextEncoding.GetString(StringData, 20426, 186);
		}
		internal static string Fragment017()
		{
			return TextEncoding.GetString(StringData, 16948, 186);
		}
		internal static string Fragment018()
		{
			return TextEncoding.GetString(StringData, 14866, 186);
		}
		/// <summary>
		/// Fragment019 and Fragment020 take 18 bytes each, at 17926 and 17620. Their ranges do not
		/// touch each other.
		/// </summary>
		internal static string Fragment019()
		{
			return TextEncoding.GetString(StringData, 17926, 18);
		}
		internal static string Fragment020()
		{
			return TextEncoding.GetString(StringData, 17620, 18);
		}
		internal static string Fragment021()
		{
			return TextEncoding.GetString(StringData, 5660, 38);
		}
		/// <summary>
		/// Starts at 15924, the end of Fragment047 (15892 + 32).
		/// </summary>
		internal static string Fragment022()
		{
			return TextEncoding.GetString(StringData, 15924, 20);
		}
		/// <summary>
		/// Starts at 15204, where Fragment293 (15196 + 8) ends. Fragment293 in turn starts where
		/// Fragment098 (15168 + 28) ends, so Fragment098, Fragment293 and this method cover
		/// 15168..15237 without a gap.
		/// </summary>
		internal static string Fragment023()
		{
			return TextEncoding.GetString(StringData, 15204, 34);
		}
		/// <summary>
		/// Covers 22364..22375. Fragment184 (22348 + 16) ends where this begins, and Fragment088
		/// begins at 22376, right after this ends.
		/// </summary>
		internal static string Fragment024()
		{
			return TextEncoding.GetString(StringData, 22364, 12);
		}
		/// <summary>
		/// Starts at 22258, just past Fragment289's four bytes at 22254..22257.
		/// </summary>
		internal static string Fragment025()
		{
			return TextEncoding.GetString(StringData, 22258, 12);
		}
		/// <summary>
		/// Starts at 30884, where Fragment119 (30828 + 56) ends.
		/// </summary>
		internal static string Fragment026()
		{
			return TextEncoding.GetString(StringData, 30884, 14);
		}
		/// <summary>
		/// Ends at 29848, the offset Fragment241 starts from.
		/// </summary>
		internal static string Fragment027()
		{
			return TextEncoding.GetString(StringData, 29834, 14);
		}
		internal static string Fragment028()
		{
			return TextEncoding.GetString(StringData, 21436, 12);
		}
		internal static string Fragment029()
		{
			return TextEncoding.GetString(StringData, 21290, 12);
		}
		/// <summary>
		/// Starts at 11184, the end of Fragment059 (11158 + 26).
		/// </summary>
		internal static string Fragment030()
		{
			return TextEncoding.GetString(StringData, 11184, 12);
		}
		internal static string Fragment031()
		{
			return TextEncoding.GetString(StringData, 20612, 14);
		}
		/// <summary>
		/// Ends at 19998 (19984 + 14), where Fragment092 begins.
		/// </summary>
		internal static string Fragment032()
		{
			return TextEncoding.GetString(StringData, 19984, 14);
		}
		/// <summary>
		/// Ends at 6350 (6338 + 12), where Fragment065 begins.
		/// </summary>
		internal static string Fragment033()
		{
			return TextEncoding.GetString(StringData, 6338, 12);
		}
		/// <summary>
		/// Ends at 19438, where Fragment165 begins.
		/// </summary>
		internal static string Fragment034()
		{
			return TextEncoding.GetString(StringData, 19424, 14);
		}
		/// <summary>
		/// Starts at 19096, the end of Fragment224 (19064 + 32).
		/// </summary>
		internal static string Fragment035()
		{
			return TextEncoding.GetString(StringData, 19096, 14);
		}
		internal static string Fragment036()
		{
			return TextEncoding.GetString(StringData, 23826, 16);
		}
		/// <summary>
		/// Sits in the run 18308..18365: Fragment231 ends at 18340 where this starts, and this ends
		/// at 18356 where Fragment325 starts.
		/// </summary>
		internal static string Fragment037()
		{
			return TextEncoding.GetString(StringData, 18340, 16);
		}
		internal static string Fragment038()
		{
			return TextEncoding.GetString(StringData, 3890, 14);
		}
		internal static string Fragment039()
		{
			return TextEncoding.GetString(StringData, 18034, 14);
		}
		internal static string Fragment040()
		{
			return TextEncoding.GetString(StringData, 17798, 14);
		}
		/// <summary>
		/// Sits between Fragment076 (10320..10349) and Fragment220 (10366..10459), touching both,
		/// so the three cover 10320..10459 without a gap.
		/// </summary>
		internal static string Fragment041()
		{
			return TextEncoding.GetString(StringData, 10350, 16);
		}
		/// <summary>
		/// Starts at 11706, where the 46-byte Fragment101 ends.
		/// </summary>
		internal static string Fragment042()
		{
			return TextEncoding.GetString(StringData, 11706, 16);
		}
		/// <summary>
		/// Ends at 13230 (13216 + 14), where Fragment148 begins.
		/// </summary>
		internal static string Fragment043()
		{
			return TextEncoding.GetString(StringData, 13216, 14);
		}
		internal static string Fragment044()
		{
			return TextEncoding.GetString(StringData, 7382, 4);
		}
		internal static string Fragment045()
		{
			return TextEncoding.GetString(StringData, 8510, 14);
		}
		/// <summary>
		/// Ends at 13034, where Fragment158 starts. Fragment158 ends at 13084, where Fragment264
		/// starts, giving a run from 13010 to 13087.
		/// </summary>
		internal static string Fragment046()
		{
			return TextEncoding.GetString(StringData, 13010, 24);
		}
		internal static string Fragment047()
		{
			return TextEncoding.GetString(StringData, 15892, 32);
		}
		internal static string Fragment048()
		{
			return TextEncoding.GetString(StringData, 15510, 14);
		}
		internal static string Fragment049()
		{
			return TextEncoding.GetString(StringData, 12260, 24);
		}
		internal static string Fragment050()
		{
			return TextEncoding.GetString(StringData, 16768, 24);
		}
		internal static string Fragment051()
		{
			return TextEncoding.GetString(StringData, 31178, 24);
		}
		internal static string Fragment052()
		{
			return TextEncoding.GetString(StringData, 8908, 38);
		}
		internal static string Fragment053()
		{
			return TextEncoding.GetString(StringData, 5162, 26);
		}
		internal static string Fragment054()
		{
			return TextEncoding.GetString(StringData, 21338, 26);
		}
		internal static string Fragment055()
		{
			return TextEncoding.GetString(StringData, 6456, 32);
		}
		internal static string Fragment056()
		{
			return TextEncoding.GetString(StringData, 12436, 26);
		}
		internal static string Fragment057()
		{
			return TextEncoding.GetString(StringData, 28958, 26);
		}
		internal static string Fragment058()
		{
			return TextEncoding.GetString(StringData, 14028, 32);
		}
		internal static string Fragment059()
		{
			return TextEncoding.GetString(StringData, 11158, 26);
		}
		/// <summary>
		/// Ends at 5358 (5302 + 56), where Fragment128 starts. Fragment128 ends at 5398, where
		/// Fragment235 starts.
		/// </summary>
		internal static string Fragment060()
		{
			return TextEncoding.GetString(StringData, 5302, 56);
		}
		internal static string Fragment061()
		{
			return TextEncoding.GetString(StringData, 21776, 48);
		}
		internal static string Fragment062()
		{
			return TextEncoding.GetString(StringData, 8966, 50);
		}
		/// <summary>
		/// Ends at 8072 (8018 + 54), where the 94-byte Fragment232 begins.
		/// </summary>
		internal static string Fragment063()
		{
			return TextEncoding.GetString(StringData, 8018, 54);
		}
		internal static string Fragment064()
		{
			return TextEncoding.GetString(StringData, 7274, 46);
		}
		internal static string Fragment065()
		{
			return TextEncoding.GetString(StringData, 6350, 48);
		}
		internal static string Fragment066()
		{
			return TextEncoding.GetString(StringData, 17406, 28);
		}
		internal static string Fragment067()
		{
			return TextEncoding.GetString(StringData, 4998, 28);
		}
		internal static string Fragment068()
		{
			return TextEncoding.GetString(StringData, 4658, 34);
		}
		/// <summary>
		/// Fragment069 and Fragment070 share offset 4224. Fragment070's 34 bytes are the first part
		/// of this method's 46, so changing bytes 4224..4257 changes both results. This range ends
		/// at 4270, where Fragment187 starts, and Fragment187 ends at 4286, where Fragment236
		/// starts.
		/// </summary>
		internal static string Fragment069()
		{
			return TextEncoding.GetString(StringData, 4224, 46);
		}
		/// <summary>
		/// Reads only the leading 34 of the 46 bytes that Fragment069 reads from the same offset.
		/// </summary>
		internal static string Fragment070()
		{
			return TextEncoding.GetString(StringData, 4224, 34);
		}
		internal static string Fragment071()
		{
			return TextEncoding.GetString(StringData, 2452, 28);
		}
		internal static string Fragment072()
		{
			return TextEncoding.GetString(StringData, 28072, 54);
		}
		/// <summary>
		/// Ends at 1050 (1004 + 46), where Fragment085 begins.
		/// </summary>
		internal static string Fragment073()
		{
			return TextEncoding.GetString(StringData, 1004, 46);
		}
		internal static string Fragment074()
		{
			return TextEncoding.GetString(StringData, 30556, 48);
		}
		internal static string Fragment075()
		{
			return TextEncoding.GetString(StringData, 30728, 30);
		}
		internal static string Fragment076()
		{
			return TextEncoding.GetString(StringData, 10320, 30);
		}
		internal static string Fragment077()
		{
			return TextEncoding.GetString(StringData, 29916, 36);
		}
		internal static string Fragment078()
		{
			return TextEncoding.GetString(StringData, 29060, 48);
		}
		/// <summary>
		/// Ends a run from 9308 to 9393: Fragment292 (9308 + 8) leads into Fragment123 (9316 + 48),
		/// which leads into this range at 9364.
		/// </summary>
		internal static string Fragment079()
		{
			return TextEncoding.GetString(StringData, 28500, 36);
		}
		internal static string Fragment080()
		{
			return TextEncoding.GetString(StringData, 9364, 30);
		}
		internal static string Fragment081()
		{
			return TextEncoding.GetString(StringData, 27418, 56);
		}
		internal static string Fragment082()
		{
			return TextEncoding.GetString(StringData, 26080, 48);
		}
		internal static string Fragment083()
		{
			return TextEncoding.GetString(StringData, 2130, 50);
		}
		/// <summary>
		/// Ends at 27580 (27542 + 38), the start of Fragment327.
		/// </summary>
		internal static string Fragment084()
		{
			return TextEncoding.GetString(StringData, 27542, 38);
		}
		internal static string Fragment085()
		{
			return TextEncoding.GetString(StringData, 1050, 26);
		}
		internal static string Fragment086()
		{
			return TextEncoding.GetString(StringData, 23284, 26);
		}
		/// <summary>
		/// Starts at 3694, the end of Fragment127 (3646 + 48).
		/// </summary>
		internal static string Fragment087()
		{
			return TextEncoding.GetString(StringData, 3694, 32);
		}
		internal static string Fragment088()
		{
			return TextEncoding.GetString(StringData, 22376, 26);
		}
		internal static string Fragment089()
		{
			return TextEncoding.GetString(StringData, 21920, 26);
		}
		internal static string Fragment090()
		{
			return TextEncoding.GetString(StringData, 21590, 32);
		}
		internal static string Fragment091()
		{
			return TextEncoding.GetString(StringData, 20922, 26);
		}
		internal static string Fragment092()
		{
			return TextEncoding.GetString(StringData, 19998, 56);
		}
		/// <summary>
		/// Ends at 18976 (18928 + 48), where Fragment256 begins.
		/// </summary>
		internal static string Fragment093()
		{
			return TextEncoding.GetString(StringData, 18928, 48);
		}
		internal static string Fragment094()
		{
			return TextEncoding.GetString(StringData, 18110, 50);
		}
		internal static string Fragment095()
		{
			return TextEncoding.GetString(StringData, 17676, 54);
		}
		internal static string Fragment096()
		{
			return TextEncoding.GetString(StringData, 16382, 46);
		}
		internal static string Fragment097()
		{
			return TextEncoding.GetString(StringData, 15676, 48);
		}
		internal static string Fragment098()
		{
			return TextEncoding.GetString(StringData, 15168, 28);
		}
		internal static string Fragment099()
		{
			return TextEncoding.GetString(StringData, 27062, 28);
		}
		internal static string Fragment100()
		{
			return TextEncoding.GetString(StringData, 14464, 34);
		}
		/// <summary>
		/// Fragment101 and Fragment102 both start at 11660. Fragment102 covers the first 34 of the
		/// 46 bytes read here, so those bytes are shared.
		/// </summary>
		internal static string Fragment101()
		{
			return TextEncoding.GetString(StringData, 11660, 46);
		}
		internal static string Fragment102()
		{
			return TextEncoding.GetString(StringData, 11660, 34);
		}
		internal static string Fragment103()
		{
			return TextEncoding.GetString(StringData, 12338, 28);
		}
		/// <summary>
		/// Starts at 11936, right after Fragment307's two bytes at 11934..11935.
		/// </summary>
		internal static string Fragment104()
		{
			return TextEncoding.GetString(StringData, 11936, 54);
		}
		/// <summary>
		/// Ends at 11292, where Fragment195 starts. Fragment195 ends at 11302, where Fragment176
		/// starts, so 11246..11351 is one contiguous run.
		/// </summary>
		internal static string Fragment105()
		{
			return TextEncoding.GetString(StringData, 11246, 46);
		}
		internal static string Fragment106()
		{
			return TextEncoding.GetString(StringData, 10630, 48);
		}
		internal static string Fragment107()
		{
			return TextEncoding.GetString(StringData, 9564, 30);
		}
		/// <summary>
		/// Is the middle of a run from 30468 to 30603: Fragment136 (30468 + 58) ends where this
		/// starts, and this ends at 30556, where Fragment074 starts.
		/// </summary>
		internal static string Fragment108()
		{
			return TextEncoding.GetString(StringData, 30526, 30);
		}
		/// <summary>
		/// Starts at 25642, right after Fragment309's two bytes at 25640.
		/// </summary>
		internal static string Fragment109()
		{
			return TextEncoding.GetString(StringData, 25642, 36);
		}
		internal static string Fragment110()
		{
			return TextEncoding.GetString(StringData, 8270, 48);
		}
		internal static string Fragment111()
		{
			return TextEncoding.GetString(StringData, 7328, 36);
		}
		internal static string Fragment112()
		{
			return TextEncoding.GetString(StringData, 6606, 30);
		}
		/// <summary>
		/// Ends at 6188 (6132 + 56), where Fragment167 begins.
		/// </summary>
		internal static string Fragment113()
		{
			return TextEncoding.GetString(StringData, 6132, 56);
		}
		/// <summary>
		/// Ends at 5162 (5114 + 48), where Fragment053 begins.
		/// </summary>
		internal static string Fragment114()
		{
			return TextEncoding.GetString(StringData, 5114, 48);
		}
		internal static string Fragment115()
		{
			return TextEncoding.GetString(StringData, 4560, 50);
		}
		internal static string Fragment116()
		{
			return TextEncoding.GetString(StringData, 3608, 12);
		}
		internal static string Fragment117()
		{
			return TextEncoding.GetString(StringData, 3288, 12);
		}
		internal static string Fragment118()
		{
			return TextEncoding.GetString(StringData, 13682, 48);
		}
		internal static string Fragment119()
		{
			return TextEncoding.GetString(StringData, 30828, 56);
		}
		internal static string Fragment120()
		{
			return TextEncoding.GetString(StringData, 30048, 62);
		}
		internal static string Fragment121()
		{
			return TextEncoding.GetString(StringData, 26954, 70);
		}
		internal static string Fragment122()
		{
			return TextEncoding.GetString(StringData, 9698, 40);
		}
		internal static string Fragment123()
		{
			return TextEncoding.GetString(StringData, 9316, 48);
		}
		internal static string Fragment124()
		{
			return TextEncoding.GetString(StringData, 8570, 40);
		}
		internal static string Fragment125()
		{
			return TextEncoding.GetString(StringData, 30374, 48);
		}
		internal static string Fragment126()
		{
			return TextEncoding.GetString(StringData, 16656, 40);
		}
		internal static string Fragment127()
		{
			return TextEncoding.GetString(StringData, 3646, 48);
		}
		internal static string Fragment128()
		{
			return TextEncoding.GetString(StringData, 5358, 40);
		}
		internal static string Fragment129()
		{
			return TextEncoding.GetString(StringData, 4800, 48);
		}
		internal static string Fragment130()
		{
			return TextEncoding.GetString(StringData, 18196, 48);
		}
		internal static string Fragment131()
		{
			return TextEncoding.GetString(StringData, 3098, 62);
		}
		internal static string Fragment132()
		{
			return TextEncoding.GetString(StringData, 17530, 28);
		}
		internal static string Fragment133()
		{
			return TextEncoding.GetString(StringData, 1478, 40);
		}
		internal static string Fragment134()
		{
			return TextEncoding.GetString(StringData, 24196, 40);
		}
		/// <summary>
		/// Ends at 108, where Fragment258 starts. Fragment258 covers 108..131 and contains
		/// Fragment201's four bytes at 116..119.
		/// </summary>
		internal static string Fragment135()
		{
			return TextEncoding.GetString(StringData, 58, 50);
		}
		internal static string Fragment136()
		{
			return TextEncoding.GetString(StringData, 30468, 58);
		}
		internal static string Fragment137()
		{
			return TextEncoding.GetString(StringData, 2686, 34);
		}
		internal static string Fragment138()
		{
			return TextEncoding.GetString(StringData, 29012, 42);
		}
		internal static string Fragment139()
		{
			return TextEncoding.GetString(StringData, 28632, 34);
		}
		internal static string Fragment140()
		{
			return TextEncoding.GetString(StringData, 27914, 42);
		}
		internal static string Fragment141()
		{
			return TextEncoding.GetString(StringData, 27156, 36);
		}
		internal static string Fragment142()
		{
			return TextEncoding.GetString(StringData, 26388, 36);
		}
		internal static string Fragment143()
		{
			return TextEncoding.GetString(StringData, 25500, 34);
		}
		/// <summary>
		/// Starts at 24830, the end of Fragment164 (24800 + 30).
		/// </summary>
		internal static string Fragment144()
		{
			return TextEncoding.GetString(StringData, 24830, 48);
		}
		internal static string Fragment145()
		{
			return TextEncoding.GetString(StringData, 24248, 42);
		}
		internal static string Fragment146()
		{
			return TextEncoding.GetString(StringData, 23430, 56);
		}
		internal static string Fragment147()
		{
			return TextEncoding.GetString(StringData, 22604, 70);
		}
		internal static string Fragment148()
		{
			return TextEncoding.GetString(StringData, 13230, 36);
		}
		/// <summary>
		/// Finishes a run from 20710 to 20849: Fragment295 (20710 + 76) leads into Fragment183
		/// (20786 + 16), which leads into this range at 20802.
		/// </summary>
		internal static string Fragment149()
		{
			return TextEncoding.GetString(StringData, 20802, 48);
		}
		/// <summary>
		/// Starts a run from 28416 to 28535. This range ends at 28464, where Fragment208 starts.
		/// Fragment208 ends at 28494, where Fragment240 starts, and Fragment240 ends at 28500,
		/// where Fragment079 starts.
		/// </summary>
		internal static string Fragment150()
		{
			return TextEncoding.GetString(StringData, 28416, 48);
		}
		internal static string Fragment151()
		{
			return TextEncoding.GetString(StringData, 4334, 50);
		}
		internal static string Fragment152()
		{
			return TextEncoding.GetString(StringData, 11868, 58);
		}
		internal static string Fragment153()
		{
			return TextEncoding.GetString(StringData, 6644, 64);
		}
		internal static string Fragment154()
		{
			return TextEncoding.GetString(StringData, 15764, 72);
		}
		internal static string Fragment155()
		{
			return TextEncoding.GetString(StringData, 25016, 42);
		}
		internal static string Fragment156()
		{
			return TextEncoding.GetString(StringData, 14502, 50);
		}
		internal static string Fragment157()
		{
			return TextEncoding.GetString(StringData, 13622, 42);
		}
		internal static string Fragment158()
		{
			return TextEncoding.GetString(StringData, 13034, 50);
		}
		internal static string Fragment159()
		{
			return TextEncoding.GetString(StringData, 7088, 42);
		}
		/// <summary>
		/// Ends at 11506 (11456 + 50), the start of Fragment202.
		/// </summary>
		internal static string Fragment160()
		{
			return TextEncoding.GetString(StringData, 11456, 50);
		}
		internal static string Fragment161()
		{
			return TextEncoding.GetString(StringData, 17832, 42);
		}
		internal static string Fragment162()
		{
			return TextEncoding.GetString(StringData, 10008, 50);
		}
		internal static string Fragment163()
		{
			return TextEncoding.GetString(StringData, 9200, 64);
		}
		internal static string Fragment164()
		{
			return TextEncoding.GetString(StringData, 24800, 30);
		}
		internal static string Fragment165()
		{
			return TextEncoding.GetString(StringData, 19438, 42);
		}
		internal static string Fragment166()
		{
			return TextEncoding.GetString(StringData, 6854, 42);
		}
		internal static string Fragment167()
		{
			return TextEncoding.GetString(StringData, 6188, 52);
		}
		internal static string Fragment168()
		{
			return TextEncoding.GetString(StringData, 5208, 60);
		}
		internal static string Fragment169()
		{
			return TextEncoding.GetString(StringData, 4466, 36);
		}
		internal static string Fragment170()
		{
			return TextEncoding.GetString(StringData, 16480, 44);
		}
		internal static string Fragment171()
		{
			return TextEncoding.GetString(StringData, 7582, 36);
		}
		/// <summary>
		/// Starts at 4886, the end of Fragment252 (4874 + 12).
		/// </summary>
		internal static string Fragment172()
		{
			return TextEncoding.GetString(StringData, 4886, 44);
		}
		internal static string Fragment173()
		{
			return TextEncoding.GetString(StringData, 1396, 38);
		}
		internal static string Fragment174()
		{
			return TextEncoding.GetString(StringData, 806, 38);
		}
		internal static string Fragment175()
		{
			return TextEncoding.GetString(StringData, 22, 36);
		}
		internal static string Fragment176()
		{
			return TextEncoding.GetString(StringData, 11302, 50);
		}
		internal static string Fragment177()
		{
			return TextEncoding.GetString(StringData, 30004, 44);
		}
		internal static string Fragment178()
		{
			return TextEncoding.GetString(StringData, 29182, 58);
		}
		internal static string Fragment179()
		{
			return TextEncoding.GetString(StringData, 2880, 72);
		}
		/// <summary>
		/// Starts at 27192, where Fragment141 (27156 + 36) ends.
		/// </summary>
		internal static string Fragment180()
		{
			return TextEncoding.GetString(StringData, 27192, 38);
		}
		/// <summary>
		/// Ends at 26388 (26338 + 50), where Fragment142 begins.
		/// </summary>
		internal static string Fragment181()
		{
			return TextEncoding.GetString(StringData, 26338, 50);
		}
		internal static string Fragment182()
		{
			return TextEncoding.GetString(StringData, 25202, 50);
		}
		internal static string Fragment183()
		{
			return TextEncoding.GetString(StringData, 20786, 16);
		}
		internal static string Fragment184()
		{
			return TextEncoding.GetString(StringData, 22348, 16);
		}
		internal static string Fragment185()
		{
			return TextEncoding.GetString(StringData, 23310, 16);
		}
		/// <summary>
		/// Covers 23002..23017 and leads straight into Fragment239 (23018 + 16), which leads into
		/// Fragment286 at 23034.
		/// </summary>
		internal static string Fragment186()
		{
			return TextEncoding.GetString(StringData, 23002, 16);
		}
		internal static string Fragment187()
		{
			return TextEncoding.GetString(StringData, 4270, 16);
		}
		/// <summary>
		/// Reads two bytes, the shortest count used. Fragment199, Fragment303, Fragment307,
		/// Fragment309, Fragment318, Fragment330 and Fragment333 also read two.
		/// </summary>
		internal static string Fragment188()
		{
			return TextEncoding.GetString(StringData, 13614, 2);
		}
		internal static string Fragment189()
		{
			return TextEncoding.GetString(StringData, 16302, 16);
		}
		internal static string Fragment190()
		{
			return TextEncoding.GetString(StringData, 2428, 12);
		}
		/// <summary>
		/// Fragment191 covers 2424..2439 and contains all of Fragment190 (2428..2439). Fragment250
		/// begins at 2440, where both end, and Fragment071 begins at 2452, where Fragment250 ends.
		/// </summary>
		internal static string Fragment191()
		{
			return TextEncoding.GetString(StringData, 2424, 16);
		}
		internal static string Fragment192()
		{
			return TextEncoding.GetString(StringData, 12124, 16);
		}
		internal static string Fragment193()
		{
			return TextEncoding.GetString(StringData, 1800, 24);
		}
		internal static string Fragment194()
		{
			return TextEncoding.GetString(StringData, 17372, 34);
		}
		internal static string Fragment195()
		{
			return TextEncoding.GetString(StringData, 11292, 10);
		}
		internal static string Fragment196()
		{
			return TextEncoding.GetString(StringData, 5768, 10);
		}
		internal static string Fragment197()
		{
			return TextEncoding.GetString(StringData, 11140, 4);
		}
		internal static string Fragment198()
		{
			return TextEncoding.GetString(StringData, 10494, 4);
		}
		/// <summary>
		/// Lies inside Fragment269's range 14400..14419, so these two bytes at 14404 are decoded by
		/// both methods.
		/// </summary>
		internal static string Fragment199()
		{
			return TextEncoding.GetString(StringData, 14404, 2);
		}
		/// <summary>
		/// Lies inside Fragment257's range 532..555.
		/// </summary>
		internal static string Fragment200()
		{
			return TextEncoding.GetString(StringData, 540, 4);
		}
		internal static string Fragment201()
		{
			return TextEncoding.GetString(StringData, 116, 4);
		}
		internal static string Fragment202()
		{
			return TextEncoding.GetString(StringData, 11506, 4);
		}
		internal static string Fragment203()
		{
			return TextEncoding.GetString(StringData, 12094, 4);
		}
		internal static string Fragment204()
		{
			return TextEncoding.GetString(StringData, 2288, 4);
		}
		/// <summary>
		/// Also lies inside Fragment269 (14400..14419), covering 14408..14415.
		/// </summary>
		internal static string Fragment205()
		{
			return TextEncoding.GetString(StringData, 14408, 8);
		}
		internal static string Fragment206()
		{
			return TextEncoding.GetString(StringData, 26252, 8);
		}
		/// <summary>
		/// Starts at 14420, just where Fragment269 ends.
		/// </summary>
		internal static string Fragment207()
		{
			return TextEncoding.GetString(StringData, 14420, 30);
		}
		internal static string Fragment208()
		{
			return TextEncoding.GetString(StringData, 28464, 30);
		}
		/// <summary>
		/// Reaches the highest byte used anywhere in the table, ending at 31222. It starts where
		/// Fragment051 (31178 + 24) ends.
		/// </summary>
		internal static string Fragment209()
		{
			return TextEncoding.GetString(StringData, 31202, 20);
		}
		internal static string Fragment210()
		{
			return TextEncoding.GetString(StringData, 13142, 24);
		}
		internal static string Fragment211()
		{
			return TextEncoding.GetString(StringData, 12424, 12);
		}
		internal static string Fragment212()
		{
			return TextEncoding.GetString(StringData, 22448, 8);
		}
		/// <summary>
		/// Fragment213 and Fragment214 share offset 12098, and Fragment214 is the first 14 of these
		/// 26 bytes. This range starts where Fragment203 (12094 + 4) ends and ends at 12124, where
		/// Fragment192 starts.
		/// </summary>
		internal static string Fragment213()
		{
			return TextEncoding.GetString(StringData, 12098, 26);
		}
		internal static string Fragment214()
		{
			return TextEncoding.GetString(StringData, 12098, 14);
		}
		internal static string Fragment215()
		{
			return TextEncoding.GetString(StringData, 11374, 10);
		}
		internal static string Fragment216()
		{
			return TextEncoding.GetString(StringData, 11410, 30);
		}
		internal static string Fragment217()
		{
			return TextEncoding.GetString(StringData, 22828, 12);
		}
		internal static string Fragment218()
		{
			return TextEncoding.GetString(StringData, 24744, 12);
		}
		/// <summary>
		/// Covers 2000..2087. It contains Fragment317 (2034..2037) and Fragment222 (2038..2049),
		/// which sit side by side inside it, so edits there change all three results.
		/// </summary>
		internal static string Fragment219()
		{
			return TextEncoding.GetString(StringData, 2000, 88);
		}
		internal static string Fragment220()
		{
			return TextEncoding.GetString(StringData, 10366, 94);
		}
		internal static string Fragment221()
		{
			return TextEncoding.GetString(StringData, 9532, 32);
		}
		internal static string Fragment222()
		{
			return TextEncoding.GetString(StringData, 2038, 12);
		}
		internal static string Fragment223()
		{
			return TextEncoding.GetString(StringData, 6270, 26);
		}
		internal static string Fragment224()
		{
			return TextEncoding.GetString(StringData, 19064, 32);
		}
		/// <summary>
		/// Fragment281 covers 2118..2129 and contains both Fragment225 (2118..2121) and Fragment329
		/// (2122..2125). Fragment083 starts at 2130, right after Fragment281 ends.
		/// </summary>
		internal static string Fragment225()
		{
			return TextEncoding.GetString(StringData, 2118, 4);
		}
		internal static string Fragment226()
		{
			return TextEncoding.GetString(StringData, 8548, 12);
		}
		internal static string Fragment227()
		{
			return TextEncoding.GetString(StringData, 7666, 4);
		}
		internal static string Fragment228()
		{
			return TextEncoding.GetString(StringData, 1762, 8);
		}
		internal static string Fragment229()
		{
			return TextEncoding.GetString(StringData, 31068, 8);
		}
		internal static string Fragment230()
		{
			return TextEncoding.GetString(StringData, 30336, 8);
		}
		internal static string Fragment231()
		{
			return TextEncoding.GetString(StringData, 18308, 32);
		}
		/// <summary>
		/// Together with Fragment220, takes 94 bytes, the longest count outside the 184- and
		/// 186-byte group.
		/// </summary>
		internal static string Fragment232()
		{
			return TextEncoding.GetString(StringData, 8072, 94);
		}
		internal static string Fragment233()
		{
			return TextEncoding.GetString(StringData, 4696, 40);
		}
		internal static string Fragment234()
		{
			return TextEncoding.GetString(StringData, 5890, 18);
		}
		/// <summary>
		/// Covers 5398..5413. Fragment266 (5398..5407) and Fragment294 (5408..5413) split this
		/// range exactly in two, so any byte here is decoded by this method and one of those two.
		/// </summary>
		internal static string Fragment235()
		{
			return TextEncoding.GetString(StringData, 5398, 16);
		}
		internal static string Fragment236()
		{
			return TextEncoding.GetString(StringData, 4286, 8);
		}
		internal static string Fragment237()
		{
			return TextEncoding.GetString(StringData, 1860, 6);
		}
		internal static string Fragment238()
		{
			return TextEncoding.GetString(StringData, 30348, 4);
		}
		internal static string Fragment239()
		{
			return TextEncoding.GetString(StringData, 23018, 16);
		}
		internal static string Fragment240()
		{
			return TextEncoding.GetString(StringData, 28494, 6);
		}
		internal static string Fragment241()
		{
			return TextEncoding.GetString(StringData, 29848, 4);
		}
		internal static string Fragment242()
		{
			return TextEncoding.GetString(StringData, 616, 4);
		}
		internal static string Fragment243()
		{
			return TextEncoding.GetString(StringData, 28358, 4);
		}
		/// <summary>
		/// Covers 2582..2661. Its last eight bytes are exactly Fragment248's range, and Fragment249
		/// begins at 2662, right after.
		/// </summary>
		internal static string Fragment244()
		{
			return TextEncoding.GetString(StringData, 2582, 80);
		}
		internal static string Fragment245()
		{
			return TextEncoding.GetString(StringData, 14300, 36);
		}
		internal static string Fragment246()
		{
			return TextEncoding.GetString(StringData, 482, 6);
		}
		internal static string Fragment247()
		{
			return TextEncoding.GetString(StringData, 1358, 24);
		}
		internal static string Fragment248()
		{
			return TextEncoding.GetString(StringData, 2654, 8);
		}
		internal static string Fragment249()
		{
			return TextEncoding.GetString(StringData, 2662, 8);
		}
		internal static string Fragment250()
		{
			return TextEncoding.GetString(StringData, 2440, 12);
		}
		internal static string Fragment251()
		{
			return TextEncoding.GetString(StringData, 13310, 4);
		}
		internal static string Fragment252()
		{
			return TextEncoding.GetString(StringData, 4874, 12);
		}
		internal static string Fragment253()
		{
			return TextEncoding.GetString(StringData, 21042, 16);
		}
		internal static string Fragment254()
		{
			return TextEncoding.GetString(StringData, 1554, 10);
		}
		internal static string Fragment255()
		{
			return TextEncoding.GetString(StringData, 8468, 16);
		}
		/// <summary>
		/// Fragment256 through Fragment263 each take 24 bytes, at unrelated offsets.
		/// </summary>
		internal static string Fragment256()
		{
			return TextEncoding.GetString(StringData, 18976, 24);
		}
		internal static string Fragment257()
		{
			return TextEncoding.GetString(StringData, 532, 24);
		}
		internal static string Fragment258()
		{
			return TextEncoding.GetString(StringData, 108, 24);
		}
		internal static string Fragment259()
		{
			return TextEncoding.GetString(StringData, 31044, 24);
		}
		internal static string Fragment260()
		{
			return TextEncoding.GetString(StringData, 26496, 24);
		}
		internal static string Fragment261()
		{
			return TextEncoding.GetString(StringData, 16218, 24);
		}
		internal static string Fragment262()
		{
			return TextEncoding.GetString(StringData, 29780, 24);
		}
		internal static string Fragment263()
		{
			return TextEncoding.GetString(StringData, 29430, 24);
		}
		internal static string Fragment264()
		{
			return TextEncoding.GetString(StringData, 13084, 4);
		}
		internal static string Fragment265()
		{
			return TextEncoding.GetString(StringData, 5424, 12);
		}
		internal static string Fragment266()
		{
			return TextEncoding.GetString(StringData, 5398, 10);
		}
		internal static string Fragment267()
		{
			return TextEncoding.GetString(StringData, 28872, 30);
		}
		/// <summary>
		/// Ends at 28632 (28602 + 30), where Fragment139 begins.
		/// </summary>
		internal static string Fragment268()
		{
			return TextEncoding.GetString(StringData, 28602, 30);
		}
		internal static string Fragment269()
		{
			return TextEncoding.GetString(StringData, 14400, 20);
		}
		internal static string Fragment270()
		{
			return TextEncoding.GetString(StringData, 25084, 14);
		}
		/// <summary>
		/// Fragment271 through Fragment278 each take 8 bytes. Fragment279 reads from Fragment274's
		/// offset, 25262, but takes 10 bytes, so the first 8 are shared.
		/// </summary>
		internal static string Fragment271()
		{
			return TextEncoding.GetString(StringData, 27024, 8);
		}
		internal static string Fragment272()
		{
			return TextEncoding.GetString(StringData, 26670, 8);
		}
		internal static string Fragment273()
		{
			return TextEncoding.GetString(StringData, 26588, 8);
		}
		internal static string Fragment274()
		{
			return TextEncoding.GetString(StringData, 25262, 8);
		}
		internal static string Fragment275()
		{
			return TextEncoding.GetString(StringData, 27516, 8);
		}
		internal static string Fragment276()
		{
			return TextEncoding.GetString(StringData, 26020, 8);
		}
		internal static string Fragment277()
		{
			return TextEncoding.GetString(StringData, 25726, 8);
		}
		internal static string Fragment278()
		{
			return TextEncoding.GetString(StringData, 25534, 8);
		}
		/// <summary>
		/// Reads two bytes more than Fragment274 from the same start.
		/// </summary>
		internal static string Fragment279()
		{
			return TextEncoding.GetString(StringData, 25262, 10);
		}
		internal static string Fragment280()
		{
			return TextEncoding.GetString(StringData, 12318, 8);
		}
		internal static string Fragment281()
		{
			return TextEncoding.GetString(StringData, 2118, 12);
		}
		internal static string Fragment282()
		{
			return TextEncoding.GetString(StringData, 24464, 18);
		}
		internal static string Fragment283()
		{
			return TextEncoding.GetString(StringData, 1280, 20);
		}
		internal static string Fragment284()
		{
			return TextEncoding.GetString(StringData, 23962, 42);
		}
		internal static string Fragment285()
		{
			return TextEncoding.GetString(StringData, 924, 8);
		}
		internal static string Fragment286()
		{
			return TextEncoding.GetString(StringData, 23034, 54);
		}
		internal static string Fragment287()
		{
			return TextEncoding.GetString(StringData, 22278, 20);
		}
		internal static string Fragment288()
		{
			return TextEncoding.GetString(StringData, 21638, 8);
		}
		internal static string Fragment289()
		{
			return TextEncoding.GetString(StringData, 22254, 4);
		}
		/// <summary>
		/// Ends at 21776 (21748 + 28), where Fragment061 begins.
		/// </summary>
		internal static string Fragment290()
		{
			return TextEncoding.GetString(StringData, 21748, 28);
		}
		internal static string Fragment291()
		{
			return TextEncoding.GetString(StringData, 19722, 30);
		}
		internal static string Fragment292()
		{
			return TextEncoding.GetString(StringData, 9308, 8);
		}
		internal static string Fragment293()
		{
			return TextEncoding.GetString(StringData, 15196, 8);
		}
		internal static string Fragment294()
		{
			return TextEncoding.GetString(StringData, 5408, 6);
		}
		internal static string Fragment295()
		{
			return TextEncoding.GetString(StringData, 20710, 76);
		}
		internal static string Fragment296()
		{
			return TextEncoding.GetString(StringData, 6566, 18);
		}
		internal static string Fragment297()
		{
			return TextEncoding.GetString(StringData, 8878, 4);
		}
		/// <summary>
		/// Covers 8874..8881. Its last four bytes are the whole of Fragment297's range at 8878.
		/// </summary>
		internal static string Fragment298()
		{
			return TextEncoding.GetString(StringData, 8874, 8);
		}
		/// <summary>
		/// Covers 614..621 and contains Fragment242 (616..619). It ends at 622, where Fragment002
		/// starts.
		/// </summary>
		internal static string Fragment299()
		{
			return TextEncoding.GetString(StringData, 614, 8);
		}
		internal static string Fragment300()
		{
			return TextEncoding.GetString(StringData, 16476, 4);
		}
		/// <summary>
		/// Covers 16472..16479, with Fragment300 as its last four bytes. It starts where
		/// Fragment311 (16450 + 22) ends and ends where Fragment170 starts, so 16450..16523 has no
		/// gap.
		/// </summary>
		internal static string Fragment301()
		{
			return TextEncoding.GetString(StringData, 16472, 8);
		}
		internal static string Fragment302()
		{
			return TextEncoding.GetString(StringData, 17782, 4);
		}
		internal static string Fragment303()
		{
			return TextEncoding.GetString(StringData, 480, 2);
		}
		internal static string Fragment304()
		{
			return TextEncoding.GetString(StringData, 19764, 12);
		}
		internal static string Fragment305()
		{
			return TextEncoding.GetString(StringData, 9676, 4);
		}
		internal static string Fragment306()
		{
			return TextEncoding.GetString(StringData, 17474, 12);
		}
		internal static string Fragment307()
		{
			return TextEncoding.GetString(StringData, 11934, 2);
		}
		internal static string Fragment308()
		{
			return TextEncoding.GetString(StringData, 8610, 16);
		}
		internal static string Fragment309()
		{
			return TextEncoding.GetString(StringData, 25640, 2);
		}
		internal static string Fragment310()
		{
			return TextEncoding.GetString(StringData, 19854, 18);
		}
		internal static string Fragment311()
		{
			return TextEncoding.GetString(StringData, 16450, 22);
		}
		internal static string Fragment312()
		{
			return TextEncoding.GetString(StringData, 16082, 20);
		}
		internal static string Fragment313()
		{
			return TextEncoding.GetString(StringData, 9426, 22);
		}
		internal static string Fragment314()
		{
			return TextEncoding.GetString(StringData, 15436, 10);
		}
		internal static string Fragment315()
		{
			return TextEncoding.GetString(StringData, 206, 6);
		}
		internal static string Fragment316()
		{
			return TextEncoding.GetString(StringData, 24890, 30);
		}
		internal static string Fragment317()
		{
			return TextEncoding.GetString(StringData, 2034, 4);
		}
		internal static string Fragment318()
		{
			return TextEncoding.GetString(StringData, 402, 2);
		}
		internal static string Fragment319()
		{
			return TextEncoding.GetString(StringData, 1870, 16);
		}
		/// <summary>
		/// Ends at 26080 (26060 + 20), the start of Fragment082.
		/// </summary>
		internal static string Fragment320()
		{
			return TextEncoding.GetString(StringData, 26060, 20);
		}
		/// <summary>
		/// Ends at 20922 (20902 + 20), the start of Fragment091.
		/// </summary>
		internal static string Fragment321()
		{
			return TextEncoding.GetString(StringData, 20902, 20);
		}
		internal static string Fragment322()
		{
			return TextEncoding.GetString(StringData, 26632, 10);
		}
		/// <summary>
		/// Starts at 26520, where Fragment260 (26496 + 24) ends.
		/// </summary>
		internal static string Fragment323()
		{
			return TextEncoding.GetString(StringData, 26520, 10);
		}
		/// <summary>
		/// Reads 5774..5777, the last four bytes of Fragment196's range 5768..5777.
		/// </summary>
		internal static string Fragment324()
		{
			return TextEncoding.GetString(StringData, 5774, 4);
		}
		internal static string Fragment325()
		{
			return TextEncoding.GetString(StringData, 18356, 10);
		}
		internal static string Fragment326()
		{
			return TextEncoding.GetString(StringData, 27526, 6);
		}
		internal static string Fragment327()
		{
			return TextEncoding.GetString(StringData, 27580, 8);
		}
		/// <summary>
		/// Covers 27524..27531, right after Fragment275 (27516 + 8). Its last six bytes are
		/// Fragment326's range at 27526.
		/// </summary>
		internal static string Fragment328()
		{
			return TextEncoding.GetString(StringData, 27524, 8);
		}
		internal static string Fragment329()
		{
			return TextEncoding.GetString(StringData, 2122, 4);
		}
		internal static string Fragment330()
		{
			return TextEncoding.GetString(StringData, 1084, 2);
		}
		internal static string Fragment331()
		{
			return TextEncoding.GetString(StringData, 15544, 4);
		}
		internal static string Fragment332()
		{
			return TextEncoding.GetString(StringData, 11780, 6);
		}
		/// <summary>
		/// Reads from offset 0, the lowest start in the table.
		/// </summary>
		internal static string Fragment333()
		{
			return TextEncoding.GetString(StringData, 0, 2);
		}
		/// <summary>
		/// Ends at 1554 (1542 + 12), where Fragment254 begins.
		/// </summary>
		internal static string Fragment334()
		{
			return TextEncoding.GetString(StringData, 1542, 12);
		}
		internal static string Fragment335()
		{
			return TextEncoding.GetString(StringData, 2300, 28);
		}
		/// <summary>
		/// Ends at 3098 (3060 + 38), where the 62-byte Fragment131 begins.
		/// </summary>
		internal static string Fragment336()
		{
			return TextEncoding.GetString(StringData, 3060, 38);
		}
	}
}
