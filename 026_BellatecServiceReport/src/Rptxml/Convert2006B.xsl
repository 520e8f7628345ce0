<?xml version="1.0" encoding="utf-8"?>
<!-- Upgrades a service report file to the current format (2008A) in the layout that the report's sections
     (and its print views) read: the root is stamped with the current version, and the records that the
     file nests under SEGMENTS/SEGMENT (and OPERATIONS/OPERATION) are taken out to their sections at the
     root, each carrying its SEGMENT, SEGMENTDESC, OPERATION and OPERATIONDESC. The other sections are
     taken as they are. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" encoding="utf-8" indent="no"/>
  <xsl:template match="@*|node()">
    <xsl:copy><xsl:apply-templates select="@*|node()"/></xsl:copy>
  </xsl:template>
  <xsl:template match="/STWSERVICEREPORT">
    <STWSERVICEREPORT>
      <xsl:apply-templates select="@*[name() != 'version' and name() != 'VERSION']"/>
      <xsl:attribute name="version">2008A</xsl:attribute>
      <xsl:apply-templates select="node()"/>
    </STWSERVICEREPORT>
  </xsl:template>
  <!-- The sections as they stand at the root: a list each, and the REPAIRBKG and SEGMENTINFO of each
       segment and operation. -->
  <xsl:template match="SEGMENTS">
    <PARTFAILED><xsl:apply-templates mode="record" select=".//PARTFAILED/*"/></PARTFAILED>
    <LABORDETAILS><xsl:apply-templates mode="record" select=".//LABORDETAILS/*"/></LABORDETAILS>
    <MISCCOST><xsl:apply-templates mode="record" select=".//MISCCOST/*"/></MISCCOST>
    <MILEAGE><xsl:apply-templates mode="record" select=".//MILEAGE/*"/></MILEAGE>
    <xsl:apply-templates mode="record" select=".//REPAIRBKG | .//SEGMENTINFO"/>
    <PARTORDERRECS><xsl:apply-templates mode="record" select=".//PARTORDERRECS/*"/></PARTORDERRECS>
  </xsl:template>
  <xsl:template match="*" mode="record">
    <xsl:copy>
      <xsl:apply-templates select="@*"/>
      <SEGMENT><xsl:value-of select="ancestor::SEGMENT/@SEGMENTNO"/></SEGMENT>
      <SEGMENTDESC><xsl:value-of select="ancestor::SEGMENT/@SEGMENTDESC"/></SEGMENTDESC>
      <!-- A parts order keeps its own OPERATION. -->
      <xsl:if test="not(OPERATION)">
        <OPERATION><xsl:value-of select="ancestor::OPERATION/@OPERATIONNO"/></OPERATION>
        <OPERATIONDESC><xsl:value-of select="ancestor::OPERATION/@OPERATIONDESC"/></OPERATIONDESC>
      </xsl:if>
      <xsl:apply-templates select="node()"/>
    </xsl:copy>
  </xsl:template>
</xsl:stylesheet>
