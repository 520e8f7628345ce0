using System.Collections.Generic;
using ECMPlugin.VersionedData;
using UnversionedData.BDT;
using UnversionedData.Functions;
using Xunit;

// The BDT definition language as the plug-in uses it at start: CBDTFile.Parse reads the definitions, and a
// definition parses (TryParse) and writes back (GetBDTFile) the bytes of a file.
public class BDTDefinitionTests
{
    private const string Namespace = " xmlns:bdt=\"http://www.bdt.example\"";

    // Block 0xC300: record ID, an imported header (version), a count, that many 2-byte values, a failure for more than
    // 3 values, and one more byte when there are 2.
    private const string Definitions = "<BDTFiles>" +
        "<BDTFile ID=\"Header\" FileStub=\"true\"" + Namespace + "><bdt:Data Name=\"Version\" ByteSize=\"1\"/></BDTFile>" +
        "<BDTFile ID=\"Values\"" + Namespace + "><bdt:Data Name=\"BlockID\" ByteSize=\"2\">0xC300</bdt:Data><bdt:Data Name=\"RecordID\" ByteSize=\"1\"/>" +
        "<bdt:Import>Header</bdt:Import><bdt:Data Name=\"Count\" ByteSize=\"1\"/><bdt:List Index=\"1\" To=\"@Count\" IndexVariable=\"Item\"><bdt:Data Name=\"Value\" ByteSize=\"2\"/></bdt:List>" +
        "<bdt:Fail IfTrue=\"@Count &gt; 3\" Message=\"Too many values\"/><bdt:If test=\"@Count == 2\"><bdt:Data Name=\"Extra\" ByteSize=\"1\"/></bdt:If></BDTFile>" +
        "</BDTFiles>";

    private static Dictionary<uint, CBDTFile> Parse(string XML)
    {
        Dictionary<uint, CBDTFile> Files;
        CBDTFile.Parse(XML, new CObjectFactoryV1(), null, out Files);
        return Files;
    }

    [Fact]
    public void ADefinitionParsesTheFilesItDescribesAndWritesThemBack()
    {
        CBDTFile Values = Parse(Definitions)[0xC300];
        CBDTFileParser Parser = null;

        foreach (string File in new[] { "C30007020200010002AA", "C3000901010A0B" })
        {
            Assert.True(Values.TryParse(HelperFunctions.HexStringToByteList(File), out Parser));
            Assert.Equal(File, HelperFunctions.ByteListToHexString(Parser.GetBDTFile()));
        }
        Assert.Equal(0xC300u, Parser.BlockID);
        Assert.Equal(9u, Parser.RecordID);

        // Bytes left over, a list cut short, and the failure node each refuse the file.
        Assert.False(Values.TryParse(HelperFunctions.HexStringToByteList("C3000901010A0BFF"), out Parser));
        Assert.False(Values.TryParse(HelperFunctions.HexStringToByteList("C300090103000A000B"), out Parser));
        Assert.False(Values.TryParse(HelperFunctions.HexStringToByteList("C300090104000100020003000400"), out Parser));
    }

    [Fact]
    public void ADefinitionThatCannotBeBuiltIsReported()
    {
        Assert.Throws<BDTInformationException>(() => Parse("<BDTFiles><BDTFile" + Namespace + "/></BDTFiles>"));
        Assert.Throws<BDTInformationException>(() => Parse("<BDTFiles><BDTFile ID=\"A\"" + Namespace + "><bdt:Import>Missing</bdt:Import></BDTFile></BDTFiles>"));
        Assert.Throws<BDTInformationException>(() => Parse("<BDTFiles><BDTFile ID=\"A\"" + Namespace + "><bdt:Data Name=\"BlockID\" ByteSize=\"2\">0xC300</bdt:Data></BDTFile></BDTFiles>"));
    }
}
