<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:o="urn:schemas-microsoft-com:office:office" exclude-result-prefixes="o">
  <xsl:output method="html" />
  <xsl:template match="/">
    <xsl:for-each select="//o:DocumentProperties">
      <b><xsl:value-of select="o:Title" /></b> (Word document)<br />
      Subject: <xsl:value-of select="o:Subject" /><br />
      Author: <xsl:value-of select="o:Author" /><br />
      Company: <xsl:value-of select="o:Company" />
    </xsl:for-each>
  </xsl:template>
</xsl:stylesheet>
