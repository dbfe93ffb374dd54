// Stand-in for the Jayrock.Json library, which no registry serves: only the JsonTextWriter
// members that BQInstrument2014's gf_WriteRegistryToJSONStream calls, handing on to Newtonsoft.Json.
using System.Globalization;
using System.IO;

namespace Jayrock.Json
{
	public class JsonTextWriter
	{
		private readonly Newtonsoft.Json.JsonTextWriter writer;

		public JsonTextWriter(TextWriter textWriter)
		{
			writer = new Newtonsoft.Json.JsonTextWriter(textWriter);
		}

		public void WriteStartArray() { writer.WriteStartArray(); }
		public void WriteEndArray() { writer.WriteEndArray(); }
		public void WriteStartObject() { writer.WriteStartObject(); }
		public void WriteEndObject() { writer.WriteEndObject(); }
		public void WriteMember(string name) { writer.WritePropertyName(name); }
		public void WriteString(string value) { writer.WriteValue(value); }
		public void Flush() { writer.Flush(); }

		// The registry holds numbers as text: the text is written as a JSON number.
		public void WriteNumber(string value)
		{
			writer.WriteRawValue(decimal.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture));
		}
	}
}
