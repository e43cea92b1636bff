<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" />
  <xsl:template match="/bookmarks">
    <table cellpadding="3">
      <xsl:for-each select="bookmark">
        <tr><td><xsl:value-of select="name" /></td><td><xsl:value-of select="text" /></td></tr>
      </xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
