/*
 * Builds a switch operation from XML case nodes and, when applied, returns the output of the first
 * case matching the input, falling back to the default case, or to the input itself if nothing
 * applies.
 */
using hi2txt.wellano.hi2txt.model;
using hi2txt.java.lang;
using hi2txt.langx.util;



using System.Collections.Generic;
using System.Xml;

using System;

namespace hi2txt.wellano.hi2txt.model.format
{
		internal class FormatOperationSwitch :FormatOperation
		{
			protected IList<FormatCase> mCases;

            protected FormatCase mCaseDefault;



            /**
			 * Create a new switch format operation containing the given cases.
			 * @param cases
			 * @param pFormats
			 * @param pRoot
			 */
            public static FormatOperation createAndLoadDescription(IList<XmlNode> cases, IDictionary<string, Format> pFormats, XmlNode pRoot) {
				// Returns null for a null or empty case list; cases whose description fails to
				// load are skipped, and if several are default the last one is kept.
				if (cases != null && cases.Count > 0)
				{
					FormatOperationSwitch lFormatOperation = new FormatOperationSwitch();
					foreach (XmlNode lCaseElmt in cases) {
						FormatCase lCase = new FormatCase();
						if (lCase.loadDescription(lCaseElmt, pFormats, pRoot)) {
							if (lFormatOperation.mCases == null) {
								lFormatOperation.mCases = new List<FormatCase>();
							}
							lFormatOperation.mCases.Add(lCase);
							if (lCase.isDefault())
							{
								lFormatOperation.mCaseDefault = lCase;
							}
						}
					}
					return lFormatOperation;
				}
				return null;
			}

			

            public override String apply(String input, IDictionary<string, IList<object>> pDataSeries, int pIndex,
    int pOrderedIndex, bool inputAsOperationInput) {
            String result = input;

            if (mCases != null)
            {
                bool found = false;
                // Cases are tested in load order, and the default case stays in this list too; if
                // no case loaded, mCases is null and the input passes through unchanged.
                foreach (FormatCase theCase in mCases) {
                if (theCase.isMatching(result)) {
						result = theCase.getOutput(input);
                        found = true;
						break;
					}
				}
                if (!found && mCaseDefault != null) {
                    result = mCaseDefault.getOutput(input);
            }
            }
            return result;
        }

    }

	}
