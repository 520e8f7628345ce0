<?xml version="1.0" encoding="utf-8"?>
<!-- Turns the download log of SRUpload (UploadUtilityLog) into the HTML page the download dialogs show.
     Warnings, validation messages and errors are always listed; information, debug messages and
     stack traces only when their parameter is true. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes" />
  <xsl:param name="showInformational" select="false()" />
  <xsl:param name="showDebug" select="false()" />
  <xsl:param name="showStackTrace" select="false()" />

  <xsl:template match="/UploadUtilityLog">
    <html>
      <head>
        <title>Download Log</title>
        <link rel="stylesheet" type="text/css" href="downloadlog.css" />
      </head>
      <body>
        <h1>Download Log</h1>
        <p class="header">
          <xsl:value-of select="@Date" /><br />
          <xsl:value-of select="Download/ServiceReport" />
        </p>
        <table>
          <tr><th>Time</th><th>Type</th><th>Message</th></tr>
          <xsl:apply-templates select="Messages/*" />
        </table>
      </body>
    </html>
  </xsl:template>

  <xsl:template match="Information">
    <xsl:if test="$showInformational">
      <tr class="information"><td><xsl:value-of select="@Time" /></td><td>Information</td><td><xsl:value-of select="Message" /></td></tr>
    </xsl:if>
  </xsl:template>

  <xsl:template match="Warning">
    <tr class="warning"><td><xsl:value-of select="@Time" /></td><td>Warning</td><td><xsl:value-of select="Message" /></td></tr>
  </xsl:template>

  <xsl:template match="Validation">
    <tr class="validation">
      <td><xsl:value-of select="@Time" /></td><td>Validation</td>
      <td>
        <xsl:value-of select="Message" />
        <xsl:if test="string(Field) != '' or string(Value) != ''">
          <br /><span class="field"><xsl:value-of select="Field" /></span>: <xsl:value-of select="Value" />
        </xsl:if>
      </td>
    </tr>
  </xsl:template>

  <xsl:template match="Error">
    <tr class="error">
      <td><xsl:value-of select="@Time" /></td><td>Error</td>
      <td>
        <xsl:value-of select="Message" />
        <xsl:if test="$showStackTrace and string(StackTrace) != ''">
          <br /><span class="function"><xsl:value-of select="Function" /></span>
          <pre><xsl:value-of select="StackTrace" /></pre>
        </xsl:if>
      </td>
    </tr>
  </xsl:template>

  <xsl:template match="Debug">
    <xsl:if test="$showDebug">
      <tr class="debug"><td><xsl:value-of select="@Time" /></td><td>Debug</td><td><xsl:value-of select="Function" />: <xsl:value-of select="Message" /></td></tr>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
