<?xml version="1.0" encoding="utf-8"?>
<!-- Print view of a service report (the XML of GenerateXMLForPrinting) as XSL-FO for the PDF: the title and
     dealer, then each section the view shows (visible attributes), one block per field. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:fo="http://www.w3.org/1999/XSL/Format">
  <xsl:output method="xml" encoding="utf-8" indent="no"/>
  <xsl:template match="/STWSERVICEREPORT">
    <fo:root>
      <fo:layout-master-set>
        <fo:simple-page-master master-name="A4" page-height="29.7cm" page-width="21cm" margin="1.5cm">
          <fo:region-body/>
        </fo:simple-page-master>
      </fo:layout-master-set>
      <fo:page-sequence master-reference="A4">
        <fo:flow flow-name="xsl-region-body">
          <fo:block font-size="16pt" font-weight="bold"><xsl:value-of select="@reporttitle"/></fo:block>
          <fo:block><xsl:value-of select="@dealer"/></fo:block>
          <xsl:apply-templates select="*[not(@visible = 'False')]"/>
        </fo:flow>
      </fo:page-sequence>
    </fo:root>
  </xsl:template>
  <xsl:template match="*">
    <fo:block space-before="6pt">
      <fo:block font-weight="bold"><xsl:value-of select="name()"/><xsl:for-each select="@SEGMENTNO|@SEGMENTDESC|@OPERATIONNO|@OPERATIONDESC"><xsl:text> </xsl:text><xsl:value-of select="."/></xsl:for-each></fo:block>
      <xsl:for-each select="*[not(*)][name() != 'FILEDATA' and name() != 'Image' and name() != 'DTImage']">
        <fo:block><xsl:value-of select="name()"/>: <xsl:value-of select="."/></fo:block>
      </xsl:for-each>
      <xsl:apply-templates select="*[*][not(@visible = 'False')]"/>
    </fo:block>
  </xsl:template>
</xsl:stylesheet>
