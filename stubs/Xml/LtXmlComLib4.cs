// Stand-in for the XML data-binding runtime's option enums (Interop.LtXmlComLib4), handed to generated ToXml
// methods: raw (unindented) output and CR LF line ends.
namespace Interop.LtXmlComLib4
{
    public enum XmlFormatting
    {
        xfRaw = 0,
    }

    public enum EOLType
    {
        eolCRLF = 0,
    }
}
