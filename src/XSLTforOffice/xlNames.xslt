<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet" exclude-result-prefixes="ss">
  <xsl:output method="html" />
  <xsl:template match="/">
    <table cellpadding="3">
      <xsl:for-each select="//ss:NamedCell">
        <tr><td><xsl:value-of select="@ss:Name" /></td><td><xsl:value-of select="../ss:Data" /></td></tr>
      </xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
