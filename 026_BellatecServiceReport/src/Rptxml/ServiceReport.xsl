<?xml version="1.0" encoding="utf-8"?>
<!-- Print view of a service report (the XML of GenerateXMLForPrinting) as HTML: the title and dealer, then
     each section the view shows (visible attributes), each record as a table of its fields. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:template match="/STWSERVICEREPORT">
    <html>
      <head><title><xsl:value-of select="@reporttitle"/></title></head>
      <body style="font-family: Arial, sans-serif; font-size: 10pt">
        <xsl:if test="@companylogo != ''"><img src="{@companylogo}"/></xsl:if>
        <xsl:if test="@dealerlogo != ''"><img src="{@dealerlogo}"/></xsl:if>
        <h1><xsl:value-of select="@reporttitle"/></h1>
        <p><xsl:value-of select="@dealer"/></p>
        <xsl:apply-templates select="*[not(@visible = 'False')]"/>
      </body>
    </html>
  </xsl:template>
  <xsl:template match="*">
    <div>
      <h3><xsl:value-of select="name()"/><xsl:for-each select="@SEGMENTNO|@SEGMENTDESC|@OPERATIONNO|@OPERATIONDESC"><xsl:text> </xsl:text><xsl:value-of select="."/></xsl:for-each></h3>
      <xsl:if test="*[not(*)]">
        <table border="1" cellspacing="0" cellpadding="2">
          <xsl:for-each select="*[not(*)][name() != 'FILEDATA'][not(@ImageFileName)]">
            <tr><td><xsl:value-of select="name()"/></td><td><xsl:value-of select="."/></td></tr>
          </xsl:for-each>
        </table>
      </xsl:if>
      <xsl:apply-templates select="*[@ImageFileName]|*[*][not(@visible = 'False')]"/>
    </div>
  </xsl:template>
  <xsl:template match="Image|DTImage">
    <img src="{@ImageFileName}"/>
  </xsl:template>
</xsl:stylesheet>
