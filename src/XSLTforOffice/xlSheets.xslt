<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet" exclude-result-prefixes="ss">
  <xsl:output method="html" />
  <xsl:template match="/">
    <ul>
      <xsl:for-each select="//ss:Worksheet">
        <li><xsl:value-of select="@ss:Name" /></li>
      </xsl:for-each>
    </ul>
  </xsl:template>
</xsl:stylesheet>
