/*
 * An XML formatter that reads the whole request body, parses it with DTD processing prohibited and
 * no external resolver, re-serializes it unindented as UTF-8, and then hands that copy to the base
 * formatter to deserialize.
 */
using System.IO;
using System.Net.Http;
using System.Net.Http.Formatting;
using System.Text;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Rest.Configuration
{
	internal class CustomXmlFormatter : XmlMediaTypeFormatter
	{
		public override Task<object> ReadFromStreamAsync(System.Type type, System.IO.Stream readStream, HttpContent content, IFormatterLogger formatterLogger)
		{
			using (var sr = new StreamReader(readStream))
			{
				var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
				using (var xmlReader = XmlReader.Create(new StringReader(sr.ReadToEnd()), settings))
				{
					// Loading drops insignificant whitespace, and DisableFormatting keeps the
					// output from adding indentation back.
					var xml = XDocument.Load(xmlReader).ToString(SaveOptions.DisableFormatting);
					var memStream = new MemoryStream(Encoding.UTF8.GetBytes(xml));

					return base.ReadFromStreamAsync(type, memStream, content, formatterLogger);
				}
			}
		}
	}
}
