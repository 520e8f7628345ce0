<?xml version="1.0" encoding="utf-8"?>
<!-- Upgrades an older service report file to the current format (2008A), as Convert2006B.xsl does. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="Convert2006B.xsl"/>
</xsl:stylesheet>
