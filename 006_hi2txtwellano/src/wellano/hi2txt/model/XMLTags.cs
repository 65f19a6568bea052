/*
 * Names the elements, attributes and keyword values of the hi2txt XML definition format as string
 * constants, and provides static helpers that read one attribute from an XmlNode with a fallback
 * default. The three readers share one pattern: they fetch the raw value with
 * XMLFactory.getAttributeN and treat null as "attribute absent". An absent attribute yields the
 * default, with an error logged only when Presence is MANDATORY. Empty or unparsable values are
 * reported through Log.err instead of thrown, so callers always get a usable value and parsing
 * goes on.
 */
using System.Xml;

namespace hi2txt.wellano.hi2txt.model
{
	class XMLTags
	{
		/// <summary>
		/// The *_id aliases below are defined as this constant rather than as literals, so changing
		/// it renames every id attribute at once.
		/// </summary>
		public const string id = "id";
		public const string sep = ";";

		public const string root = "hi2txt";
		public const string root_sameas = "sameas";
		/// <summary>
		/// The same value is reused under several prefixed names. Code that compares raw strings
		/// cannot tell which constant was meant, only the context of the lookup can.
		/// </summary>
		public const string root_sameas_id = id;

		public const string bitmask = "bitmask";
		public const string bitmask_id = id;
		public const string bitmask_item = "character";
		public const string bitmask_item_mask = "mask";
		public const string bitmask_item_bytecompletion = "byte-completion";

		public const string charset = "charset";
		public const string charset_id = id;
		public const string charset_item = "char";
		public const string charset_item_src = "src";
		public const string charset_item_dst = "dst";
		public const string charset_item_default = "default";

		public const string format = "format";
		public const string format_id = id;
		public const string format_apply = "apply-to";
		public const string format_apply_value = "value";
		public const string format_formatter = "formatter";
		public const string format_case = "case";
		public const string format_case_src = "src";
		public const string format_case_op = "operator";
		public const string format_case_op_format = "operator-format";
		public const string format_case_dst = "dst";
		public const string format_case_default = "default";

		public const string format_prefix = "prefix";
		public const string format_prefix_empty = "empty";
		public const string format_prefix_consume = "consume";
		public const string format_suffix = "suffix";
		public const string format_suffix_empty = "empty";
		public const string format_suffix_consume = "consume";
		/// <summary>
		/// Holds a different literal from format_suffix, so an element named "postfix" and one
		/// named "suffix" only match their own constant.
		/// </summary>
		public const string format_suffix2 = "postfix";
		public const string format_sum = "sum";
		public const string format_concat = "concat";
		public const string format_max = "max";
		public const string format_min = "min";
		public const string format_pad = "pad";
		/// <summary>
		/// "direction" and "max" also appear under format_trim and format_max, so these constants
		/// share values across groups.
		/// </summary>
		public const string format_pad_direction = "direction";
		public const string format_pad_direction_right = "right";
		public const string format_pad_direction_left = "left";
		public const string format_pad_direction_both = "both";
		public const string format_pad_max = "max";
		public const string format_trim = "trim";
		public const string format_trim_direction = "direction";
		public const string format_trim_direction_right = "right";
		public const string format_trim_direction_left = "left";
		public const string format_trim_direction_both = "both";
		public const string format_trim_max = "max";
		public const string format_op_incr = "add";
		public const string format_op_incr_2 = "increment";
		public const string format_op_decr = "substract";
		public const string format_op_decr_2 = "decrement";
		public const string format_op_mul = "multiply";
		public const string format_op_div = "divide";
		public const string format_op_remainder = "remainder";
		public const string format_op_trunc = "trunc";
		public const string format_op_divtrunc = "divide_trunc";
		public const string format_op_divround = "divide_round";
		public const string format_op_round = "round";
		public const string format_op_shift = "shift";
		public const string format_replace = "replace";
		public const string format_replace_src = "src";
		public const string format_replace_dst = "dst";
		public const string format_uppercase = "uppercase";
		public const string format_lowercase = "lowercase";
		public const string format_capitalize = "capitalize";
		public const string format_loopindex = "loopindex";
		public const string format_script = "script";
		public const string structure = "structure";

		public const string str_outputid = "output";
		public const string str_file = "file";
		/// <summary>
		/// These file-name constants carry a leading dot, while the *_loc variants below hold the
		/// bare word. Both nvram variants end up with the same text "nvram".
		/// </summary>
		public const string str_file_hi = ".hi";
		public const string str_file_nv = ".nv";
		public const string str_file_hi_loc = "hi";
		public const string str_file_nv_loc = "nvram";
		public const string str_file_nvram = "nvram";
		public const string str_check = "check";
		public const string str_check_def = "definition";
		public const string str_check_size = "size";
		public const string str_element = "elt";
		public const string str_element_type = "type";
		public const string str_element_type_int = "int";
		public const string str_element_type_txt = "text";
		public const string str_element_type_raw = "raw";
		public const string str_element_profile = "decoding-profile";
		public const string str_element_profile_b40 = "base-40";
		public const string str_element_profile_b32 = "base-32";
		public const string str_element_profile_bcd = "bcd";
		public const string str_element_profile_bcd_le = "bcd-le";
		public const string str_element_size = "size";
		public const string str_element_id = "id";
		public const string str_element_endian = "endianness";
		public const string str_element_endian_big = "big_endian";
		public const string str_element_endian_little = "little_endian";
		public const string str_element_swapskiporder = "swap-skip-order";
		public const string str_element_byteskip = "byte-skip";
		public const string str_element_bytetrim = "byte-trim";
		public const string str_element_byteskip_odd = "odd";
		public const string str_element_byteskip_even = "even";
		public const string str_element_byteskip_0001 = "0001";
		public const string str_element_byteskip_0010 = "0010";
		public const string str_element_byteskip_0011 = "0011";
		public const string str_element_byteskip_0100 = "0100";
		public const string str_element_byteskip_0101 = "0101";
		public const string str_element_byteskip_0110 = "0110";
		public const string str_element_byteskip_0111 = "0111";
		public const string str_element_byteskip_1000 = "1000";
		public const string str_element_byteskip_1001 = "1001";
		public const string str_element_byteskip_1010 = "1010";
		public const string str_element_byteskip_1011 = "1011";
		public const string str_element_byteskip_1100 = "1100";
		public const string str_element_byteskip_1101 = "1101";
		public const string str_element_byteskip_1110 = "1110";
		public const string str_element_byteskip_1111 = "1111";
		public const string str_element_nibbleskip = "nibble-skip";
		public const string str_element_nibbleskip_odd = "odd";
		public const string str_element_nibbleskip_even = "even";
		public const string str_element_byteswap = "byte-swap";
		public const string str_element_bitswap = "bit-swap";
		public const string str_element_tableindex = "table-index";
		public const string str_element_tableindexformat = "table-index-format";
		public const string str_element_format = "format";
		public const string str_element_charset = "charset";
		public const string str_element_bitmask = "bitmask";
		public const string str_element_base = "base";
		public const string str_element_srcunitsize = "src-unit-size";
		public const string str_element_dstunitsize = "dst-unit-size";
		public const string str_element_asciioffset = "ascii-offset";
		public const string str_element_asciistep = "ascii-step";
		public const string str_loop = "loop";
		public const string str_loop_start = "start";
		public const string str_loop_step = "step";
		public const string str_loop_count = "count";
		public const string str_loop_skip_first = "skip-first-bytes";
		public const string str_loop_skip_last = "skip-last-bytes";
		/// <summary>
		/// Shares the literal "table-index" with str_element_tableindex, so the same attribute name
		/// is read on both loop and element nodes.
		/// </summary>
		public const string str_loop_index = "table-index";
		public const string str_loop_index_idx = "loop_index";
		public const string str_loop_index_reverse = "loop_reverse_index";
		public const string str_loop_index_value = "itself";
		public const string str_loop_index_prev = "last";
		/// <summary>
		/// Separator character ":" used inside table-index values, as distinct from sep (";")
		/// above.
		/// </summary>
		public const string str_loop_index_col_sep = ":";
		public const string str_loop_index_col_v2i = "index_from_value";
		public const string str_loop_index_col_i2v = "value_from_index";
		public const string output = "output";
		public const string output_id = id;
		/// <summary>
		/// Chains through output_id to id, so it resolves to "id" as well.
		/// </summary>
		public const string output_attr_id = output_id;
		public const string output_text = "txt";
		public const string output_field = "field";
		public const string output_tbl_column = "column";
		public const string output_tbl = "table";
		public const string output_tbl_id = id;
		public const string output_tbl_sort = "sort";
		public const string output_tbl_sort_asc = "asc";
		public const string output_tbl_sort_desc = "desc";
		public const string output_tbl_sortorder = "sort-order";
		public const string output_tbl_sortformat = "sort-format";
		public const string output_tbl_lineignore = "line-ignore";
		/// <summary>
		/// Also ":", the same character as str_loop_index_col_sep.
		/// </summary>
		public const string output_tbl_lineignore_sep = ":";
		public const string output_tbl_lineignore_op = "line-ignore-operator";
		public const string output_tbl_linemax = "lines-max";
		public const string output_display = "display";
		public const string output_display_always = "always";
		public const string output_display_extra = "extra";
		public const string output_display_debug = "debug";
		public const string output_src = "src";
		public const string output_src_index = "index";
		public const string output_src_unsorted_index = "unsorted_index";

		/// <summary>
		/// Convenience overload that treats an empty attribute as an error by passing
		/// EMPTY_FORBIDDEN.
		/// </summary>
		public static string readAttribute(XmlNode node, string tagName, string attributeName, string pDefault, Presence pPresence)
		{
			return readAttribute(node, tagName, attributeName, pDefault, pPresence, Content.EMPTY_FORBIDDEN);
		}

		/// <summary>
		/// Returns the raw attribute text or pDefault. For example, with tagName "elt",
		/// attributeName "size" and the attribute written as size="", EMPTY_FORBIDDEN logs "elt
		/// size is defined but empty" and returns pDefault, while EMPTY_ALLOWED returns the empty
		/// string unchanged. A non-empty value is returned as-is, with no trimming or validation.
		/// </summary>
		public static string readAttribute(XmlNode node, string tagName, string attributeName, string pDefault, Presence pPresence, Content pContent)
		{
			var retour = wellano.common.xml.XMLFactory.getAttributeN(node, attributeName);

			if (retour != null)
			{
				// retour is known to be non-null here, so only the empty case is tested. A
				// whitespace-only value counts as empty or not depending on StringUtil.isEmpty.
				if (java.lang.StringUtil.isEmpty(retour) && (pContent == Content.EMPTY_FORBIDDEN))
				{
					Log.err(tagName + " " + attributeName + " is defined but empty");
					retour = pDefault;
				}
			}
			else
			{
				if (pPresence == Presence.MANDATORY)
				{
					Log.err(tagName + " must have a " + attributeName + " attribute");
				}

				// The default is returned even for a missing MANDATORY attribute, so the caller
				// cannot tell the two cases apart from the result. Only the logged error marks the
				// difference.
				retour = pDefault;
			}

			return retour;
		}

		/// <summary>
		/// Unlike the string reader, an empty attribute is always logged here; there is no Content
		/// switch. Every failure path returns pDefault.
		/// </summary>
		public static int readAttributeAsInteger(XmlNode node, string tagName, string attributeName, int pDefault, Presence pPresence)
		{
			var retour_s = wellano.common.xml.XMLFactory.getAttributeN(node, attributeName);
			// Seeded with the default up front so each branch that does not assign a parsed value
			// still returns it.
			var retour = pDefault;

			if (retour_s != null)
			{
				if (!java.lang.StringUtil.isEmpty(retour_s))
				{
					try
					{
						// For example, a value "12a" fails to parse, and the method logs "elt size
						// '12a' cannot be converted into a valid integer" and returns pDefault.
						retour = java.lang.IntegerUtil.valueOf(retour_s);
					}
					catch (System.FormatException)
					{
						Log.err(tagName + " " + attributeName + " '" + retour_s + "' cannot be converted into a valid integer");
					}
				}
				else
				{
					Log.err(tagName + " " + attributeName + " is defined but empty");
				}
			}
			else
			{
				if (pPresence == Presence.MANDATORY)
				{
					Log.err(tagName + " must have a " + attributeName + " attribute");
				}
			}

			return retour;
		}

		/// <summary>
		/// A present, non-empty value is always mapped through isAttributeTrue, so the default only
		/// applies when the attribute is absent or empty. For example, with pDefault true, "no"
		/// gives false, and "TRUE" also gives false because the match is case-sensitive.
		/// </summary>
		public static bool readAttributeAsBoolean(XmlNode node, string tagName, string attributeName, bool pDefault, Presence pPresence)
		{
			var retour_s = wellano.common.xml.XMLFactory.getAttributeN(node, attributeName);
			var retour = pDefault;

			if (retour_s != null)
			{
				if (!java.lang.StringUtil.isEmpty(retour_s))
				{
					retour = isAttributeTrue(retour_s);
				}
				else
				{
					Log.err(tagName + " " + attributeName + " is defined but empty");
				}
			}
			else
			{
				if (pPresence == Presence.MANDATORY)
				{
					Log.err(tagName + " must have a " + attributeName + " attribute");
				}
			}

			return retour;
		}

		public static bool isAttributeTrue(string att)
		{
			// Exact, case-sensitive comparison against the three literals "true", "yes" and "1";
			// null and every other string give false.
			return ((att != null) && (att.Equals("true") || att.Equals("yes") || att.Equals("1")));
		}

		/// <summary>
		/// Consulted only by the string overload of readAttribute; the integer and boolean readers
		/// always treat empty as an error.
		/// </summary>
		public enum Content
		{
			EMPTY_ALLOWED,
			EMPTY_FORBIDDEN
		};

		/// <summary>
		/// Affects only whether a missing attribute is logged. The value returned for a missing
		/// attribute is pDefault in both cases.
		/// </summary>
		public enum Presence
		{
			MANDATORY,
			OPTIONAL
		};
	}
}
