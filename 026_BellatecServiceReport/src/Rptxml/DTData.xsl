<?xml version="1.0" encoding="utf-8"?>
<!-- Preview of DTData application data as HTML: each record as a table of its fields, images shown from the
     files the Service Report extracted (ImageFileName). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:template match="/">
    <html><body style="font-family: Arial, sans-serif; font-size: 10pt"><xsl:apply-templates select="*"/></body></html>
  </xsl:template>
  <xsl:template match="*">
    <div>
      <h3><xsl:value-of select="name()"/></h3>
      <xsl:if test="*[not(*)][not(@ImageFileName)]">
        <table border="1" cellspacing="0" cellpadding="2">
          <xsl:for-each select="*[not(*)][not(@ImageFileName)]">
            <tr><td><xsl:value-of select="name()"/></td><td><xsl:value-of select="."/></td></tr>
          </xsl:for-each>
        </table>
      </xsl:if>
      <xsl:for-each select=".//*[@ImageFileName]"><img src="{@ImageFileName}"/></xsl:for-each>
      <xsl:apply-templates select="*[*]"/>
    </div>
  </xsl:template>
</xsl:stylesheet>
