<?xml version="1.0" encoding="utf-8"?>
<!-- Upgrades a service report file to the current format (2008A): the sections are taken as they are
     and the root is stamped with the current version. -->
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
</xsl:stylesheet>
