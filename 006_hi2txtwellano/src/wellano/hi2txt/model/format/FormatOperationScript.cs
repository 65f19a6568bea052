/*
 * Evaluates configured text as JavaScript through the Jurassic engine and returns the global
 * result variable as text. apply picks the script source, which is the last field or else the
 * input, and hands it to evaluateScript. That method builds a fresh engine, exposes the input as
 * INPUT and each data column as a global, then runs either a full script marked by the prefix or
 * an expression tail appended to the input. isScript tells whether text can be treated either way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Numerics;
using hi2txt.java.lang;
using Jurassic;

namespace hi2txt.wellano.hi2txt.model.format {

public class FormatOperationScript : FormatOperation {

	protected const String SCRIPT_PREFIX = "script:";

	public override String apply(String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String ret = null;
		String value = null;
		if (! inputAsOperationInput || ! hasExplicitFields()) {
			if (input != null) {
				value = input;
			}
		}
		if (mFields != null) {
			foreach (OutputField field in mFields) {
				value = StringUtil.valueOf(OutputField.getValue(field, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput ? input : null));
			}
		}
		if (value != null) {
			// The script sees the operation's original input as INPUT, not the script text itself.
			value = evaluateScript(value, input, pDataSeries, pIndex, pOrderedIndex, inputAsOperationInput);
		}
		if (value != null) {
			ret = value;
		}
		return ret;
	}

	public static bool isExplicitScript(String txt) {
		return StringUtil.startsWith(txt, SCRIPT_PREFIX);
	}

	/// <summary>
	/// Text without the prefix counts as a script when "var result = 0" followed by it runs without
	/// error in a fresh engine, as " * 2" does. The text is actually executed. No INPUT or column
	/// globals exist during this check, so text that names them fails it.
	/// </summary>
	public static bool isScript(String txt) {
		if (isExplicitScript(txt)) {
			return true;
		}
		else {
			try {
				ScriptEngine engine = new ScriptEngine();
				engine.EnableExposedClrTypes = true;
				engine.Evaluate("var result = 0" + txt);
			}
			catch (Exception) {
				return false;
			}
			return true;
		}
	}

	/// <summary>
	/// Numbers become script numbers; other values pass as they are.
	/// </summary>
	private static Object toScriptValue(Object value) {
		if (value is BigInteger) {
			// Casting to double keeps only about 15 to 17 significant digits, so very large values
			// lose precision.
			return (double)(BigInteger)value;
		}
		if (value is decimal) {
			return (double)(decimal)value;
		}
		return value;
	}

	public static String evaluateScript(String script, String input, IDictionary<String, IList<Object>> pDataSeries, int pIndex, int pOrderedIndex, bool inputAsOperationInput) {
		String scriptResult = "";
		try {
			ScriptEngine engine = new ScriptEngine();
			engine.EnableExposedClrTypes = true;
			engine.SetGlobalValue("INPUT", input);
			// Each data column becomes a global: a single value as a scalar, several values as an
			// array. Empty columns are not set, nor any column when no series is handed in.
			if (pDataSeries != null)
			foreach (String key in pDataSeries.Keys) {
				IList<Object> field = pDataSeries[key];
				if (field != null && field.Count > 0) {
					if (field.Count == 1) {
						engine.SetGlobalValue(key, toScriptValue(field[0]));
					}
					else {
						engine.SetGlobalValue(key, engine.Array.New(field.Select(toScriptValue).ToArray()));
					}
				}
			}
            if (isExplicitScript(script)) {
                // After the prefix is stripped, the script must assign a global named result
                // itself, for example "script:result = INPUT * 2".
                script = script.Substring(SCRIPT_PREFIX.Length);
                engine.Evaluate(script);
            } else {
                // Example: the script ".toUpperCase()" runs as "var result = INPUT.toUpperCase()".
                engine.Evaluate("var result = INPUT" + script);
            }
			scriptResult = StringUtil.valueOf(engine.GetGlobalValue("result"));
		}
		catch (Exception exception) {
			// On any failure the message is logged and the empty string is returned.
			Log.err(exception.Message);
		}
		return scriptResult;
	}
}
}
