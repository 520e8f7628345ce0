using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Common;
using Common.DataType;
using UnversionedData.Parser;
using Xunit;

// 033's jobs that 034 and the plug-ins build on: byte lists to numbers, GID encodings, hex text boxes, BDT expressions.
public class CommonTests
{
    [Fact]
    public void LongByteListsGiveTheirLastBytesAsNumber()
    {
        Assert.Equal(0x0304, CConversions.ListToUInt16(new List<byte> { 1, 2, 3, 4 }, true));
        Assert.Equal(0x05060708u, CConversions.ListToUInt32(new List<byte> { 1, 2, 3, 4, 5, 6, 7, 8 }, true));
        Assert.Equal(0x0203040506070809ul, CConversions.ListToUInt64(new List<byte> { 1, 2, 3, 4, 5, 6, 7, 8, 9 }, true));
    }

    [Fact]
    public void AnEncodingThatRunsPastTheEndOfTheListIsNotFound()
    {
        int Count;

        // From index 4: a six-byte header whose substructure length of 4 needs 10 bytes, but only 8 follow.
        List<byte> Bytes = new List<byte> { 0xAA, 0xAA, 0xAA, 0xAA, 1, 0, 0, 8, 0, 4, 0, 0 };
        Assert.False(CGIDEncoding.ContainsEncoding(Bytes, 4, null, out Count));
    }

    [Fact]
    public void AnOffsetOfTwoBytesIsReadMostSignificantFirst()
    {
        CGIDEncoding Encoding = (CGIDEncoding)Activator.CreateInstance(typeof(CGIDEncoding), true);

        // 16-bit unsigned with offset: scaling 1, unit 0, sign byte 0x80, offset bytes 0x01 0x02.
        typeof(CGIDEncoding).GetField("m_Encoding", BindingFlags.NonPublic | BindingFlags.Instance)
            .SetValue(Encoding, new List<byte> { 2, 0, 0, 16, 4, 5, 1, 0, 0x80, 1, 2 });
        Assert.Equal(-258, Encoding.Offset);
    }

    [Fact]
    public void AByteTextBoxKeepsTheValueItIsGiven()
    {
        CByteTextBox Box = new CByteTextBox(new TextBox(), false, 2);

        Box.SetValue((uint)0x1234);
        Assert.Equal(new byte[] { 0x12, 0x34 }, Box.ByteData);
        Box.Value = "ABC";
        Assert.Equal(new byte[] { 0x0A, 0xBC }, Box.ByteData);
    }

    [Fact]
    public void ExpressionsFollowOperatorPrecedenceAndComparisonsAreNoAssignment()
    {
        Assert.Equal(-1, ExpressionParser.CalculateExpression("1-2*3+4"));

        int Index;
        Assert.True(ExpressionParser.ContainsAssignment("A=B", out Index));
        Assert.False(ExpressionParser.ContainsAssignment("A>=B", out Index));
        Assert.False(ExpressionParser.ContainsAssignment("A!=B", out Index));
    }
}
